/*
 * Plain settable implementation: integers stay 0 and strings stay null when their elements are
 * absent.
 */
namespace HttpUtils
{
    public class ProlinkMessages : IProlinkMessages
    {
        public int Code { get; set; }
        public string Message { get; set; }
        public int ProlinkStatus { get; set; }
        public string Description { get; set; }
        public string ProlinkPenId { get; set; }
    }
}
