/*
 * Wraps a native list of attachments. Count and GetItem query the native list on each call, and
 * GetEnumerator walks it through APDPageEnumerator.
 */
using System;
using System.Collections;

namespace Evmetix.nApdApi
{
    public class Attachments : ApdResource, IEnumerable, IAPDContainer<Attachment>
    {
        internal Attachments(IntPtr handle) : base(handle)
        {        }

        public uint Count
        {
            get
            {
                UInt32 count;
                APDException.RaiseIfNotSucceeded(ApdApiInternalCAPI.apdAttachmentsGetCount(_resourceHandle, out count));
                return count;
            }
        }

        public Attachment GetItem(uint index)
        {
            IntPtr ptr;
            APDException.RaiseIfNotSucceeded(ApdApiInternalCAPI.apdAttachmentsGetItem(_resourceHandle, index, out ptr));
            // Each call wraps a new handle in a new Attachment. Because Attachment frees its
            // handle regardless of its parent, every item frees its own handle, while Parent keeps
            // this list alive for as long as the item is.
            Attachment att = new Attachment(ptr);
            att.Parent = this;
            return att;
        }



        ~Attachments()
        {
            if (this._resourceHandle != IntPtr.Zero)
            {
                ApdApiInternalCAPI.apdAttachmentsFreeHandle(out this._resourceHandle);
                this._resourceHandle = IntPtr.Zero;
            }
        }

        public IEnumerator GetEnumerator()
        {
            return new APDPageEnumerator<Attachments,Attachment>(this);
        }

    }
}
