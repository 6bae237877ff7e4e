// Stand-in: reads and writes the PGC pen-document format of stubs/README.md for the utility stand-ins.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Text;

namespace Evmetix.Util
{
    /// <summary>A parsed PGC: its header lines and its pages (address and the lines that follow the PAGE line).</summary>
    internal class PgcDocument
    {
        public string Serial = "";
        public string Brand = "";
        public string Owner = "||";
        public long First, Last;
        public readonly List<KeyValuePair<string, List<string>>> Pages = new List<KeyValuePair<string, List<string>>>();

        public static byte[] ToBytes(object data)
        {
            if (data is byte[] b) return b;
            if (data is Array a) { byte[] r = new byte[a.Length]; for (int i = 0; i < a.Length; i++) r[i] = Convert.ToByte(a.GetValue(i)); return r; }
            throw new ArgumentException("PGC data must be a byte array");
        }

        public static PgcDocument Parse(object data)
        {
            string text = Encoding.UTF8.GetString(ToBytes(data)).Replace("\r", "");
            string[] lines = text.Split(new[] { '\n' }, StringSplitOptions.RemoveEmptyEntries);
            if (lines.Length == 0 || !lines[0].StartsWith("PGC "))
                throw new FormatException("Not a PGC document");
            PgcDocument doc = new PgcDocument();
            List<string> page = null;
            foreach (string line in lines.Skip(1))
            {
                string kind = line.Split(' ')[0], rest = line.Length > kind.Length ? line.Substring(kind.Length + 1) : "";
                if (kind == "PAGE") page = doc.PageLines(rest.Trim());
                else if (page != null) page.Add(line);
                else if (kind == "SERIAL") doc.Serial = rest.Trim();
                else if (kind == "BRAND") doc.Brand = rest;
                else if (kind == "OWNER") doc.Owner = rest;
                else if (kind == "TIME") { string[] t = rest.Split(' '); doc.First = long.Parse(t[0]); doc.Last = long.Parse(t[1]); }
            }
            return doc;
        }

        /// <summary>The lines of the page with this address, added at the end when it is new.</summary>
        public List<string> PageLines(string address)
        {
            foreach (var p in Pages)
                if (p.Key == address) return p.Value;
            var n = new KeyValuePair<string, List<string>>(address, new List<string>());
            Pages.Add(n);
            return n.Value;
        }

        public string[] Addresses { get { return Pages.Select(p => p.Key).ToArray(); } }

        /// <summary>True when the D.S.B.P address fits the pattern ("*" fits any part).</summary>
        public static bool Fits(string address, string pattern)
        {
            string[] a = address.Split('.'), p = pattern.Trim().Split('.');
            if (p.Length == 3) p = new[] { "0" }.Concat(p).ToArray();
            if (a.Length != 4 || p.Length != 4) return false;
            for (int i = 0; i < 4; i++)
                if (p[i] != "*" && p[i] != a[i]) return false;
            return true;
        }

        /// <summary>A new document with this header and the pages fitting any of the patterns.</summary>
        public PgcDocument Select(IEnumerable<string> patterns)
        {
            PgcDocument doc = new PgcDocument { Serial = Serial, Brand = Brand, Owner = Owner, First = First, Last = Last };
            List<string> pats = patterns.ToList();
            foreach (var p in Pages)
                if (pats.Any(x => Fits(p.Key, x))) doc.PageLines(p.Key).AddRange(p.Value);
            return doc;
        }

        public void Add(PgcDocument other)
        {
            if (Pages.Count == 0 && Serial == "") { Serial = other.Serial; Brand = other.Brand; Owner = other.Owner; First = other.First; Last = other.Last; }
            foreach (var p in other.Pages) PageLines(p.Key).AddRange(p.Value);
        }

        public byte[] ToBytes()
        {
            long first = First, last = Last;
            bool any = false;
            foreach (var p in Pages)
                foreach (string l in p.Value.Where(l => l.StartsWith("STROKE ")))
                {
                    string[] f = l.Split(' ');
                    long s = long.Parse(f[1]), e = long.Parse(f[2]);
                    if (!any) { first = s; last = e; any = true; }
                    first = Math.Min(first, s); last = Math.Max(last, e);
                }
            StringBuilder sb = new StringBuilder("PGC 1\n");
            sb.Append("SERIAL ").Append(Serial).Append('\n').Append("BRAND ").Append(Brand).Append('\n');
            sb.Append("OWNER ").Append(Owner).Append('\n').Append("TIME ").Append(first.ToString(CultureInfo.InvariantCulture)).Append(' ').Append(last.ToString(CultureInfo.InvariantCulture)).Append('\n');
            foreach (var p in Pages)
            {
                sb.Append("PAGE ").Append(p.Key).Append('\n');
                foreach (string l in p.Value) sb.Append(l).Append('\n');
            }
            return Encoding.UTF8.GetBytes(sb.ToString());
        }

        public static IEnumerable<string> Strings(object addresses)
        {
            if (addresses is string s) return new[] { s };
            if (addresses is System.Collections.IEnumerable e) return e.Cast<object>().Select(o => o.ToString());
            throw new ArgumentException("Addresses must be a string or a list of strings");
        }
    }
}
