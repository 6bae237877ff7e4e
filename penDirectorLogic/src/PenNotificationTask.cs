/*
 * Gathers all pen data in a batch without address filtering. Notes data is merged into one buffer
 * through PenDataWrapper, and stroke data is kept whole. The page addresses of both are collected
 * into a deduplicated _pageAddressList.
 */
using System;
using System.Collections.Generic;
using System.Timers;

using Evmetix.Live.PenAccess.Client;
using Evmetix.Live.PenAccess.Common;
using Evmetix.LogInterface;

using PStream = Evmetix.Live.PenAccess.Common.IPenStream;
using System.IO;
using System.Linq;
namespace penDirectorLogic
{
    class PenNotificationTask : NotificationTaskBase
    {
        public PenNotificationTask(ILogger logger)
            : base(logger)
        {

        }

        /// <summary>
        /// Here we filter the pendata to remove unwanted page addresses
        /// </summary>
        /// <param name="penDataArray"></param>
        /// <returns></returns>
        public override bool FilterData(IPenData[] penDataArray)
        {
            // The stroke list is cleared and the address list is local, so nothing from an earlier
            // batch is carried into this result.
            _binarydataToHandle.Clear();
            List<string> pageaddresslist = new List<string>();
            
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
                    // Every stroke item is kept whole; no address check applies here.
                    _binarydataToHandle.Add(data);
                    //Add the page addresses to the address list
                    Evmetix.Live.PenAccess.Client.PageAddress[] adrs = data.GetPageAddresses();
                    if(adrs != null)
                    {
                        foreach(Evmetix.Live.PenAccess.Client.PageAddress pa in adrs)
                            pageaddresslist.Add(pa.ToString());
                    }
                }

                if (penData != null)
                {
                    if (wrapper == null)
                        wrapper = new PenDataWrapper(penData);
                    else
                        wrapper.Merge(penData);
                }
            }

            if (wrapper != null)
            {
                _dataToHandle = wrapper.RawData;
                // The serial comes from the merged notes data. Without notes data, it falls back
                // to the value of the PenSerial property.
                _penSerial = wrapper.GetPenSerial();

                // Addresses from the notes are appended after those from the stroke items.
                string[] adrs = wrapper.PagesToExtract();
                if (adrs != null && adrs.Length != 0)
                    pageaddresslist.AddRange(adrs);
            }
            else
            {
                _dataToHandle = null;
                _penSerial = PenSerial;
            }

            //Copy the page addresses to the return set
            _pageAddressList = pageaddresslist.Distinct().ToArray();

            // True when either a stroke item or notes data was found, so an empty batch returns
            // false.
            return _binarydataToHandle.Count > 0 || _dataToHandle != null;
        }
   }
}
