// Stand-in: the outside PGC splitter and merger (Evmetix.Util), working on the PGC format of stubs/README.md.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices;

namespace Evmetix.Util
{
    public interface PgcSplitter
    {
        /// <summary>Loads a PGC and returns its page addresses (D.S.B.P strings) as an object array.</summary>
        object Load(object pgcData);
        /// <summary>A PGC holding the loaded pages that fit the address (string) or addresses (list).</summary>
        byte[] Save(object addresses);
    }

    [ComVisible(true)]
    [ProgId("Evmetix.Util.PgcSplitter")]
    public class PgcSplitterClass : PgcSplitter
    {
        PgcDocument _doc;

        public object Load(object pgcData)
        {
            _doc = PgcDocument.Parse(pgcData);
            return _doc.Addresses.Cast<object>().ToArray();
        }

        public byte[] Save(object addresses)
        {
            if (_doc == null) throw new InvalidOperationException("No PGC loaded");
            return _doc.Select(PgcDocument.Strings(addresses)).ToBytes();
        }
    }

    public interface PgcSplitterEx
    {
        void Clear();
        /// <summary>Adds a PGC's pages (strokes of a page already held are appended to it); returns every held entry, "D.S.B.P#page".</summary>
        object Insert(object pgcData);
        /// <summary>A PGC of the held entries fitting the entry pattern ("D.S.B.P" or "D.S.B.P#page", "*" fits any part) or list of them.</summary>
        object Extract(object entries);
    }

    [ComVisible(true)]
    [ProgId("Evmetix.Util.PgcSplitterEx")]
    public class PgcSplitterExClass : PgcSplitterEx
    {
        PgcDocument _doc = new PgcDocument();

        public void Clear() { _doc = new PgcDocument(); }

        public object Insert(object pgcData)
        {
            _doc.Add(PgcDocument.Parse(pgcData));
            return _doc.Addresses.Select(a => (object)(a + "#" + a.Split('.')[3])).ToArray();
        }

        public object Extract(object entries)
        {
            List<string> patterns = new List<string>();
            foreach (string e in PgcDocument.Strings(entries))
            {
                string[] parts = e.Split('#');
                if (parts.Length == 1) { patterns.Add(parts[0]); continue; }
                string[] a = parts[0].Split('.');
                if (a.Length != 4 || (a[3] != "*" && a[3] != parts[1])) continue;
                patterns.Add(string.Join(".", a.Take(3)) + "." + parts[1]);
            }
            return _doc.Select(patterns).ToBytes();
        }
    }
}
