/*
 * Hands out emulated pen ids from a fixed inclusive range of 1000 numbers, tracking taken ids in
 * one static list shared by all callers; NextFreePenId only finds a free id, so the caller must
 * call LockPenId to reserve it and ReleasePenId to free it.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Evmetix.Live.PenAccess.Common;
using Evmetix.Live.Common;

namespace Evmetix.Live.PenAccess.EmulationApi
{
    class SerialGenerator
    {
        public static readonly ulong StartPenIdEmulatedPens = 1915555619491;
        public static readonly ulong StopPenIdEmulatedPens  = 1915555620490;

        private static List<ulong> _takenPenIds = new List<ulong>();

        internal static ulong NextFreePenId()
        {
            ulong notFoundValue = PenId.Undefined.ToNumber();
            // The scan starts at the lowest id, so a released id is reused before any higher one;
            // once all 1000 are taken the loop ends and the method logs and throws
            // InvalidOperationException.
            for (ulong currentSerial = SerialGenerator.StartPenIdEmulatedPens; currentSerial <= SerialGenerator.StopPenIdEmulatedPens; currentSerial++)
            {
                if (!_takenPenIds.Contains(currentSerial))
                    return currentSerial;
            }
            if (notFoundValue == PenId.Undefined.ToNumber())
            {
                String errorMsg = "Exceeded maximum of emulated pens.";
                PAFLogger.Error(errorMsg);
                throw new InvalidOperationException(errorMsg);
            }
            return notFoundValue;
        }

        internal static void LockPenId(ulong id)
        {
            _takenPenIds.Add(id);
        }

        internal static void ReleasePenId(ulong id)
        {
            _takenPenIds.Remove(id);
        }
    }
}
