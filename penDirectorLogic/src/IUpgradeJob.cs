/*
 * Contract for a pen upgrade job that DoWork runs and Cancel can stop, which reports progress as
 * an int and passes the upgraded pen to Finished.
 */
using System.Collections.Generic;
using Evmetix.Live.PenAccess.Client;

namespace penDirectorLogic
{
	public delegate void JobFinishedDelegate(IPen upgradedPen);

	public delegate void JobProgressDelegate(int progress);

	public interface IUpgradeJob
	{
		void DoWork();

		void Cancel();

		int Skipped { get; }

		List<TransactionsPenUpgraderTrans> UpgradeStatus { get; }

		event JobFinishedDelegate Finished;

		event JobProgressDelegate ProgressChanged;
	}
}
