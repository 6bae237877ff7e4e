namespace Evmetix.nApdApi
{
	using System;
    using System.Collections;
	using System.Drawing;

	/// <summary>
	/// <list type="number">
	/// <listheader>
	/// Constructor without parameters is not implemented because object must be got from <see cref="PenStroke"/>.
	/// </listheader>
	/// </list>
	/// </summary>
	public class PenStrokes : ApdResource, ApdDrawableObject, IEnumerable, IAPDContainer<PenStroke>
	{
		Bounds _bounds;

		internal PenStrokes(IntPtr handle) : base (handle)
		{
		}

		/// <summary>
		/// Gets or sets the byte stream data. See APD information model for format discription. Parsing logic is inside nApdApi dll and internal c++ dll.
		/// </summary>
		public byte[] Stream
		{
			get
			{
				int dataSize;
				//Initial call to get output buffer size
				APDException.RaiseIfNotSucceeded( ApdApiInternalCAPI.apdPenStrokesGetStream(_resourceHandle,null,out dataSize));
				// Sized from the first call's count; the second call fills it in full, and a size
				// of zero gives an empty array.
				byte[] returnvalue = new byte[dataSize];
				//Second call will write a data to buffer
				APDException.RaiseIfNotSucceeded( ApdApiInternalCAPI.apdPenStrokesGetStream(_resourceHandle,returnvalue,out dataSize));
				return returnvalue;
            }
            set
            {
                // A null value throws before the native call, because Length is read first.
                APDException.RaiseIfNotSucceeded(ApdApiInternalCAPI.apdPenStrokesSetStream(_resourceHandle, value, value.Length));
                _bounds = null;
            }
        }

		/// <summary>
		/// Gets bounds for PenStrokes 
		/// </summary>
		public Rectangle Bounds
		{
			get
			{
				// Bounds is fetched once and kept; setting Stream clears the cached rectangle so
				// the next read fetches it again.
				if(_bounds == null)
				{
					IntPtr handle;
					APDException.RaiseIfNotSucceeded(ApdApiInternalCAPI.apdPenStrokesGetBounds(this._resourceHandle, out handle));
					_bounds = new Bounds(handle);
					_bounds.Parent = this;
				}
				return _bounds.Rectangle;
			}
		}

        /// <summary>
        /// Gets the number of PenStroke objects that the PenStrokes contain
        /// </summary>
		public uint Count
		{
			get
			{
				uint number = 0;
				APDException.RaiseIfNotSucceeded(ApdApiInternalCAPI.apdPenStrokesGetCount(this._resourceHandle, out number));
				return number;
			}
		}

		/// <summary>
		/// Gets PenStroke object with in index parameter
		/// If index is bigger than the collection some unpredicted complications in/out this dll can be occured.
		/// </summary>
		/// <param name="index">Index of the PenStroke object</param>
		/// <returns>PenStroke object in index</returns>
		public PenStroke GetItem(uint index)
		{
			IntPtr handle;
			// The index is not checked here, so keep it below Count.
			APDException.RaiseIfNotSucceeded(ApdApiInternalCAPI.apdPenStrokesGetItem(this._resourceHandle, index, out handle));
			PenStroke penStroke = new PenStroke(handle);
			// Parent keeps this collection reachable while the stroke is alive, so the finalizer
			// cannot free the handle the stroke came from.
			penStroke.Parent = this;
			return penStroke;
        }

        /// <summary>
        /// Destructor responsible for freeing the APD resource.
        /// </summary>
		~PenStrokes()
		{
			if(_resourceHandle != IntPtr.Zero)
			{
				// The free call zeroes the handle through its out parameter, and the test above
				// keeps a second run from freeing it twice.
				ApdApiInternalCAPI.apdPenStrokesFreeHandle(out _resourceHandle);
				_resourceHandle = IntPtr.Zero;
			}
		}

        /// <summary>
        /// Returns an enumerator that can iterate through PenStroke in PenStrokes.
        /// </summary>
        /// <returns>Returns an enumerator that can iterate through PenStroke objects in PenStrokes.</returns>
        public IEnumerator GetEnumerator()
        {
            // The enumerator walks the strokes through this container's item access.
            return new APDPageEnumerator<PenStrokes, PenStroke>(this);
        }
	}
}
