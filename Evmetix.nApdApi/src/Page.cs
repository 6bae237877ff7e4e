/*
 * Wraps a native page handle and reads its number, attributes, pidgets, layout image, strokes,
 * areas, bounds and address from the native API. Child collections read through properties are
 * created once on first access, cached in fields and given this page as Parent. By contrast, the
 * GetLogicalPages overloads, GetPageArea and PageAddress build a new wrapper on every call.
 * Strings come back through a two-call pattern, first asking for the size and then filling a
 * buffer, and UtfConvert decodes them up to the first zero byte. Whether the finalizer frees the
 * handle depends on the Parent.
 */
using System;
using System.Drawing;
using System.Runtime.InteropServices;

namespace Evmetix.nApdApi
{
    public class Page : ApdResource, ApdAttributeContianer, ApdStrokesContianer, ApdDrawableObject
    {
        /// <summary>
        /// Cached child wrappers, each filled at most once on first access and then reused; they
        /// hold this page as Parent, so the page and its children keep each other reachable.
        /// </summary>
        private Attachments _attachments;
        private Bounds _bounds;
        private Pages _LogicalPages;
        private PenStrokes _PenStrokes;
        private PenStrokes _RawPenStrokes;
        private PageAreas _PageAreas;


        internal Page(IntPtr handle)
            : base(handle)
        {
        }

        public Attachments Attachments
        {
            get
            {
                // Lazy load: the native call runs only on the first read. A failing call throws
                // and leaves the field null, so the next read tries again.
                if (_attachments == null)
                {
                    IntPtr ptr;
                    APDException.RaiseIfNotSucceeded(
                        ApdApiInternalCAPI.apdPageGetAttachments(this._resourceHandle, out ptr));
                    _attachments = new Attachments(ptr);
                    _attachments.Parent = this;
                }
                return _attachments;
            }
        }



        public string[] Attributes
        {
            get
            {
                uint itemlen;
                uint itemcount;
                IntPtr buff = new IntPtr();
                buff = IntPtr.Zero;
                // The first call passes a null pointer and only reports the count and the fixed
                // length of every item; zero items return an empty array without allocating.
                APDException.RaiseIfNotSucceeded(ApdApiInternalCAPI.apdPageGetAttributes(_resourceHandle, buff, out itemlen, out itemcount));

                if (itemcount == 0)
                {
                    return new string[0];
                }

                string[] attribs = new string[itemcount];

                // Unmanaged array of itemcount pointers, each pointing to its own itemlen-byte
                // block; for 3 attributes of length 32, that is 3 times IntPtr.Size bytes plus
                // three 32-byte blocks.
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
                    APDException.RaiseIfNotSucceeded(ApdApiInternalCAPI.apdPageGetAttributes(_resourceHandle, wrapperbuf, out itemlen, out itemcount));

                    for (int i = 0; i < itemcount; i++)
                    {
                        byte[] data = new byte[itemlen];
                        Marshal.Copy(buf[i], data, 0, (int)itemlen);
                        // Each block is decoded only up to its first zero byte, so values shorter
                        // than the fixed length come out without padding.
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

        public int PageNumber
        {
            get
            {
                int val;
                APDException.RaiseIfNotSucceeded(ApdApiInternalCAPI.apdPageGetPageNumber(_resourceHandle, out val));
                return val;
            }
        }

        public Pages LogicalPages
        {
            get
            {
                if (_LogicalPages == null)
                {
                    IntPtr ptr;
                    APDException.RaiseIfNotSucceeded(
                        ApdApiInternalCAPI.apdPageGetLogicalPages(this._resourceHandle, out ptr));
                    _LogicalPages = new Pages(ptr);
                    _LogicalPages.Parent = this;
                }
                return _LogicalPages;
            }
        }

        /// <summary>
        /// Unlike LogicalPages, this is not cached: every call makes a new native query and a new
        /// Pages wrapper with this page as Parent.
        /// </summary>
        public Pages GetLogicalPages(PidgetType pidgetType)
        {
            IntPtr ptr;
            APDException.RaiseIfNotSucceeded(ApdApiInternalCAPI.apdPageGetLogicalPagesByPidgetType(this._resourceHandle, (int)pidgetType, out ptr));
            Pages p = new Pages(ptr);
            p.Parent = this;
            return p;
        }

        public Pages GetLogicalPages(string areaName)
        {
            IntPtr ptr;
            byte[] areaNameUTF8 = UtfConvert.StringToUtf8(areaName);

            APDException.RaiseIfNotSucceeded(ApdApiInternalCAPI.apdPageGetLogicalPagesByAreaName(this._resourceHandle, areaNameUTF8, out ptr));
            Pages p = new Pages(ptr);
            p.Parent = this;
            return p;
        }

        /// <summary>
        /// The array goes to native code together with its own length; a null array throws
        /// NullReferenceException at Length before any native call.
        /// </summary>
        public Pages GetLogicalPages(int[] pidgetIds)
        {
            IntPtr ptr;
            APDException.RaiseIfNotSucceeded(
                ApdApiInternalCAPI.apdPageGetLogicalPagesByPidgetId(
                this._resourceHandle, pidgetIds, (uint)pidgetIds.Length,
                out ptr));
            Pages p = new Pages(ptr);
            p.Parent = this;
            return p;
        }


        /// <summary>
        /// Only the Bounds wrapper is cached; each read still builds a new Rectangle from four
        /// native calls.
        /// </summary>
        public Rectangle Bounds
        {
            get
            {
                if (_bounds == null)
                {
                    IntPtr ptr;
                    APDException.RaiseIfNotSucceeded(
                        ApdApiInternalCAPI.apdPageGetBounds(this._resourceHandle, out ptr));
                    _bounds = new Bounds(ptr);
                    _bounds.Parent = this;
                }
                return _bounds.Rectangle;

            }
        }

        public bool IsChecked(int id)
        {
            bool val;
            APDException.RaiseIfNotSucceeded(ApdApiInternalCAPI.apdPageIsChecked(_resourceHandle, id, out val));
            return val;
        }

        public string LayoutImage
        {
            get
            {
                uint imagelen;
                // Queries the size first, then fills the buffer; the bytes are returned as a UTF-8
                // string cut at the first zero.
                APDException.RaiseIfNotSucceeded(ApdApiInternalCAPI.apdPageGetLayoutImage(_resourceHandle, null, out imagelen));
                byte[] buffer = new byte[imagelen];
                APDException.RaiseIfNotSucceeded(ApdApiInternalCAPI.apdPageGetLayoutImage(_resourceHandle, buffer, out imagelen));
                return UtfConvert.GetUtf8String(buffer);
            }
        }

        public bool HasAttribute(string attributeName)
        {
            byte[] pArrAttribNameUTF8 = UtfConvert.StringToUtf8(attributeName);
            bool hasAttribute;
            APDException.RaiseIfNotSucceeded(
                ApdApiInternalCAPI.apdPageHasAttribute(this._resourceHandle, pArrAttribNameUTF8, out hasAttribute));
            return hasAttribute;
        }
        public bool HasPidget(int id)
        {
            bool hasPidget;
            APDException.RaiseIfNotSucceeded(
                ApdApiInternalCAPI.apdPageHasPidget(this._resourceHandle, id, out hasPidget));
            return hasPidget;
        }

        public string GetAttributeValue(string attributeName)
        {
            byte[] pArrAttribNameUTF8 = UtfConvert.StringToUtf8(attributeName);
            uint attributeLen;
            // The name is sent zero-terminated; the first call returns the value's byte length,
            // and the second fills a buffer of that size.
            APDException.RaiseIfNotSucceeded(
                ApdApiInternalCAPI.apdPageGetAttribute(
                this._resourceHandle, pArrAttribNameUTF8, null, out attributeLen));
            byte[] buffer = new byte[attributeLen];
            APDException.RaiseIfNotSucceeded(
                ApdApiInternalCAPI.apdPageGetAttribute(
                this._resourceHandle, pArrAttribNameUTF8, buffer, out attributeLen));

            return UtfConvert.GetUtf8String(buffer);
        }


        public bool HasPenStrokes
        {
            get
            {
                bool hasPenStrokes;
                APDException.RaiseIfNotSucceeded(ApdApiInternalCAPI.apdPageHasPenStrokes(_resourceHandle, out hasPenStrokes));
                return hasPenStrokes;
            }
        }

        /// <summary>
        /// Raw and processed strokes come from different native calls and are cached separately.
        /// </summary>
        public PenStrokes RawStrokes
        {
            get
            {
                if (_RawPenStrokes == null)
                {
                    IntPtr ptr;
                    APDException.RaiseIfNotSucceeded(ApdApiInternalCAPI.apdPageGetRawPenStrokes(this._resourceHandle, out ptr));
                    _RawPenStrokes = new PenStrokes(ptr);
                    _RawPenStrokes.Parent = this;
                }
                return _RawPenStrokes;
            }
        }

        public PenStrokes Strokes
        {
            get
            {
                if (_PenStrokes == null)
                {
                    IntPtr ptr;
                    APDException.RaiseIfNotSucceeded(ApdApiInternalCAPI.apdPageGetPenStrokes(this._resourceHandle, out ptr));
                    _PenStrokes = new PenStrokes(ptr);
                    _PenStrokes.Parent = this;
                }
                return _PenStrokes;
            }
        }


        public PageArea GetPageArea(string pageAreaName)
        {
            IntPtr ptr;
            byte[] pageAreaNameUTF8 = UtfConvert.StringToUtf8(pageAreaName);
            APDException.RaiseIfNotSucceeded(ApdApiInternalCAPI.apdPageGetPageArea(
                this._resourceHandle, pageAreaNameUTF8, out ptr));
            // Creates a new PageArea per call. Its Parent is this page, not a PageAreas list, so
            // its finalizer frees its handle.
            PageArea pa = new PageArea(ptr);
            pa.Parent = this;
            return pa;
        }

        public PageAreas PageAreas
        {
            get
            {
                if (_PageAreas == null)
                {
                    IntPtr ptr;
                    APDException.RaiseIfNotSucceeded(
                        ApdApiInternalCAPI.apdPageGetPageAreas(this._resourceHandle, out ptr));
                    _PageAreas = new PageAreas(ptr);
                    _PageAreas.Parent = this;
                }
                return _PageAreas;
            }
        }

        public PageAddress PageAddress
        {
            get
            {
                IntPtr ptr;
                APDException.RaiseIfNotSucceeded(ApdApiInternalCAPI.apdPageGetPageAddress(_resourceHandle, out ptr));
                // Not cached and given no Parent; each read returns a new PageAddress that frees
                // its own handle when finalized.
                return new PageAddress(ptr);
            }
        }

        ~Page()
        {
            // A page whose Parent is a Pages collection leaves its handle alone; a page with any
            // other Parent, or none, frees it here.
            if (!(_parent is Pages))
            {
                if (this._resourceHandle != IntPtr.Zero)
                {
                    ApdApiInternalCAPI.apdPageFreeHandle(out this._resourceHandle);
                    this._resourceHandle = IntPtr.Zero;
                }
            }
        }
    }
}
