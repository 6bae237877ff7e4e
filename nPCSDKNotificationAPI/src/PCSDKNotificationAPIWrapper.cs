/*
 * Declares the P/Invoke entry points into PCSDKNotificationAPI.dll, each returning an int status
 * code. Native memory is released in matching pairs: the version string goes through
 * notificationFreeString, the handled-page list through notificationFreeHandledPagesList, and the
 * upload handle through notificationFreeHandle. Inputs are passed as byte buffers, and outputs are
 * returned as pointers through ref.
 */
using System;
using System.Runtime.InteropServices;

namespace nPCSDKNotificationAPI
{
    static class PCSDKNotificationAPIWrapper
    {
        /// <summary>
        /// The runtime loads this library by name on the first call to any of these imports.
        /// </summary>
        private const string PCSDKNotificationAPI_DLL_NAME = "PCSDKNotificationAPI.dll";

        #region Global
        [DllImport(PCSDKNotificationAPI_DLL_NAME)]
        internal static extern int   notificationInitialize();

        [DllImport(PCSDKNotificationAPI_DLL_NAME)]
        internal static extern int   notificationGetApiVersion(ref IntPtr pApiVersion);

        [DllImport(PCSDKNotificationAPI_DLL_NAME)]
        internal static extern int   notificationExit();
        #endregion Global

        #region Notification upload
        /// <summary>
        /// Each byte array is marshalled as a pointer to its first element and is passed in only;
        /// the text buffers must already end in a zero byte, because no length is passed for them.
        /// </summary>
        [DllImport(PCSDKNotificationAPI_DLL_NAME)]
        internal static extern int notificationUploadPages([In, MarshalAs(UnmanagedType.LPArray)] byte[] pPenSerial, [In, MarshalAs(UnmanagedType.LPArray)] byte[] pPageAddressList,
            [In, MarshalAs(UnmanagedType.LPArray)] byte[] pPageData, int pageDataSize, [In, MarshalAs(UnmanagedType.LPArray)] byte[] pBinaryData, ref IntPtr ppNotificationHandle);

        [DllImport(PCSDKNotificationAPI_DLL_NAME)]
        internal static extern int notificationGetAllHandledPagesList(IntPtr pNotificationHandle, ref IntPtr ppHandledPagesAddressList);

        [DllImport(PCSDKNotificationAPI_DLL_NAME)]
        internal static extern int notificationFreeString(ref IntPtr stringToFree);

        [DllImport(PCSDKNotificationAPI_DLL_NAME)]
        internal static extern int notificationFreeHandledPagesList(ref IntPtr pPageList);

        /// <summary>
        /// The handle is passed by reference, so the native call can change the caller's variable.
        /// </summary>
        [DllImport(PCSDKNotificationAPI_DLL_NAME)]
        internal static extern int notificationFreeHandle(ref IntPtr ppNotificationHandle);
        #endregion Notification upload
    }
}
