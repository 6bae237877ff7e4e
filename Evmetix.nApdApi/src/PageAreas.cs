/*
 * Wraps a native list of page areas. Count and GetItem query it on each call, GetEnumerator walks
 * it through APDPageEnumerator, and the finalizer frees the list's handle.
 */
using System;
using System.Collections;

namespace Evmetix.nApdApi
{
    public class PageAreas : ApdResource, IEnumerable, IAPDContainer<PageArea>
    {
        internal PageAreas(IntPtr handle)
            : base(handle)
        { }

        public uint Count
        {
            get
            {
                UInt32 count;
                APDException.RaiseIfNotSucceeded(ApdApiInternalCAPI.apdPageAreasGetCount(_resourceHandle, out count));
                return count;
            }
        }

        public PageArea GetItem(uint index)
        {
            IntPtr ptr;
            APDException.RaiseIfNotSucceeded(ApdApiInternalCAPI.apdPageAreasGetItem(_resourceHandle, index, out ptr));
            // Items get this list as Parent, which makes their finalizer skip freeing their handle
            // and keeps the list reachable while an item is.
            PageArea p = new PageArea(ptr);
            p.Parent = this;
            return p;
        }

        ~PageAreas()
        {
            if (this._resourceHandle != IntPtr.Zero)
            {
                ApdApiInternalCAPI.apdPageAreasFreeHandle(out this._resourceHandle);
                this._resourceHandle = IntPtr.Zero;
            }
        }

        public IEnumerator GetEnumerator()
        {
            return new APDPageEnumerator<PageAreas, PageArea>(this);
        }
    }
}
