using System;
using System.Linq;
using Evmetix.Service;
using Evmetix.Util;

namespace penDirectorLogic
{
	//! Wrapper class for usable objects returned when downloading PGC from the pen.
    public class PenDataWrapper
    {
		//! PGC data of strokes in the pen.
        private byte[] _PgcFileData;

		/** Object wrapping the PGC data.
		 */
		private PenRequest _Request;

		/** Object for splitting the PGC into several files.
		 */
		private PgcSplitter _Splitter;

		private PgcSplitterEx _splitterEx;

		//! Addresses of pages in the PGC file. Not loaded automatically!
		private string[] _PagesToExtract;

		/** @brief Constructor
         * Construct a new wrapper object.
		 * @param PgcFileData PgcFileData data to wrap.
		 */
		public PenDataWrapper( byte[] PgcFileData )
		{
			// The request is built here. The getters call InitializeRequest again, which does
			// nothing once the request exists.
			_PgcFileData = PgcFileData;

			InitializeRequest();
		}
		
		public byte[] RawData
		{
            get { return _PgcFileData; }
		}

		public string GetPenOwner()
		{
            InitializeRequest();

            // Only the first element is used, trimmed and with commas turned into spaces, e.g. "
            // x,y " becomes "x y". An empty array gives "". A null element is returned as null.
            object[] propertiesArray = (object[])_Request.GetProperty((short)8202);

		    string propertyValue = "";

            if (propertiesArray.Length > 0)
		    {
                propertyValue = (string)propertiesArray[0];
                if (propertyValue != null)
                {
                    propertyValue = propertyValue.Trim();
                    propertyValue = propertyValue.Replace(',', ' ');
                }
            }
            
            return propertyValue;
        }

		public string GetPenSerial()
        {
            InitializeRequest();

			return _Request.PenId;
		}

        public string GetProductName()
        {
            InitializeRequest();

            return (string)_Request.GetProperty(36);
        }

        public long GetSystemTime()
        {
            InitializeRequest();

            // The property is a hex string, e.g. "1F" gives 31. Non-hex text throws
            // FormatException.
            return long.Parse((string)_Request.GetProperty(33), System.Globalization.NumberStyles.HexNumber);
        }

        public void Post(string Url)
        {
            HttpClient client = new HttpClientClass();

			client.Post(Url, _PgcFileData);
		}

		/// <summary>
		/// Pages to extract (addresses).
		/// </summary>
		/// <returns>Array of addresses.</returns>
		public string[] PagesToExtract()
		{
			// The splitter and page list are loaded once, from the bytes present at the first
			// call. A later Merge replaces _PgcFileData but not these.
			InitializeSplitter();

			return _PagesToExtract;
		}

		/// <summary>
		/// True when the PGC data holds at least one page.
		/// </summary>
		public bool HasStrokes()
		{
			return PagesToExtract().Length > 0;
		}

		/// <summary>
		/// Extract pages with the given addresses.
		/// </summary>
		/// <param name="Addresses">Addresses of pages to extract.</param>
		/// <returns>PGC data containing the extracted pages.</returns>
		public byte[] Extract(string[] Addresses)
		{
			InitializeSplitter();

			return _Splitter.Save(Addresses);
		}

		public void Merge(PenDataWrapper dataToMergeWith)
		{
			Merge(dataToMergeWith.RawData);
		}

		public void Merge(byte[] dataToMergeWith)
		{
            InitializeSplitterEx();

			// InitializeSplitterEx clears the merger and reloads this wrapper's current bytes
			// first, so earlier merges do not pile up inside it.
			object handle = _splitterEx.Insert(dataToMergeWith);

			_PgcFileData = (byte[])_splitterEx.Extract(handle);
		}
		
		private void InitializeRequest()
		{
            if (_Request == null)
			{
				_Request = new PenRequestClass();
				_Request.Initialize(_PgcFileData);
			}
		}

		private void InitializeSplitter()
		{
            if (_Splitter == null)
			{
				_Splitter = new PgcSplitterClass();
				
				object[] PagesToExtract = (object[])_Splitter.Load(_PgcFileData);
				
				_PagesToExtract = Array.ConvertAll<object, string>(PagesToExtract, obj => (string)obj);
			}
		}

		private void InitializeSplitterEx()
		{
            if (_splitterEx == null)
			{
				_splitterEx = new PgcSplitterExClass();
			}
			_splitterEx.Clear();

			_splitterEx.Insert(_PgcFileData);
		}
    }
}
