/*
 * A job's report, which Finish settles with DeduceStatus before it is logged.
 */
namespace penDirectorLogic
{
	public interface ITransaction
	{
		void DeduceStatus();

		int id { get; set; }

		PenMeta Common { get; }

		bool idSpecified { set; }
	}
}
