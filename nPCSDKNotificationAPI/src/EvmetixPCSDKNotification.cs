/*
 * Wraps a native notification library for a single page upload and keeps its state in an
 * initialization flag and one native handle. The constructor initializes the library.
 * notificationUploadPagesAndNotifySubscribers turns the pen serial, the page addresses and
 * optional key/value data into null-terminated UTF-8 buffers and passes them with the raw page
 * bytes. The native call stores its handle in _notificationHandle.
 * notificationGetAllHandledPagesList needs that handle, so calls must go in the order construct,
 * upload once, then query. The finalizer frees the handle and exits the library.
 */
using System;

namespace nPCSDKNotificationAPI
{
    public class EvmetixPCSDKNotification
    {
        /// <summary>
        /// Set once the constructor has called notificationInitialize; the finalizer releases
        /// native resources only while it is true.
        /// </summary>
        private bool _bInitialized = false;
        /// <summary>
        /// Filled through ref by notificationUploadPages; zero means no upload has happened, and a
        /// non-zero value blocks any further upload.
        /// </summary>
        private IntPtr _notificationHandle = IntPtr.Zero;

        public EvmetixPCSDKNotification()
        {
            _notificationHandle = System.IntPtr.Zero;
            PCSDKNotificationAPIWrapper.notificationInitialize();
            _bInitialized = true;
        }

        /// <summary>
        /// Runs when the garbage collector finalizes the object, so the native release happens at
        /// an unspecified time; the handle is freed before notificationExit is called.
        /// </summary>
        ~EvmetixPCSDKNotification()
        {
            if (_bInitialized)
            {
                if (_notificationHandle != IntPtr.Zero)
                {
                    // Clean up notification handle
                    PCSDKNotificationAPIWrapper.notificationFreeHandle(ref _notificationHandle);

                    if (_notificationHandle != IntPtr.Zero)
                        _notificationHandle = IntPtr.Zero;                    
                }                

                // Release notification library
                PCSDKNotificationAPIWrapper.notificationExit();
                _bInitialized = false;               
            }
        }

        public string notificationGetApiVersion()
        {
            IntPtr pApiVersion = IntPtr.Zero;

            // The native side allocates the version string; it is copied into a managed string
            // before notificationFreeString releases that memory.
            PCSDKNotificationAPIWrapper.notificationGetApiVersion(ref pApiVersion);

            string szApiVersionToRet = System.Runtime.InteropServices.Marshal.PtrToStringAnsi(pApiVersion);

            PCSDKNotificationAPIWrapper.notificationFreeString(ref pApiVersion);

            return szApiVersionToRet;
        }

        public int notificationUploadPagesAndNotifySubscribers(string penSerial, string[] pageAddressList, byte[] pPageData, int pageDataSize, 
            System.Collections.Generic.Dictionary<string, string[]> binaryData)
        {
            // Each instance holds only one handle, so a second upload on the same object throws.
            if (_notificationHandle != IntPtr.Zero)
                throw new System.Exception("Old notification handle not freed. EvmetixPCSDKNotification object can only be used ones.");

            // Each entry becomes ";key*v1*v2*", so {"a": ["x","y"]} encodes as ";a*x*y*" and an
            // empty value array gives ";a**"; a null dictionary sends a null buffer.
            byte[] binaryDataUtf8 = null;
            if (binaryData != null)
            {
                System.Text.StringBuilder str = new System.Text.StringBuilder();
                foreach (System.Collections.Generic.KeyValuePair<string, string[]> entry in binaryData)
                {
                    str.Append(";");
                    str.Append(entry.Key);
                    str.Append("*");
                    str.Append(string.Join("*", entry.Value));
                    str.Append("*");
                }
                binaryDataUtf8 = UtfConvert.StringToUtf8(str.ToString());
            }

            byte[] pBinaryPenSerial = UtfConvert.StringToUtf8(penSerial);
            // Addresses are joined with ';', so {"1.2.3","4.5.6"} becomes "1.2.3;4.5.6" followed
            // by a zero byte.
            byte[] pBinaryPageAddressList = UtfConvert.StringToUtf8(string.Join(";", pageAddressList));           

            // The native status code is returned unchanged, and the handle is written into the
            // field.
            int result = PCSDKNotificationAPIWrapper.notificationUploadPages(pBinaryPenSerial, pBinaryPageAddressList, pPageData, 
                                                                            pageDataSize, binaryDataUtf8, ref _notificationHandle);
                                                                            
            return result;
        }

        public string[] notificationGetAllHandledPagesList()
        {
            // This query needs the handle from a previous upload.
            if (_notificationHandle == IntPtr.Zero)
                throw new System.Exception("Notification handle is empty. notificationUploadPagesAndNotifySubscribers must be called first.");

            IntPtr pHandledPagesAddressListPtr = IntPtr.Zero;

            PCSDKNotificationAPIWrapper.notificationGetAllHandledPagesList(_notificationHandle, ref pHandledPagesAddressListPtr);
            string tempResults = UtfConvert.GetUtf8String(pHandledPagesAddressListPtr);

            // The list has already been copied into tempResults, so the native buffer can be
            // released here.
            PCSDKNotificationAPIWrapper.notificationFreeHandledPagesList(ref pHandledPagesAddressListPtr);

            // PtrToStringAnsi returns null for a zero pointer, and that case becomes an empty
            // array.
            if (tempResults == null)
                return new string[] { };
            // Empty entries are dropped, so "a;;b;" yields ["a","b"].
            return tempResults.Split(new char[] { ';' }, System.StringSplitOptions.RemoveEmptyEntries);
        }
    }
}
