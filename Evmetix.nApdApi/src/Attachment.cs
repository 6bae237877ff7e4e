/*
 * Wraps one native attachment handle and reads its type, bytes and start time from the native API
 * on every property access, with nothing cached. The finalizer frees the handle whatever the
 * Parent is.
 */
using System;

namespace Evmetix.nApdApi
{
    public class Attachment : ApdResource, ApdTimedObject
    {
        internal Attachment(IntPtr handle)
            : base(handle)
        {
        }
        public AttachmentType AttachmentType
        {
            get
            {
                int type;
                APDException.RaiseIfNotSucceeded(ApdApiInternalCAPI.apdAttachmentGetType(this._resourceHandle, out type));
                return (AttachmentType)type;
            }
        }

        public byte[] Value
        {
            get
            {
                uint size;
                // The first call, with a null buffer, only reports the size; the second call fills
                // a buffer of exactly that size.
                APDException.RaiseIfNotSucceeded(ApdApiInternalCAPI.apdAttachmentGetValue(this._resourceHandle, null, out size));
                byte[] buffer = new byte[size];
                APDException.RaiseIfNotSucceeded(ApdApiInternalCAPI.apdAttachmentGetValue(this._resourceHandle, buffer, out size));
                return buffer;
            }
        }

        public DateTime StartTime
        {
            get
            {
                int millisecond, sec;
                APDException.RaiseIfNotSucceeded(ApdApiInternalCAPI.apdAttachmentGetStartSecond(_resourceHandle, out sec));
                APDException.RaiseIfNotSucceeded(ApdApiInternalCAPI.apdAttachmentGetStartMillisecond(_resourceHandle, out millisecond));
                // The start is stored as separate whole seconds and milliseconds, which are
                // combined here into one DateTime.
                return TimeConverter.APDTimeToDateTime(sec, millisecond);
            }
        }

        ~Attachment()
        {
            if (this._resourceHandle != IntPtr.Zero)
            {
                ApdApiInternalCAPI.apdAttachmentFreeHandle(out this._resourceHandle);
                this._resourceHandle = IntPtr.Zero;
            }
        }



    }
}
