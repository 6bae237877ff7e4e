using System;

namespace Evmetix.Live.PenAccess.EmulationApi
{
    /// <summary>
    /// A native pen emulator call that did not succeed; Status is the native status.
    /// </summary>
    public class PenEmulatorException : Exception
    {
        private static readonly string[] Texts = { "success", "invalid handle", "invalid parameter", "store input/output failed", "no such object" };

        public PenEmulatorException(int status)
            : base("Pen emulator call failed: " + (status > 0 && status < Texts.Length ? Texts[status] : "status " + status))
        {
            Status = status;
        }

        public int Status { get; private set; }

        internal static void RaiseIfNotSucceeded(int status)
        {
            if (status != 0)
                throw new PenEmulatorException(status);
        }
    }
}
