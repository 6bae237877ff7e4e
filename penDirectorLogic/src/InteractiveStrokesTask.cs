/*
 * Handles pgc data from interactive-stroke pens. ObtainData keeps the PgcReader it is given and
 * returns its raw bytes. Complete later tells that same reader to drop the handled page addresses,
 * so ObtainData must be called before Complete.
 */
using Evmetix.Live.PenAccess.Client;
using Evmetix.Live.PenAccess.Common;
using Evmetix.Util;
using Evmetix.LogInterface;
using EvmetixGenericStreamer;

namespace penDirectorLogic
{
    internal class InteractiveStrokesTask : ConfigurationTask
    {
        protected PgcReader _pgcReader;

        public InteractiveStrokesTask(penDirectorConfiguration conf, ILogger logger)
            : base(conf, logger) { _fileType = "pgc"; }

        public override void UpdateReport(ITransaction transactionReport)
        {
            // Reads the task's own report field; the parameter must be a
            // TransactionsPenDirectorTrans or the cast below throws.
            if (_transactionReport.PGCCreationStatus == StatusType.NA &&
                _transactionReport.PGCPostStatus == StatusType.NA)
            {
                return;  //no updates needed
            }
            ((TransactionsPenDirectorTrans)transactionReport).AddPGCReport(_transactionReport);
        }

        public override void Complete()
        {
              // Uses the reader stored by ObtainData.
              _pgcReader.RemoveHandledAddresses(_handledPageAddressList);
        }

        public override byte[] ObtainData(object objectToObtainDataFrom)
        {
            _pgcReader = (PgcReader)objectToObtainDataFrom;
            _dataToHandle = _pgcReader.PgcData.RawData;
            return _dataToHandle;
        }
    }
}
