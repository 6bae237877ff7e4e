/*
 * Wraps a native list of logical books, each exposed as a Pages collection. Count and GetItem go
 * to the native list on every call, GetEnumerator walks it by index through APDPageEnumerator, and
 * the finalizer frees the list's handle.
 */
using System;
using System.Collections;

namespace Evmetix.nApdApi
{
    // this class shoulnd't have have a .net wrapper region/book and  only acts
    // as a temporary holder of the pages.
    public class LogicalBooks : ApdResource, IEnumerable, IAPDContainer<Pages>
    {
        internal LogicalBooks(IntPtr handle)
            : base(handle)
        { }

        public uint Count
        {
            get
            {
                UInt32 count;
                APDException.RaiseIfNotSucceeded(ApdApiInternalCAPI.apdLogicalBooksGetCount(_resourceHandle, out count));
                return count;
            }
        }

        public Pages GetItem(uint index)
        {
            IntPtr ptr;
            APDException.RaiseIfNotSucceeded(ApdApiInternalCAPI.apdLogicalBooksGetItem(_resourceHandle, index, out ptr));
            // Each call wraps a fresh handle in a new Pages object, which frees that handle in its
            // own finalizer; Parent ties it to this list so the list stays reachable in the
            // meantime.
            Pages p = new Pages(ptr);
            p.Parent = this;
            return p;
        }


        ~LogicalBooks()
        {
            if (this._resourceHandle != IntPtr.Zero)
            {
                ApdApiInternalCAPI.apdLogicalBooksFreeHandle(out this._resourceHandle);
                this._resourceHandle = IntPtr.Zero;
            }
        }

        public IEnumerator GetEnumerator()
        {
           return new APDPageEnumerator<LogicalBooks,Pages>(this);
        }
    }
}
