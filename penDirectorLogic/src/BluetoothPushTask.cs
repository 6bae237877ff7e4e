/*
 * Takes the raw pgc bytes out of a PgcReader and passes them unchanged to the ConfigurationTask
 * base, then adds its result to a transaction report marked as a Bluetooth connection. The
 * Encrypted setter also switches the file type between pgc and pgc2, so it has to be set before
 * the task runs.
 */
using System;
using Evmetix.LogInterface;
using Evmetix.Live.PenAccess.Client;
using Evmetix.Live.PenAccess.Common;


namespace penDirectorLogic
{
    /// <summary>
    /// Pushes pgc to PenAccess for eden processing
    /// </summary>
    internal class BluetoothPushTask : ConfigurationTask
    {
        /// <summary>
        /// the costructor
        /// </summary>
        /// <param name="conf">configuration data</param>
        /// <param name="logger">the logger</param>
        public BluetoothPushTask(penDirectorConfiguration conf, ILogger logger)
            : base(conf, logger)
        {
            _fileType = "pgc";
        }

        public override bool FilterData(byte[] penData)
        {
            // Keeps the whole buffer as it is and always reports success.
            this._dataToHandle = penData;
            return true;
        }
        
        public override void UpdateReport(ITransaction transactionReport)
        {
            // Nothing is added while both the creation and post statuses on the task's own report
            // are still NA.
            if (_transactionReport.PGCCreationStatus == StatusType.NA && _transactionReport.PGCPostStatus == StatusType.NA)
            {
                return;
            }

            // The cast throws InvalidCastException unless the caller passes a
            // TransactionsPenDirectorTrans.
            TransactionsPenDirectorTrans trans = (TransactionsPenDirectorTrans)transactionReport;
            trans.Common.Connection = ConnectionType.BLUETOOTH.ToString();
            trans.AddPGCReport(_transactionReport);
        }

        public override void Complete()
        {
        }

        public override byte[] ObtainData(Object objectToObtainDataFrom)
        {
            if ( objectToObtainDataFrom == null )
            {
                return null;
            }
            PgcReader pgcReader = (PgcReader)objectToObtainDataFrom;

            if ( pgcReader.PgcData == null )
            {
                return null;
            }
            return pgcReader.PgcData.RawData;
        }


        public override bool Encrypted 
        {
            get
            {
                return _encrypted;
            }
            set
            {
                _encrypted = value;
                // Encrypted data is written with the pgc2 type and plain data with pgc.
                _fileType = _encrypted ? "pgc2" : "pgc";
            }

        }
    }
}
