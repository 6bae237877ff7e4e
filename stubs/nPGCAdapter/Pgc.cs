// Stand-in: builds a pen document in the PGC format of stubs/README.md from live strokes.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;

namespace Evmetix.nPGCAdapter
{
    /// <summary>One stroke: samples pushed as they come; the first one gives its page and start time.</summary>
    public class PenStroke
    {
        internal string Page;
        internal long Start = -1, End;
        internal readonly List<string> Samples = new List<string>();

        public void PushApplicationCoord(long time, string page, int x, int y, byte force)
        {
            if (Start < 0) { Start = time; Page = page; }
            End = time;
            Samples.Add((time - Start) + " " + x + " " + y + " " + force);
        }
    }

    public class Pgc
    {
        readonly int _width;
        readonly List<PenStroke> _strokes = new List<PenStroke>();

        /// <param name="strokeWidth">the width written for every stroke</param>
        /// <param name="creationTime">ms since 1970-01-01 UTC</param>
        public Pgc(string penSerial, int strokeWidth, long creationTime, string penBrand)
        {
            PenSerial = penSerial;
            _width = strokeWidth;
            CreationTime = creationTime;
            PenBrand = penBrand;
        }

        public string PenSerial { get; private set; }
        public long CreationTime { get; private set; }
        public string PenBrand { get; private set; }
        public bool HasStrokes { get { lock (_strokes) return _strokes.Count > 0; } }

        /// <summary>Adds a finished stroke; a stroke without samples is dropped.</summary>
        public void AddStroke(PenStroke stroke)
        {
            if (stroke.Samples.Count == 0) return;
            lock (_strokes) _strokes.Add(stroke);
        }

        public byte[] GetPGCBuffer()
        {
            StringBuilder sb = new StringBuilder("PGC 1\n");
            lock (_strokes)
            {
                long first = _strokes.Count > 0 ? _strokes.Min(s => s.Start) : CreationTime;
                long last = _strokes.Count > 0 ? _strokes.Max(s => s.End) : CreationTime;
                sb.Append("SERIAL ").Append(PenSerial).Append("\nBRAND ").Append(PenBrand).Append("\nOWNER ||\n");
                sb.Append("TIME ").Append(first).Append(' ').Append(last).Append('\n');
                foreach (string page in _strokes.Select(s => s.Page).Distinct())
                {
                    sb.Append("PAGE ").Append(page).Append('\n');
                    foreach (PenStroke s in _strokes.Where(s => s.Page == page))
                    {
                        sb.Append("STROKE ").Append(s.Start).Append(' ').Append(s.End).Append(" 000000 ").Append(_width).Append(' ').Append(s.Samples.Count).Append('\n');
                        foreach (string l in s.Samples) sb.Append(l).Append('\n');
                    }
                }
            }
            return Encoding.UTF8.GetBytes(sb.ToString());
        }
    }
}
