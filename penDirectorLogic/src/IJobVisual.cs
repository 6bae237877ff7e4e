/*
 * Jobs call this interface when they start, when they progress, when they finish and when they are
 * interrupted.
 */
namespace penDirectorLogic
{
	public interface IJobVisual
	{
		void JobStarted(string syncObject);

		bool JobProgressing(int progressPercentage, object stateInfoObject);

		void JobCompleted(ITransaction report);

		/// <summary>
		/// The USB job rethrows the license error on Cancel, reads the pages again on LicenseAdded,
		/// and deletes them on RemoveLicensedStrokes.
		/// </summary>
		InterupResult JobInterrupt(InterruptReason reason, object failingObject);
	}

	public enum InterruptReason
	{
		NoLicense = 0,
	}

	public enum InterupResult
	{
		NotApplicable = 0,
		LicenseAdded = 1,
		IgnoreLicensedStrokes = 2,
		RemoveLicensedStrokes = 3,
		Cancel = 4,
	}

	public enum JobStateEnum
	{
		DownloadingDataFromPen = 0,
		ProcessingConfiguration = 1,
		NotifyingSubscribers = 2,
		Completing = 3,
	}
}
