/*
 * Wraps pen error queries so that a failing query never escapes: both methods cast the pen to
 * IErrorPen, log any exception and fall back to a neutral value.
 */
using System;
using Evmetix.Live.PenAccess.Client;
using Evmetix.Live.PenAccess.Common;
using CommonLogging;

namespace penDirector
{
    internal class ErrorPenPropertiesHelper
    {
        public static bool IsInErrorMode(IPen pen)
        {
            try
            {
                IErrorPen errorPen = pen as IErrorPen;
                // A pen that does not implement IErrorPen, including a null pen, counts as not in
                // error.
                return errorPen != null && errorPen.GetError() != PEN_ERROR.PEN_ERROR_NONE;
            }
            catch (Exception exc)
            {
                FileLoggerImpl.Instance.error("Failed to get pen error state", exc);
            }
            return false;
        }

        public static string ErrorMessage(IPen pen)
        {
            try
            {
                IErrorPen errorPen = pen as IErrorPen;
                if (errorPen != null && errorPen.GetError() != PEN_ERROR.PEN_ERROR_NONE)
                {
                    return PenErrorDetailsDecoder.DecodeError(errorPen.GetError());
                }
            }
            catch (Exception exc)
            {
                FileLoggerImpl.Instance.error("Failed to get pen error state", exc);
            }
            // An empty string covers three cases: no error, no IErrorPen support, and a failed
            // query.
            return string.Empty;
        }
    }
}
