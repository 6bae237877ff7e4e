/*
 * Picks the first encrypted item out of a batch of pen data and keeps its raw bytes for the shared
 * configuration-task pipeline, with a file type that depends on whether the item is encrypted
 * notes or encrypted strokes. Posting and the rest of the processing are left to the base class.
 * The PGC report is passed on only when PGC creation or posting actually ran.
 */
using System;
using System.Collections.Generic;
using Evmetix.Live.PenAccess.Client;
using Evmetix.Live.PenAccess.Common;
using Evmetix.LogInterface;
using System.IO;

namespace penDirectorLogic
{
    class EncryptedPenDataConfigurationTask : ConfigurationTask
    {
        public EncryptedPenDataConfigurationTask(penDirectorConfiguration conf, ILogger logger)
            : base(conf, logger)
        {
            // The task starts as encrypted with the "pgc" type. FilterData replaces the type with
            // "pgc2" or "stf2" once it finds an encrypted item.
            _encrypted = true;
            _fileType = "pgc";
        }

        public override bool FilterData(IPenData[] penDataArray)
        {
            foreach(IPenData data in penDataArray) 
            {
                bool isEncryptedData = false;
                if (data.GetDataType() == PenDataType.EncryptedPenNotes)
                {
                    _fileType = "pgc2";
                    isEncryptedData = true;
                }
                if (data.GetDataType() == PenDataType.EncryptedPenStrokes)
                {
                    _fileType = "stf2";
                    isEncryptedData = true;
                }
                // Only the first encrypted item is kept: its bytes replace _dataToHandle and the
                // method returns at once, so later items in the array are never examined. An array
                // with no encrypted item returns false and leaves _dataToHandle and _fileType
                // unchanged.
                if (isEncryptedData)
                {
                    using (MemoryStream stream = new MemoryStream())
                    {
                        Stream penDataStream = data.GetAsStream();
                        // The stream is rewound before copying so that the whole stream is
                        // captured even if something already read from it.
                        penDataStream.Position = 0;
                        penDataStream.CopyTo(stream);
                        this._dataToHandle = stream.ToArray();
                    }
                    // A single fixed "encrypted" entry is recorded here instead of the item's page
                    // addresses.
                    this._handledPageAddressList.Add("encrypted");
                    return true;
                }
            }
            return false;
        }

        public override bool FilterData(byte[] penData)
        {
            return true;
        }

        public override byte[] ObtainData(object objectToObtainDataFrom)
        {
            //We don't use this anymore.
            return null;
        }

        public override void Complete()
        {
            //nothing to do here.
        }

        /// <summary>
        /// Updates the PGC-related fields in the TransactionReport to the given LogTransaction object.
        /// </summary>
        /// <param name="transactionReport"></param>
        public override void UpdateReport(ITransaction transactionReport)
        {
            // If none of the operations were executed, no report update is required.
            if (_transactionReport.PGCCreationStatus == StatusType.NA && _transactionReport.PGCPostStatus == StatusType.NA)
                return;

            ((TransactionsPenDirectorTrans)transactionReport).AddPGCReport(_transactionReport); 
        }
    }
}
