// Stand-in: reads and writes the pen store of the emulated pens (layout in stubs/README.md), the same
// folder the native pen emulator (stubs/native/EvmetixPenEmulator.c) keeps.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using Evmetix.Live.PenAccess.Common;

namespace Evmetix.Live.PenAccess.Client.Impl
{
    internal static class PenStore
    {
        internal const string StrokesObject = "strokes.stf2";

        internal static string Root
        {
            get
            {
                string s = Environment.GetEnvironmentVariable("EVMETIX_PEN_STORE");
                return string.IsNullOrEmpty(s) ? "/tmp/evmetix-pen-store" : s;
            }
        }

        internal static string PenDir(string serial) { return Path.Combine(Root, serial); }

        internal static string ObjectPath(string serial, string name) { return Path.Combine(PenDir(serial), "objects", name); }

        /// <summary>Serials of the pens in the store (folders holding a properties file).</summary>
        internal static string[] Serials()
        {
            if (!Directory.Exists(Root))
                return new string[0];
            return Directory.GetDirectories(Root).Where(d => File.Exists(Path.Combine(d, "properties")))
                            .Select(Path.GetFileName).OrderBy(s => s, StringComparer.Ordinal).ToArray();
        }

        /// <summary>The pen's connection, or EMPTY_CONNECTION when it is not docked.</summary>
        internal static ConnectionType Docking(string serial)
        {
            try
            {
                string text = File.ReadAllText(Path.Combine(PenDir(serial), "docked")).Trim();
                return text == "bluetooth" ? ConnectionType.BLUETOOTH : ConnectionType.USB;
            }
            catch (IOException) { return ConnectionType.EMPTY_CONNECTION; }
            catch (UnauthorizedAccessException) { return ConnectionType.EMPTY_CONNECTION; }
        }

        internal static Dictionary<string, string> ReadProperties(string serial)
        {
            var result = new Dictionary<string, string>();
            string path = Path.Combine(PenDir(serial), "properties");
            if (!File.Exists(path))
                return result;
            foreach (string line in File.ReadAllLines(path))
            {
                int eq = line.IndexOf('=');
                if (eq > 0)
                    result[line.Substring(0, eq)] = line.Substring(eq + 1);
            }
            return result;
        }

        internal static string GetProperty(string serial, string key)
        {
            string value;
            return ReadProperties(serial).TryGetValue(key, out value) ? value : null;
        }

        private static readonly object WriteLock = new object();

        /// <summary>Sets (or, with null, removes) keys, rewriting the file through a rename.</summary>
        internal static void SetProperties(string serial, params KeyValuePair<string, string>[] values)
        {
            lock (WriteLock)
            {
                var props = ReadProperties(serial);
                foreach (var kv in values)
                {
                    if (kv.Value == null)
                        props.Remove(kv.Key);
                    else
                        props[kv.Key] = kv.Value.Replace("\n", " ").Replace("\r", " ");
                }
                var sb = new StringBuilder();
                foreach (var kv in props)
                    sb.Append(kv.Key).Append('=').Append(kv.Value).Append('\n');
                WriteAtomic(Path.Combine(PenDir(serial), "properties"), Encoding.UTF8.GetBytes(sb.ToString()));
            }
        }

        internal static void SetProperty(string serial, string key, string value)
        {
            SetProperties(serial, new KeyValuePair<string, string>(key, value));
        }

        internal static byte[] ReadObject(string serial, string name)
        {
            string path = ObjectPath(serial, name);
            return File.Exists(path) ? File.ReadAllBytes(path) : null;
        }

        internal static void WriteObject(string serial, string name, byte[] data)
        {
            Directory.CreateDirectory(Path.Combine(PenDir(serial), "objects"));
            WriteAtomic(ObjectPath(serial, name), data);
        }

        internal static void DeleteObject(string serial, string name)
        {
            File.Delete(ObjectPath(serial, name));
        }

        /// <summary>The pen's objects, without the temporary files of writes under way.</summary>
        internal static string[] Objects(string serial)
        {
            string dir = Path.Combine(PenDir(serial), "objects");
            return Directory.Exists(dir) ? Directory.GetFiles(dir).Where(f => !Path.GetFileName(f).Contains(".tmp")).ToArray() : new string[0];
        }

        /// <summary>Notification files, oldest first.</summary>
        internal static string[] Notifications(string serial)
        {
            string dir = Path.Combine(PenDir(serial), "notifications");
            if (!Directory.Exists(dir))
                return new string[0];
            return Directory.GetFiles(dir).Where(f => !Path.GetFileName(f).Contains(".tmp"))
                            .OrderBy(f => Path.GetFileName(f), StringComparer.Ordinal).ToArray();
        }

        private static void WriteAtomic(string path, byte[] data)
        {
            string tmp = path + ".tmp" + System.Diagnostics.Process.GetCurrentProcess().Id + "-" + System.Threading.Thread.CurrentThread.ManagedThreadId;
            File.WriteAllBytes(tmp, data);
            if (File.Exists(path))
                File.Replace(tmp, path, null);
            else
                File.Move(tmp, path);
        }
    }
}
