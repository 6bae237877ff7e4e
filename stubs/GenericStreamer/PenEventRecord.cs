// Stand-in: one line of a streaming-pen event file (format in stubs/README.md, "The streaming pen").
using System;
using System.Globalization;

namespace Evmetix.GenericStreamer
{
    public class PenEventRecord
    {
        /// <summary>CONNECT, INFO, DOWN, COORD, UP, DISCONNECT or WAIT.</summary>
        public string Kind;
        public string[] Fields;
        /// <summary>The text after the fixed fields of CONNECT (the product name).</summary>
        public string Rest = "";

        /// <summary>Parses one line; null for blank lines, the header and unknown kinds.</summary>
        public static PenEventRecord Parse(string line)
        {
            line = line.TrimEnd('\r');
            string[] f = line.Split(' ');
            int fixedCount;
            switch (f[0])
            {
                case "CONNECT": fixedCount = 5; break;
                case "INFO": fixedCount = 8; break;
                case "DOWN": fixedCount = 3; break;
                case "COORD": fixedCount = 7; break;
                case "UP": fixedCount = 3; break;
                case "DISCONNECT": fixedCount = 3; break;
                case "WAIT": fixedCount = 2; break;
                default: return null;
            }
            if (f.Length < fixedCount) throw new FormatException("Short pen event line: " + line);
            PenEventRecord r = new PenEventRecord { Kind = f[0], Fields = f };
            if (f.Length > fixedCount) r.Rest = string.Join(" ", f, fixedCount, f.Length - fixedCount);
            return r;
        }

        public ulong Time { get { return ulong.Parse(Fields[1], CultureInfo.InvariantCulture); } }
        public string Serial { get { return Fields[Kind == "INFO" ? 1 : 2]; } }
    }
}
