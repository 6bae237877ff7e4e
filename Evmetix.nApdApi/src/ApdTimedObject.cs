/*
 * Builds a DateTime from an APD time given as seconds and milliseconds after the Unix epoch; for
 * example, 60 and 500 give the epoch plus 60.5 seconds.
 */
using System;

namespace Evmetix.nApdApi
{
    partial interface ApdTimedObject
    {
    }

    public static class TimeConverter {
    
        private static readonly DateTime _epochStart = new DateTime(1970, 01, 01);

        internal static DateTime APDTimeToDateTime(long seconds, long miliseconds)
        {
            return new DateTime(
               TimeConverter._epochStart.Ticks + seconds * TimeSpan.TicksPerSecond + miliseconds * TimeSpan.TicksPerMillisecond);


        }


    }
}
