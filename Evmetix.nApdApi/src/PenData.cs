namespace Evmetix.nApdApi
{
	using System;
	using System.Drawing;
	using System.Runtime.InteropServices;
#if PocketPC
    using System.Windows.Forms;
#else
#endif

	/// <summary>
	/// Represents a APD Pen data.
	/// </summary>
	public class PenData : ApdResource
	{															   
		Pages _pages;
		Pages _rawPages;
		Pages _UndefinedPages;

		/// <summary>
		/// Constructor accepting the PEN data.
		/// </summary>
		/// <param name="data">Data loaded from a PGC file</param>
		public PenData(byte[] data)
		{
			APDException.RaiseIfNotSucceeded(ApdApiInternalCAPI.apdInitialize(data, data.Length, out _resourceHandle));
		}

		internal PenData(IntPtr handle) : base (handle)
		{
		}

		/// <summary>
		/// Extracts a new PenData (PGC file) from an existing PenData based on the provided
		/// page addresses. The renderings of the selected pages will be part of the
		/// returned PenData.
		/// </summary>
		/// <param name="addresses">Page addresses to filter for</param>
		/// <returns>A new PenData containing only the selected pages. </returns>
		public PenData Extract(PageAddress[] addresses)
		{
			IntPtr[] inAddresses = new IntPtr[addresses.Length];
			for(int i = 0; i < addresses.Length; i++)
				inAddresses[i] = addresses[i].ResourceHandle;

			IntPtr result = IntPtr.Zero;
			APDException.RaiseIfNotSucceeded( ApdApiInternalCAPI.apdExtractPenData(_resourceHandle, inAddresses, addresses.Length, out result));
			return new PenData(result);
		}

		/// <summary>
		/// Merges two PenData objects into one
		/// </summary>
		/// <param name="penData1">An APD PenData object</param>
		/// <param name="penData2">An APD PenData object</param>
		/// <returns>Returns one PenData object with the contents from two input PenData objects. </returns>
		public static PenData Merge(PenData penData1, PenData penData2)
		{
			IntPtr result = IntPtr.Zero;
			APDException.RaiseIfNotSucceeded( ApdApiInternalCAPI.apdMergePenData(penData1.ResourceHandle,penData2.ResourceHandle, out result));
			return new PenData(result);
		}
  

        /// <summary>
        /// Returns the ManufacturerData of the PenData.
        /// The length of the buffer should be 1024 bytes.
        /// The returned byte array should represent a string containing the manufacturer data. 
        /// The encoding is utf-8.
        /// </summary>
        public byte[] ManufacturerData
        {
            get
            {
                IntPtr Output = Marshal.AllocHGlobal(1024);
                try
                {
                    uint Length;
                    APDException.RaiseIfNotSucceeded(ApdApiInternalCAPI.apdGetManufacturerData(this._resourceHandle, Output, out Length));
                    Byte[] bufferCopy = new byte[Length];
                    Marshal.Copy(Output, bufferCopy, 0, (int)Length);
                    return bufferCopy;
                }
                finally
                {
                    Marshal.FreeHGlobal(Output);
                }
            }
        }

		/// <summary>
		/// Returns the Pen Brand of the PenData.
		/// The length of the buffer must be 128 byte.
		/// The string representing Pen brand name encoded as utf-8.
		/// The string is always null terminated.
		/// </summary>
        public string PenBrand
		{
			get
			{
                Byte[] bufferCopy = new byte[128];
                APDException.RaiseIfNotSucceeded(ApdApiInternalCAPI.apdGetPenBrand(this._resourceHandle, bufferCopy));
                return UtfConvert.GetUtf8String(bufferCopy);
			}
		}
        /// <summary>
        /// Returns the SystemTime of the PenData.
        /// </summary>
        public DateTime SystemTime
        {
            get
            {
                Int64 _Time=0;
                APDException.RaiseIfNotSucceeded(ApdApiInternalCAPI.apdGetSystemTime(_resourceHandle, out _Time));
                return TimeConverter.APDTimeToDateTime(0,_Time);
            }
        }
        /// <summary>
        /// Returns the DassDiff of the PenData
		/// The difference between the system time and the DASS server time.
		/// </summary>
        public Int64 DassDiff
        {
            get
            {
                Int64 _Diff=0;
                APDException.RaiseIfNotSucceeded(ApdApiInternalCAPI.apdGetDassDiff(_resourceHandle, out _Diff));
                return _Diff;
            }
        }
        /// <summary>
        /// Returns the ProtocolVersion of the penData.
        /// The length of the buffer must be four bytes.
        /// The string is always null terminated.
        /// </summary>
        public string ProtocolVersion
        {
            get
            {
                Byte[] bufferCopy = new byte[4];
                APDException.RaiseIfNotSucceeded(ApdApiInternalCAPI.apdGetProtocolVersion(this._resourceHandle, bufferCopy));
                return UtfConvert.GetUtf8String(bufferCopy);                
            }
        }
        /// <summary>
        /// Returns Pgc Version for this penData
        /// </summary>
        public Int16 PgcVersion
        {
            get
            {
                Int16 Version=0;
                APDException.RaiseIfNotSucceeded(ApdApiInternalCAPI.apdGetPgcVersion(this._resourceHandle, out  Version));
                return  Version;
            }
        }
        /// <summary>
        /// Returns PenSerial for this PenData
        /// The length of the buffer must be minimum 15 chars. In hex dev code
        /// consists of 6 chars, the string is always null terminated.
        /// </summary>
        public string PenSerial
        {
            get
            {
                Byte[] bufferCopy = new byte[15];
                APDException.RaiseIfNotSucceeded(ApdApiInternalCAPI.apdGetPenSerial(this._resourceHandle, bufferCopy));
                return UtfConvert.GetUtf8String(bufferCopy);
            }
        }
        /// <summary>
        /// Returns PenSoftwareVersion stored in PenData
        /// The length of the buffer must be four bytes. 
        /// The string is always null terminated.
        /// </summary>
        public string PenSoftwareVersion
        {
            get
            {
                Byte[] bufferCopy = new byte[4];
                APDException.RaiseIfNotSucceeded(ApdApiInternalCAPI.apdGetPenSoftwareVersion(this._resourceHandle, bufferCopy));
                return UtfConvert.GetUtf8String(bufferCopy);
            }
        }
        /// <summary>
        /// Returns PenSoftwareVersionNumber
        /// </summary>
        public Int16 PenSoftwareVersionNumber
        {
            get
            {
                Int16 Version=0;
                APDException.RaiseIfNotSucceeded(ApdApiInternalCAPI.apdGetPenSoftwareVersionNumber(this._resourceHandle, out  Version));
                return  Version;
            }
        }
        /// <summary>
        /// Returns the raw pages of the pen data.
        /// The pages are cached.
        /// </summary>
        public Pages RawPages
        {
            get
            {
                if(_rawPages == null)
                {
                    IntPtr handle;
                    APDException.RaiseIfNotSucceeded(ApdApiInternalCAPI.apdGetRawPages(this._resourceHandle, out handle));
                    _rawPages = new Pages(handle);
                    _rawPages.Parent = this;
                }
                return _rawPages;
            }
        }
        /// <summary>
        /// Returns the pages of the pen data.
        /// The pages are cached.
        /// </summary>
		public Pages Pages
		{
			get
			{
				if(_pages == null)
				{
					IntPtr handle;
					APDException.RaiseIfNotSucceeded(ApdApiInternalCAPI.apdGetPages(this._resourceHandle, out handle));
					_pages = new Pages(handle);
					_pages.Parent = this;
				}
				return _pages;
            }
        }

        /// <summary>
        /// Returns the undefined pages of the pen data.
        /// The pages are cached.
        /// </summary>
        public Pages UndefinedPages
        {
            get
            {
                if (_UndefinedPages == null)
                {
					IntPtr handle;
					APDException.RaiseIfNotSucceeded(ApdApiInternalCAPI.apdGetUndefinedPages(this._resourceHandle, out handle));
					_UndefinedPages = new Pages(handle);
					_UndefinedPages.Parent = this;
				}
				return _UndefinedPages;
            }
        }

        /// <summary>
        /// Returns the LogicalBooks of the PenData
        /// </summary>
		public LogicalBooks LogicalBooks
		{
			get
			{
				IntPtr handle;
				APDException.RaiseIfNotSucceeded(ApdApiInternalCAPI.apdGetLogicalBooks(this._resourceHandle, out handle));
				LogicalBooks Books = new LogicalBooks(handle);
				Books.Parent = this;
				return Books;
			}
        }

        /// <summary>
        /// Gets LogicalBooks from PenData object that corresponds to the type given by the input parameter.
        /// </summary>
        /// <param name="pidgetType">Type of the pidget</param>
        /// <returns>LogicalBooks object corersponding the input type</returns>
		public LogicalBooks GetLogicalBooks(PidgetType pidgetType)
		{
			IntPtr handle;
			APDException.RaiseIfNotSucceeded(ApdApiInternalCAPI.apdGetLogicalBooksByPidgetType(this._resourceHandle, (int)pidgetType, out handle));
			LogicalBooks Books = new LogicalBooks(handle);
			Books.Parent = this;
			return Books;
		}

        /// <summary>
        /// Gets LogocalBooks of the PenData with wanted areaname
        /// </summary>
        /// <param name="areaName">Name of the area taken from Pidget design</param>
        /// <returns>Tries to find wanted area name and returns logical book if found
        ///          otherwise throws APDException</returns>
		public LogicalBooks GetLogicalBooks(String areaName)
		{
			IntPtr handle;
            byte[] inAreaName = UtfConvert.StringToUtf8(areaName);
            APDException.RaiseIfNotSucceeded(ApdApiInternalCAPI.apdGetLogicalBooksByAreaName(this._resourceHandle, inAreaName,  out handle));
			LogicalBooks Books = new LogicalBooks(handle);
			Books.Parent = this;
			return Books;
		}
        /// <summary>
        /// Returns LogicalBooks from the PenData that corresponds to the logical book IDs found.
        /// </summary>
        /// <param name="pidgetIds">Ids given in Pidgets design</param>
        /// <returns>LogicalBooks containing wanted pidget ids</returns>
        public LogicalBooks GetLogicalBooks(int[] pidgetIds)
        {
            IntPtr handle;
            APDException.RaiseIfNotSucceeded(ApdApiInternalCAPI.apdGetLogicalBooksByPidgetId(this._resourceHandle, pidgetIds, (uint)pidgetIds.Length, out handle));
            LogicalBooks Books = new LogicalBooks(handle);
            Books.Parent = this;
            return Books;
        }
        /// <summary>
        /// Returns whether the PenData contains a book request when searching for pidgets (logical books)
        /// </summary>
        /// <returns>true if the PenData contains a book request when searching for pidgets (logical books), otherwise false. </returns>
		public bool BookRequest
		{
			get
			{
				bool IsBookRequest =false;
				APDException.RaiseIfNotSucceeded(ApdApiInternalCAPI.apdIsBookRequest(this._resourceHandle, out IsBookRequest));
				return IsBookRequest;
			}
		}

        /// <summary>
        /// Gets the STREAM (Pen data) block inside the PenData
        /// </summary>
        public byte[] Stream
        {
            get
            {
                uint Length;
                APDException.RaiseIfNotSucceeded(ApdApiInternalCAPI.apdGetStream(this._resourceHandle, null, out Length));
                byte[] bufferCopy = new byte[Length];
                APDException.RaiseIfNotSucceeded(ApdApiInternalCAPI.apdGetStream(this._resourceHandle, bufferCopy, out Length));
                return bufferCopy;
            }
        }

        /// <summary>
        /// Returns the MobilePhone information of the PenData.
        /// The length of the buffer is 128 bytes.
        /// The string is always null terminated.
        /// </summary>
        public string MobilePhone
        {
            get
            {
                Byte[] bufferCopy = new byte[128];
                APDException.RaiseIfNotSucceeded(ApdApiInternalCAPI.apdGetMobilePhone(this._resourceHandle, bufferCopy));
                return UtfConvert.GetUtf8String( bufferCopy);
            }
        }

        /// <summary>
        /// Returns the EmailAddress information of the PenData.
        /// The length of the buffer is 128 bytes.
        /// The string is always null terminated.
        /// </summary>
        public string EmailAddress
        {
            get
            {
                Byte[] bufferCopy = new byte[128];
                APDException.RaiseIfNotSucceeded(ApdApiInternalCAPI.apdGetEmailAddress(this._resourceHandle, bufferCopy));
                return UtfConvert.GetUtf8String( bufferCopy);
            }
        }

        /// <summary>
        /// Returns Fullname of the PenData.
        /// The length of the buffer must be 128 bytes.
        /// The string is always null terminated.
        /// </summary>
        public string FullName
        {
            get
            {
                Byte[] bufferCopy = new byte[128];
                APDException.RaiseIfNotSucceeded(ApdApiInternalCAPI.apdGetFullName(this._resourceHandle, bufferCopy));
                return UtfConvert.GetUtf8String( bufferCopy);
            }
        }

        /// <summary>
        /// Returns page adress from the PenData object that is and MagicBox.
        /// </summary>
        /// <returns>PageAddress of the MagicBox page. </returns>
        public PageAddress MagicBoxPageAddress
        {
            get
            {
                IntPtr addressHandle;
                APDException.RaiseIfNotSucceeded(ApdApiInternalCAPI.apdGetMagicBoxPageAddress(this._resourceHandle, out addressHandle));
                return new PageAddress(addressHandle);
            }
        }

        /// <summary>
        /// Returns Magic Box ID found from page (see MagicBoxPageAddress). 
        /// Magic box ID is taken from map id part and area id part from page address. Concatenation of those two 
        /// forms magic box ID. 
        /// </summary>
        public int MagicBoxId
        {
            get
            {
                int magicBoxId = 0;
                APDException.RaiseIfNotSucceeded(ApdApiInternalCAPI.apdGetMagicBoxId(this._resourceHandle, out magicBoxId));
                return magicBoxId;
            }
        }
        /// <summary>
        /// Returns Mac Address found from STREAM block
        /// </summary>
        public UInt64 MacAddressAuthenticator
        {
            get
            {
                UInt64 MacAddr = 0;
                APDException.RaiseIfNotSucceeded(ApdApiInternalCAPI.apdGetMacAddressAuthenticator(this._resourceHandle, out  MacAddr));
                return MacAddr;
            }
        }

		/// <summary>
		/// Gets page from the PenData object with in given PageAddress object.
		/// </summary>
		/// <param name="address">Wanted page address with also map id</param>
		/// <returns>Page object that corresponds the input page address</returns>
		public Page GetPage(PageAddress address)
		{
			IntPtr handle;
			APDException.RaiseIfNotSucceeded(ApdApiInternalCAPI.apdGetPage(this._resourceHandle, address.ResourceHandle, out handle));
			Page page = new Page(handle);
			page.Parent = this;
			return page;
        }

		/// <summary>
		/// Destructor responsible for freeing the APD resource.
		/// </summary>
		~PenData()
		{
			if(_resourceHandle != IntPtr.Zero)
			{
				ApdApiInternalCAPI.apdPenDataFreeHandle(out _resourceHandle);
				_resourceHandle = IntPtr.Zero;
			}
		}
    }
}
