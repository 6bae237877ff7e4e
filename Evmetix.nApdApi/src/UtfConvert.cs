/*
 * Converts between .NET strings and the zero-terminated UTF-8 byte arrays that the native calls
 * take and return.
 */
using System;
using System.Text;

namespace Evmetix.nApdApi
{
    static class UtfConvert
    {
        internal static string GetUtf8String(byte[] data)
        {
            int index = 0;
            // Stops at the first zero byte, or at the end if there is none; the bytes 'a', 'b', 0,
            // 'c' decode to "ab".
            for (; index < data.Length; index++)
            {
                if (data[index] == '\0')
                    break;
            }

            string text = Encoding.UTF8.GetString(data, 0, index);

            return text;
        }
        public static byte[] StringToUtf8(string StrToConvert)
        {

            // Encode as bytes.
            byte[] utf8Bytes = Encoding.UTF8.GetBytes(StrToConvert);

            // Append the terminating zero byte.
            Array.Resize(ref utf8Bytes, utf8Bytes.Length + 1);
            utf8Bytes[utf8Bytes.Length - 1] = 0;

            return utf8Bytes;
        }
    }
}
