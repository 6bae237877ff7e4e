// Stand-in: pen data in the pen-data format of stubs/README.md (STF), as the pen SDK hands it out.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using Evmetix.Live.PenAccess.Common;

namespace Evmetix.Live.PenAccess.Client.Impl
{
    internal class StfPenData : IPenData
    {
        private readonly byte[] _data;
        private readonly string _serial;

        internal StfPenData(string serial, byte[] data)
        {
            _serial = serial;
            _data = data;
        }

        public PenDataType GetDataType() { return PenDataType.STF; }

        public Stream GetAsStream() { return new MemoryStream(_data, false); }

        public long GetDataSize() { return _data.Length; }

        public PageAddress[] GetPageAddresses()
        {
            return Stf.Pages(_data).Select(p => new PageAddress(p)).ToArray();
        }

        /// <summary>Writes the data to the file, or to a new file in the folder when the path is a folder; returns the file's path.</summary>
        public string SaveToFile(string path)
        {
            if (Directory.Exists(path))
                path = Path.Combine(path, _serial + "-" + DateTime.UtcNow.Ticks + ".stf2");
            File.WriteAllBytes(path, _data);
            return path;
        }

        public void Dispose() { }
    }

    /// <summary>Splits STF text into its header and its page blocks (a PAGE line and what follows up to the next).</summary>
    internal static class Stf
    {
        internal static List<string> Lines(byte[] data)
        {
            return Encoding.UTF8.GetString(data).Split('\n').Select(l => l.TrimEnd('\r')).ToList();
        }

        internal static string PageOf(string line)
        {
            return line.StartsWith("PAGE ", StringComparison.Ordinal) ? line.Substring(5).Trim() : null;
        }

        /// <summary>Page addresses, each once, in order of first use.</summary>
        internal static string[] Pages(byte[] data)
        {
            return Lines(data).Select(PageOf).Where(p => p != null).Distinct().ToArray();
        }

        /// <summary>The header and the blocks of the pages for which keep is true.</summary>
        internal static byte[] Filter(byte[] data, Func<string, bool> keep)
        {
            var sb = new StringBuilder();
            bool keeping = true;
            foreach (string line in Lines(data))
            {
                string page = PageOf(line);
                if (page != null)
                    keeping = keep(page);
                if (keeping && line.Length > 0)
                    sb.Append(line).Append('\n');
            }
            return Encoding.UTF8.GetBytes(sb.ToString());
        }
    }
}
