using System;
using System.Collections.Generic;
using System.Threading;
using Evmetix.Service;
using Evmetix.Util;
using Evmetix.LogInterface;
using ThreadState = System.Threading.ThreadState;

namespace penDirectorLogic
{
	//! Handling PGC file.
	/** @class PgcReader
     *  PGC reader loads pgc data from the pen. It canb extract a subset of the strokes in the pen.
	 */
	class PgcReader
	{
        public PenDataWrapper _pgcData;
        
        //! Logger instance to log messages to
        private ILogger _logger;

		//! Constructor.
		/** @param pgcData PGC data wrapper.
		 */

		public PgcReader(PenDataWrapper pgcData, ILogger logger)
		{
            _pgcData = pgcData;
            _logger = logger;
		}

        public PenDataWrapper PgcData
        {
            get { return _pgcData; }
        }

        /// <summary>
        /// Drops pages found in handledAddresses and wraps a new extract of the rest. When nothing
        /// is left, _pgcData becomes null, and later calls return at once. On failure the error is
        /// logged and _pgcData keeps its previous value.
        /// </summary>
        public void RemoveHandledAddresses(List<string> handledAddresses)
        {
            try
            {
                //nothing to remove from
                if (_pgcData == null)
                {
                    return;
                }

                string[] allPages = _pgcData.PagesToExtract();
                List<string> pagesNotHandledYet = new List<string>();
                foreach (string item in allPages)
                {
                    // Exact string match against each handled address.
                    if (!handledAddresses.Contains(item))
                    {
                        pagesNotHandledYet.Add(item);
                    }
                }
                if (pagesNotHandledYet.Count > 0)
                {
                    //use the pen data wrapper again to extract the nonhandled pages
                    PenDataWrapper newData = new PenDataWrapper(_pgcData.Extract(pagesNotHandledYet.ToArray()));
                    _pgcData = newData;                               
                }
                else
                {
                    //if there is not data left, assign just null
                    _pgcData = null;
                }
            }
            catch (Exception ex)
            {
                if (_logger != null)
                {
                    _logger.error("Failed to remove handled pages from pgc data", ex);
                }
            }
        }

    }
}
