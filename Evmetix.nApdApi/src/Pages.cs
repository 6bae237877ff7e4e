/*
 * Wraps a native list of pages. Count and GetItem query it on each call, GetEnumerator walks it
 * through APDPageEnumerator, and the finalizer frees the list's handle.
 */
using System;
using System.Collections;

namespace Evmetix.nApdApi
{
    // this class shoulnd't have have a .net wrapper page and  only acts
    // as a temporary holder of pages.

    public class Pages : ApdResource, IEnumerable, IAPDContainer<Page>
    {
        internal Pages(IntPtr handle)
            : base(handle)
        { }

        public uint Count
        {
            get
            {
                UInt32 count;
                APDException.RaiseIfNotSucceeded(ApdApiInternalCAPI.apdPagesGetCount(_resourceHandle, out count));
                return count;
            }
        }

        public Page GetItem(uint index)
        {
            IntPtr ptr;
            APDException.RaiseIfNotSucceeded(ApdApiInternalCAPI.apdPagesGetItem(_resourceHandle, index, out ptr));
            // Items get this list as Parent, so the Page finalizer skips freeing their handles,
            // and the list stays reachable while any item is.
            Page p = new Page(ptr);
            p.Parent = this;
            return p;
        }


        ~Pages()
        {
            if (this._resourceHandle != IntPtr.Zero)
            {
                ApdApiInternalCAPI.apdPagesFreeHandle(out this._resourceHandle);
                this._resourceHandle = IntPtr.Zero;
            }
        }
        public IEnumerator GetEnumerator()
        {
            return new APDPageEnumerator<Pages, Page>(this);
        }

    }
}
