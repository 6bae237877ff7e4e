/*
 * Converts between managed strings and the zero-terminated byte buffers the native library takes
 * and returns.
 */
using System;

namespace nPCSDKNotificationAPI
{
    static class UtfConvert
    {
        public static byte[] StringToUtf8(string StrToConvert)
        {
            byte[] result = System.Text.Encoding.UTF8.GetBytes(StrToConvert);
            // One byte is added and set to zero, so "ab" becomes {0x61, 0x62, 0x00}.
            System.Array.Resize<byte>(ref result, result.Length + 1);
            result[result.Length - 1] = (byte)0x00;
            return result;
        }
        public static string GetUtf8String(IntPtr StrToGet)
        {
            // The native string is read as ANSI up to its first zero byte.
            string result = System.Runtime.InteropServices.Marshal.PtrToStringAnsi(StrToGet);
            return result;
        }
    }
}
