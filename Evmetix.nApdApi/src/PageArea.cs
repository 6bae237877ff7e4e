/*
 * Wraps a native page area, reading its attributes, strokes, pidget type, area type, name and
 * bounds from the native API. Bounds, cropped strokes and strokes are created once on first
 * access, cached and given this area as Parent; the other properties query native code on every
 * read. Strings use a two-call pattern, first asking for the size and then filling a buffer, and
 * are decoded up to the first zero byte. Whether the finalizer frees the handle depends on which
 * wrapper is the Parent.
 */
using System;
using System.Drawing;
using System.Runtime.InteropServices;

namespace Evmetix.nApdApi
{
    public class PageArea : ApdResource, ApdAttributeContianer, ApdStrokesContianer, ApdDrawableObject
    {
        /// <summary>
        /// Cached children, each filled at most once; a failed native call throws and leaves the
        /// field null, so the next read retries.
        /// </summary>
        private Bounds _bounds;
        private PenStrokes _CroppedPenStrokes;
        private PenStrokes _PenStrokes;

        internal PageArea(IntPtr handle)
            : base(handle)
        {
        }


        public string[] Attributes
        {
            get
            {
                uint itemlen;
                uint itemcount;
                IntPtr buff = new IntPtr();
                buff = IntPtr.Zero;
                // The first call, with a null pointer, only reports the count and the fixed length
                // of each item; zero items give an empty array.
                APDException.RaiseIfNotSucceeded(ApdApiInternalCAPI.apdPageAreaGetAttributes(_resourceHandle, buff, out itemlen, out itemcount));

                if (itemcount == 0)
                {
                    return new string[0];
                }

                string[] attribs = new string[itemcount];

                // Unmanaged array of itemcount pointers, each pointing to its own itemlen-byte
                // block; for 2 attributes of length 64, that is 2 times IntPtr.Size bytes plus two
                // 64-byte blocks.
                IntPtr wrapperbuf = Marshal.AllocHGlobal((int)(itemcount * Marshal.SizeOf(typeof(IntPtr))));
                IntPtr[] buf = new IntPtr[itemcount];

                try
                {
                    for (int i = 0; i < itemcount; i++)
                    {
                        buf[i] = Marshal.AllocHGlobal(((int)itemlen));
                    }

                    // Copies the pointer values into the unmanaged array, through which the second
                    // native call fills the blocks.
                    Marshal.Copy(buf, 0, wrapperbuf, (int)itemcount);
                    APDException.RaiseIfNotSucceeded(ApdApiInternalCAPI.apdPageAreaGetAttributes(_resourceHandle, wrapperbuf, out itemlen, out itemcount));

                    for (int i = 0; i < itemcount; i++)
                    {
                        byte[] data = new byte[itemlen];
                        Marshal.Copy(buf[i], data, 0, (int)itemlen);
                        // Each block is decoded only up to its first zero byte.
                        attribs[i] = UtfConvert.GetUtf8String(data);
                    }
                    return attribs;
                }

                finally
                {
                    // Runs even when the second call throws, freeing every block and then the
                    // pointer array.
                    for (int i = 0; i < itemcount; i++)
                    {
                        Marshal.FreeHGlobal(buf[i]);
                    }
                    Marshal.FreeHGlobal(wrapperbuf);
                }


            }
        }

        public bool HasAttribute(string attributeName)
        {
            byte[] pArrAttribNameUTF8 = UtfConvert.StringToUtf8(attributeName);
            bool hasAttribute;
            APDException.RaiseIfNotSucceeded(
                ApdApiInternalCAPI.apdPageAreaHasAttribute(this._resourceHandle, pArrAttribNameUTF8, out hasAttribute));
            return hasAttribute;
        }

        public string GetAttributeValue(string attributeName)
        {
            byte[] pArrAttribNameUTF8 = UtfConvert.StringToUtf8(attributeName);
            uint attributeLen;
            // The name is passed zero-terminated; the first call gets the value's length, and the
            // second fills a buffer of that size.
            APDException.RaiseIfNotSucceeded(
                ApdApiInternalCAPI.apdPageAreaGetAttribute(
                this._resourceHandle, pArrAttribNameUTF8, null, out attributeLen));
            byte[] buffer = new byte[attributeLen];
            APDException.RaiseIfNotSucceeded(
                ApdApiInternalCAPI.apdPageAreaGetAttribute(
                this._resourceHandle, pArrAttribNameUTF8, buffer, out attributeLen));
            return UtfConvert.GetUtf8String(buffer);
        }

        public bool HasPenStrokes
        {
            get
            {
                bool hasPenStrokes;
                APDException.RaiseIfNotSucceeded(ApdApiInternalCAPI.apdPageAreaHasPenStrokes(_resourceHandle, out hasPenStrokes));
                return hasPenStrokes;
            }
        }

        /// <summary>
        /// Cropped and uncropped strokes come from separate native calls and are cached separately.
        /// </summary>
        public PenStrokes CroppedStrokes
        {
            get
            {
                if (_CroppedPenStrokes == null)
                {
                    IntPtr ptr;
                    APDException.RaiseIfNotSucceeded(ApdApiInternalCAPI.apdPageAreaGetCroppedPenStrokes(this._resourceHandle, out ptr));
                    _CroppedPenStrokes = new PenStrokes(ptr);
                    _CroppedPenStrokes.Parent = this;
                }
                return _CroppedPenStrokes;
            }
        }

        public PenStrokes Strokes
        {
            get
            {
                if (_PenStrokes == null)
                {
                    IntPtr ptr;
                    APDException.RaiseIfNotSucceeded(ApdApiInternalCAPI.apdPageAreaGetPenStrokes(this._resourceHandle, out ptr));
                    _PenStrokes = new PenStrokes(ptr);
                    _PenStrokes.Parent = this;
                }
                return _PenStrokes;
            }
        }

        public PidgetType PidgetType
        {
            get
            {
                int tmp;
                APDException.RaiseIfNotSucceeded(ApdApiInternalCAPI.apdPageAreaGetPidgetType(_resourceHandle, out tmp));
                // The native integer is cast without a range check, so a value outside the enum
                // comes back as an unnamed PidgetType.
                return (PidgetType)tmp;
            }
        }


        public PageAreaType PageAreaType
        {
            get
            {
                int tmp;
                APDException.RaiseIfNotSucceeded(ApdApiInternalCAPI.apdPageAreaGetType(_resourceHandle, out tmp));
                return (PageAreaType)tmp;
            }
        }

        public string Name
        {
            get
            {
                uint bufferLen;
                // Queries the size first, then fills the buffer; the name is cut at the first zero
                // byte.
                APDException.RaiseIfNotSucceeded(ApdApiInternalCAPI.apdPageAreaGetName(_resourceHandle, null, out bufferLen));
                byte[] buffer = new byte[bufferLen];
                APDException.RaiseIfNotSucceeded(ApdApiInternalCAPI.apdPageAreaGetName(_resourceHandle, buffer, out bufferLen));
                return UtfConvert.GetUtf8String(buffer);
            }
        }

        public Rectangle Bounds
        {
            get
            {
                if (_bounds == null)
                {
                    IntPtr ptr;
                    APDException.RaiseIfNotSucceeded(
                        ApdApiInternalCAPI.apdPageAreaGetBounds(this._resourceHandle, out ptr));
                    _bounds = new Bounds(ptr);
                    _bounds.Parent = this;
                }
                // Only the Bounds wrapper is cached; each read rebuilds the Rectangle from four
                // native calls.
                return _bounds.Rectangle;
            }
        }

        ~PageArea()
        {
            // An area whose Parent is a PageAreas list leaves its handle alone; one reached
            // through Page.GetPageArea, or with no parent, frees it here.
            if (!(this._parent is PageAreas))
            {
                if (this._resourceHandle != IntPtr.Zero)
                {
                    ApdApiInternalCAPI.apdPageAreaFreeHandle(out this._resourceHandle);
                    this._resourceHandle = IntPtr.Zero;
                }
            }
        }
    }
}
