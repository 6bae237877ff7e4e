// Stand-in: the file and splitter classes that RenmeVex activates, with ProgIds for VB's CreateObject.
using System.Runtime.InteropServices;

namespace EvmetixUtility
{
    [ComVisible(true)]
    [Guid("4A1BAAB4-326C-40B2-A26E-BDB906657FD5")]
    [ProgId("EvmetixUtility.File")]
    public class File
    {
        /// <summary>The file's bytes.</summary>
        public object Read(string path) { return System.IO.File.ReadAllBytes(path); }

        /// <summary>Writes the bytes (a byte array) to the file.</summary>
        public void Write(string path, object data) { System.IO.File.WriteAllBytes(path, Evmetix.Util.PgcDocument.ToBytes(data)); }
    }

    [ComVisible(true)]
    [Guid("9A595E61-CB17-4453-9011-26D3F1C713B9")]
    [ProgId("EvmetixUtility.PgcSplitter")]
    public class PgcSplitter : Evmetix.Util.PgcSplitterClass { }

    [ComVisible(true)]
    [Guid("EE53A711-6D1F-4AF4-8D8B-0D3F4CD02030")]
    [ProgId("EvmetixUtility.PgcSplitterEx")]
    public class PgcSplitterEx : Evmetix.Util.PgcSplitterExClass { }
}
