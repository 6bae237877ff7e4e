/*
 * Contract for the status and data values that Init fills from the parsed reply.
 */
namespace HttpUtils
{
    public interface IProlinkMessages
    {
        int Code { get; set; }
        string Message { get; set; }

        int ProlinkStatus { get; set; }
        string Description { get; set; }

        string ProlinkPenId { get; set; }
    }
}
