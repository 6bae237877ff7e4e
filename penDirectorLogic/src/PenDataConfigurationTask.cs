/*
 * Selects from a batch of pen data only the pages whose addresses match the configuration's
 * subscribed addresses. Notes data is read through PenDataWrapper, the matching pages are
 * extracted, and they are merged into one buffer in _dataToHandle. Stroke data is kept whole in
 * _binarydataToHandle when its first page address matches. Matched addresses go to
 * _handledPageAddressList, and UpdateReport adds a binary report when _CopiedFiles is set.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Evmetix.Live.PenAccess.Client;
using Evmetix.Live.PenAccess.Common;
using Evmetix.LogInterface;
using System.IO;

namespace penDirectorLogic
{
    class PenDataConfigurationTask : ConfigurationTask
    {
        public PenDataConfigurationTask(penDirectorConfiguration conf, ILogger logger)
            : base(conf, logger)
        {
            _fileType = "pgc";
        }

        /// <summary>
        /// Only the item's first page address is compared against the subscriptions. On a match,
        /// the item and all its page addresses are recorded.
        /// </summary>
        private void FilterBinaryData(IPenData data)
        {
            string[] adrs = _configuration.SubscribedAdressesData.StringAdresses;
            Evmetix.Live.PenAccess.Client.PageAddress[] paddrs = data.GetPageAddresses();
            if (paddrs == null || paddrs.Length == 0)
                return;
            if (adrs == null)
                return;
            foreach (string adr in adrs)
            {
                PageAddress padr = new PageAddress(adr);
                if (padr.IslogicallyEqual(new PageAddress(paddrs[0].ToString())))
                {
                    _binarydataToHandle.Add(data);
                    //Add the page addresses to the address list
                    Evmetix.Live.PenAccess.Client.PageAddress[] pas = data.GetPageAddresses();
                    //Can not be null
                    if (pas != null)
                    {
                        foreach (Evmetix.Live.PenAccess.Client.PageAddress pa in pas)
                            _handledPageAddressList.Add(pa.ToString());
                    }
                }
            }
        }

        public override bool FilterData(IPenData[] penDataArray)
        {
            // The stroke list is cleared on every call. _handledPageAddressList is not cleared
            // here; it is only deduplicated below.
            _binarydataToHandle.Clear();

            string[] adrs = _configuration.SubscribedAdressesData.StringAdresses;
            // With no subscriptions, false is returned before any data is read, and _dataToHandle
            // keeps its previous value.
            if (adrs == null || adrs.Length == 0)
                return false;

            PenDataWrapper wrapper = null;
            foreach (IPenData data in penDataArray)
            {
                byte[] penData = null;
                PenDataType type = data.GetDataType();

                if (type == PenDataType.PenNotes)
                {
                    using (MemoryStream stream = new MemoryStream())
                    {
                        Stream penDataStream = data.GetAsStream();
                        penDataStream.Position = 0;
                        penDataStream.CopyTo(stream);
                        penData = stream.ToArray();
                    }
                }
                else if (type == PenDataType.PenStrokes)
                {
                    FilterBinaryData(data);
                    // Stroke data takes the separate path and skips the wrapper. Any other data
                    // type leaves penData null and is ignored.
                    continue;
                }

                if (penData != null)
                {
                    PenDataWrapper curWrapper = new PenDataWrapper(penData);
                    PageAddressesList addrListOnPen = new PageAddressesList(curWrapper.PagesToExtract());

                    List<string> pagesToExtract = new List<string>();
                    foreach (string adr in adrs)
                    {
                        PageAddress padr = new PageAddress(adr);
                        foreach (PageAddress addr in addrListOnPen)
                        {
                            // Every pair of present address and subscription is tested, so a page
                            // matched by two subscriptions is listed twice. The handled list is
                            // deduplicated later.
                            if (addr.IslogicallyEqual(padr))
                                pagesToExtract.Add(addr.ToString());
                        }
                    }

                    if (pagesToExtract.Count > 0)
                    {
                        // Only the extracted pages go forward: the first result becomes the
                        // wrapper, and later results are merged into it.
                        byte[] returnvalue = curWrapper.Extract(pagesToExtract.ToArray());
                        _handledPageAddressList.AddRange(pagesToExtract);
                        if (wrapper == null)
                            wrapper = new PenDataWrapper(returnvalue);
                        else
                            wrapper.Merge(returnvalue);
                    }
                }
            }

            _handledPageAddressList = _handledPageAddressList.Distinct().ToList();

            if (wrapper != null)
                _dataToHandle = wrapper.RawData;
            else
                _dataToHandle = null;
            
            if(_binarydataToHandle.Count > 0)
                return true;

            // True if any stroke item or any notes page was selected.
            return _dataToHandle != null;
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
            if(_CopiedFiles != null)
                ((TransactionsPenDirectorTrans)transactionReport).AddBinaryReport(_transactionReport, _CopiedFiles.ToArray(), _configuration.Name);
        }
        
        public bool PostSucceeded()
        {
            // Any status other than FAILED counts as success, including NA when no post was
            // attempted.
            return !(_transactionReport.PGCPostStatus == StatusType.FAILED);
        }
    }
}
