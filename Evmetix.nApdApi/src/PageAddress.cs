/*
 * Wraps a native page address made of five integer parts: Segment, Shelf, Book, Page and Instance.
 * The internal constructor adopts a handle returned by Page, and the public one asks the native
 * side to build a new handle from a string. Every getter and setter goes straight to the native
 * object, so no copy of the parts is held here. ToString asks the native side for the text form,
 * and the finalizer frees the handle whatever the Parent is.
 */
using System;

namespace Evmetix.nApdApi
{
    public class PageAddress : ApdResource
    {

        internal PageAddress(IntPtr handle)
            : base(handle)
        { }

        public PageAddress(String address)
        {
            byte[] pageAdressUTF8= UtfConvert.StringToUtf8(address);
            // The native call writes the new handle directly into the field. On failure the
            // constructor throws; the finalizer still runs on the allocated object but frees only
            // a non-zero handle.
            APDException.RaiseIfNotSucceeded(ApdApiInternalCAPI.apdPageAddressCreate(pageAdressUTF8,out _resourceHandle));
        }

        public int Segment
        {
            get
            {
                int value;
                APDException.RaiseIfNotSucceeded(ApdApiInternalCAPI.apdPageAddressGetSegment(_resourceHandle, out value));
                return value;
            }
            set
            {
                APDException.RaiseIfNotSucceeded(ApdApiInternalCAPI.apdPageAddressSetSegment(_resourceHandle, value));
            }
        }

        public int Shelf
        {
            get
            {
                int value;
                APDException.RaiseIfNotSucceeded(ApdApiInternalCAPI.apdPageAddressGetShelf(_resourceHandle, out value));
                return value;
            }
            set
            {
                APDException.RaiseIfNotSucceeded(ApdApiInternalCAPI.apdPageAddressSetShelf(_resourceHandle, value));
            }
        }
        public int Book
        {
            get
            {
                int value;
                APDException.RaiseIfNotSucceeded(ApdApiInternalCAPI.apdPageAddressGetBook(_resourceHandle, out value));
                return value;
            }
            set
            {
                APDException.RaiseIfNotSucceeded(ApdApiInternalCAPI.apdPageAddressSetBook(_resourceHandle, value));
            }
        }

        public int Page
        {
            get
            {
                int value;
                APDException.RaiseIfNotSucceeded(ApdApiInternalCAPI.apdPageAddressGetPage(_resourceHandle, out value));
                return value;
            }
            set
            {
                APDException.RaiseIfNotSucceeded(ApdApiInternalCAPI.apdPageAddressSetPage(_resourceHandle, value));
            }
        }

        public int Instance
        {
            get
            {
                int value;
                APDException.RaiseIfNotSucceeded(ApdApiInternalCAPI.apdPageAddressGetInstance(_resourceHandle, out value));
                return value;
            }
            set
            {
                APDException.RaiseIfNotSucceeded(ApdApiInternalCAPI.apdPageAddressSetInstance(_resourceHandle, value));
            }
        }

        public override string ToString()
        {
            // Uses a fixed 50-byte buffer with no size query. The text is cut at its first zero
            // byte, or all 50 bytes are decoded if none is present.
            byte[] buffer = new byte[50];
            APDException.RaiseIfNotSucceeded(ApdApiInternalCAPI.apdPageAddressGetAsString(_resourceHandle, buffer));
            return UtfConvert.GetUtf8String(buffer);
        }





        ~PageAddress()
        {
            if (this._resourceHandle != IntPtr.Zero)
            {
                ApdApiInternalCAPI.apdPageAddressFreeHandle(out this._resourceHandle);
                this._resourceHandle = IntPtr.Zero;
            }
        }
    }
}
