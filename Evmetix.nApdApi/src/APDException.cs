/*
 * Turns integer status codes from the native APD calls into exceptions. Callers pass each result
 * to RaiseIfNotSucceeded, which maps it to an APD_ERROR through GetApdError and throws unless it
 * equals APD_SUCCESS. Each constructor stores the code in HResult, and ErrorCode reads it back
 * from there. Each constructor also attaches an inner exception whose message is the enum member's
 * Description attribute, or the member's name when it has none.
 */
using System;
using System.ComponentModel;

namespace Evmetix.nApdApi
{
   public class APDException : Exception
    {
        public APDException(APD_ERROR errorCode)
            : base("An exception " + errorCode + " occured during execution.", new Exception(GetDescription(errorCode)))
        {
            this.HResult = (int)errorCode;
        }

        public APDException(APD_ERROR errorCode, string additionalInfo)
            : base("An exception " + errorCode + " occured during execution." +additionalInfo, new Exception(GetDescription(errorCode)))
        {
            this.HResult = (int)errorCode;
        }

        public APD_ERROR ErrorCode
        {
            get
            {
                return (APD_ERROR)this.HResult;
            }
        }

        public static void RaiseIfNotSucceeded(int result)
        {
            if (result != (int)APD_ERROR.APD_SUCCESS)
                throw new APDException(APDException.GetApdError(result));
        }

        internal static APD_ERROR GetApdError(int errorCode)
        {
            // Starts at APD_API_UNDEFINED_ERROR, so a code that the conversion below cannot handle
            // still yields a value instead of an exception.
            APD_ERROR serr = APD_ERROR.APD_API_UNDEFINED_ERROR;
            try
            {
                serr = (APD_ERROR)Enum.ToObject(typeof(APD_ERROR), errorCode);
            }
            catch (Exception)
            {
            }
            return serr;
        }

        private static string GetDescription(Enum en)
        {
            Type type = en.GetType();

            System.Reflection.MemberInfo[] memInfo = type.GetMember(en.ToString());

            if (memInfo != null && memInfo.Length > 0)
            {
                object[] attrs = memInfo[0].GetCustomAttributes(typeof(DescriptionAttribute), false);

                if (attrs != null && attrs.Length > 0)
                    return ((DescriptionAttribute)attrs[0]).Description;
            }

            return en.ToString();
        }
    }
}
