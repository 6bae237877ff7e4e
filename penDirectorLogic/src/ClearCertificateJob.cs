/*
 * Wipes a pen's encryption state as a queued job. Prepare creates the transaction report and tells
 * the visualiser the job has started, passing the pen id. DoWork fills that report and runs the
 * clearing steps in ClearCertigicateStuff, marking the report FAILED if any step throws. Finish
 * adds the report to the transaction log and hands it to the visualiser. Prepare must run before
 * DoWork, because _report is created there. Derived job types reuse _report, _pen and
 * ClearCertigicateStuff.
 */
using System;
using Evmetix.Live.PenAccess.Client;
using Evmetix.Live.PenAccess.Common;
using Evmetix.LogInterface;

namespace penDirectorLogic
{
    /// <summary>
    /// Provides the job implementation for clearing an installed certificate
    /// </summary>
    public class ClearCertificateJob : penDirectorJob
    {
        /// <summary>
        /// Typed view of the job's transaction, created in Prepare and read by DoWork and Finish.
        /// </summary>
        protected TransactionsPenKeyloaderTrans _report;
        protected IPen _pen;

        /// <summary>
        /// This is a main constructor
        /// </summary>
        /// <param name="pen">The source pen</param>
        /// <param name="visualisator">The visualisation component providing job-done event (obligatory)</param>
        public ClearCertificateJob(IPen pen, IJobVisual visualisator)
            : base(visualisator)
        {
            _pen = pen;
        }

        internal override bool Prepare(ILogger logger)
        {
            _logger = logger;

            // The base transaction and the typed report are one object, so what DoWork fills is
            // what the framework sees.
            _jobTransaction = _report = new TransactionsPenKeyloaderTrans();

            if (_visualisator != null) 
            {
                string snr = "";
                // A pen that fails to report its id still gets a started notice, with an empty
                // serial.
                try { snr = _pen.GetId(); }
                catch {}
                _visualisator.JobStarted(snr);
            }

            return true;
        }

        internal override void DoWork()
        {
            try
            {
                // SUCCESS is written first and survives only if no later step throws.
                _report.Common.Status = StatusType.SUCCESS;
                _report.Common.PenId = Utils.GetPenIdPlusPenOwner(_pen);
                _report.Common.Connection = Utils.GetPenConnectionType(_pen);
                _report.Event = EventTypes.CLEAR_CERTIFICATE;
                ClearCertigicateStuff();
            }
            catch
            {
                _report.Common.Status = StatusType.FAILED;
            }
        }

        internal override void Finish(TransactionManager transactionLog)
        {
            if (_report != null)
            {
                transactionLog.AddTransaction(_report);
            }
            if (_visualisator != null)
            {
                _visualisator.JobCompleted(_report);
            }
        }

        /// <summary>
        /// Comparison method used by the framework to optimize job list operations
        /// </summary>
        public override int CompareTo(object obj)
        {
            ClearCertificateJob job = obj as ClearCertificateJob;
            // Derived load jobs also pass the cast, so any ClearCertificateJob-typed job on the
            // same pen instance yields 0; the result is never positive.
            if ((job == null) || (job._pen != this._pen))
            {
                return -1;
            }

            return 0;
        }

        /// <summary>
        /// Provides the name of the job
        /// </summary>
        /// <returns>The job name</returns>
        internal override string GetName()
        {
            // JobRouter uses this name as the key that selects its normal-priority regular
            // processor.
            return JobRouter.RegularJobCategory;
        }

        /// <summary>
        /// Helpful method for the common clear certificate operations
        /// </summary>
        protected void ClearCertigicateStuff()
        {
            try
            {
                IPenEncryption enc = _pen as IPenEncryption;
                if (enc != null)
                {
                    // Skipped when the pen throws a PenException on the signing-key query.
                    if (CheckIfPenSupportsSigning(enc))
                    {
                        enc.ClearSigningKey();
                    }
                    // Only these four models have their stored strokes removed, and it happens
                    // before the certificate is cleared.
                    if ((_pen.GetPenType() == PenType.NovaPenISurf) ||
                       (_pen.GetPenType() == PenType.NovaPenMicro) ||
                       (_pen.GetPenType() == PenType.NovaPenLite) ||
                       (_pen.GetPenType() == PenType.NovaPenLiteColor))
                    {
                        IPenStrokes penStrokes = _pen as IPenStrokes;
                        if (penStrokes != null)
                        {
                            penStrokes.RemoveStrokes();
                        }
                    }
                    enc.ClearCertificate();
                }

                //remove encryption related page
                IPenStrokesPages pages = _pen as IPenStrokesPages;
                if (pages != null)
                {
                    // Runs for any pen exposing pages, even one without the encryption interface.
                    pages.RemovePage(new Evmetix.Live.PenAccess.Client.PageAddress[] { new Evmetix.Live.PenAccess.Client.PageAddress("encrypted") });
                }
            }
            catch (Exception e)
            {
                _logger.error("Failed to clear certificate", e);
                // Rethrown after logging so the caller's DoWork catch marks the report FAILED.
                throw;
            }
        }

        private bool CheckIfPenSupportsSigning(IPenEncryption enc)
        {
            // The result only tells whether the query is supported: it is true whenever
            // HasSigningKey does not throw a PenException, whatever that call returns, and other
            // exceptions propagate.
            bool hasSigningKey = true;
            try
            {
                enc.HasSigningKey();
            }
            catch (PenException)
            {
                //Some pen models don't support signing key
                hasSigningKey = false;
            }
            return hasSigningKey;
        }
    }
}
