// Stand-in for the pen SDK's PenManager: watches the pen store of Evmetix.Live.PenAccess.EmulationApi's emulator (stubs/README.md).
// A pen that docks raises PenConnected (MalfunctionedPenConnected when its "error" key is set), one that
// leaves raises PenDisconnected, a new notification file of a pen with notifications enabled raises
// PenNotification. Pens docked when the manager is made raise nothing: EnumeratePens gives them.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using System.Threading;
using Evmetix.Live.PenAccess.Client.Impl;
using Evmetix.Live.PenAccess.Common;

namespace Evmetix.Live.PenAccess.Client
{
    public class PenManager
    {
        private const int PollMs = 300;
        private readonly object _lock = new object();
        private readonly Dictionary<string, EmulatedPen> _pens = new Dictionary<string, EmulatedPen>();
        private readonly HashSet<string> _docked = new HashSet<string>();
        private readonly HashSet<string> _seenNotifications = new HashSet<string>();
        private readonly Timer _timer;
        private int _polling;

        public static string Version { get { return "1.0.0 (stand-in)"; } }

        public event PenConnectedDelegate PenConnected;
        public event PenDisconnectedDelegate PenDisconnected;
        public event PenNotificationDelegate PenNotification;
        public event MalfunctionedPenConnectedDelegate MalfunctionedPenConnected;

        public PenManager()
        {
            foreach (string serial in PenStore.Serials())
            {
                if (PenStore.Docking(serial) != ConnectionType.EMPTY_CONNECTION)
                    _docked.Add(serial);
                _seenNotifications.UnionWith(PenStore.Notifications(serial));
            }
            _timer = new Timer(Poll, null, PollMs, PollMs);
        }

        public string ServiceVersion { get { return Version; } }

        /// <summary>The docked pens; they raise no PenConnected later.</summary>
        public IPen[] EnumeratePens()
        {
            lock (_lock)
            {
                var result = new List<IPen>();
                foreach (string serial in PenStore.Serials())
                {
                    if (PenStore.Docking(serial) == ConnectionType.EMPTY_CONNECTION)
                        continue;
                    _docked.Add(serial);
                    result.Add(Pen(serial));
                }
                return result.ToArray();
            }
        }

        /// <summary>Writes the framework's log: the pens of the store with their state.</summary>
        public void ExportLogs(string folderPath)
        {
            var sb = new StringBuilder();
            sb.AppendLine("Pen Access Framework " + Version + ", pen store " + PenStore.Root + ", " + DateTime.UtcNow.ToString("u"));
            foreach (string serial in PenStore.Serials())
            {
                sb.AppendLine("pen " + serial + ": " + PenStore.Docking(serial));
                foreach (var kv in PenStore.ReadProperties(serial).Where(kv => kv.Key != "password" && kv.Key != "pin"))
                    sb.AppendLine("  " + kv.Key + "=" + kv.Value);
            }
            Directory.CreateDirectory(folderPath);
            File.WriteAllText(Path.Combine(folderPath, "PenAccessFramework.log"), sb.ToString());
        }

        private EmulatedPen Pen(string serial)
        {
            EmulatedPen pen;
            if (!_pens.TryGetValue(serial, out pen))
                _pens[serial] = pen = new EmulatedPen(serial);
            return pen;
        }

        private void Poll(object state)
        {
            if (Interlocked.Exchange(ref _polling, 1) == 1)
                return;
            try
            {
                var events = new List<Action>();
                lock (_lock)
                {
                    var nowDocked = new HashSet<string>(PenStore.Serials().Where(s => PenStore.Docking(s) != ConnectionType.EMPTY_CONNECTION));
                    foreach (string serial in _docked.Where(s => !nowDocked.Contains(s)).ToList())
                    {
                        _docked.Remove(serial);
                        EmulatedPen pen = Pen(serial);
                        events.Add(() => { var h = PenDisconnected; if (h != null) h(pen); });
                    }
                    foreach (string serial in nowDocked.Where(s => !_docked.Contains(s)).ToList())
                    {
                        _docked.Add(serial);
                        EmulatedPen pen = Pen(serial);
                        string type = PenStore.GetProperty(serial, "type");
                        PenType known;
                        // A pen of a type the SDK does not know is reported, not connected.
                        if (!string.IsNullOrEmpty(type) && !Enum.TryParse(type, out known))
                            events.Add(() => { var h = PenNotification; if (h != null) h(pen, NotifyType.ERROR_NOTIFY, type); });
                        else if (pen.GetError() != PEN_ERROR.PEN_ERROR_NONE)
                            events.Add(() => { var h = MalfunctionedPenConnected; if (h != null) h(pen); });
                        else
                            events.Add(() => { var h = PenConnected; if (h != null) h(pen); });
                    }
                    foreach (string serial in _docked.Where(s => _pens.ContainsKey(s) && _pens[s].NotificationsEnabled))
                    {
                        EmulatedPen pen = _pens[serial];
                        foreach (string file in PenStore.Notifications(serial).Where(f => !_seenNotifications.Contains(f)))
                        {
                            _seenNotifications.Add(file);
                            string text = Encoding.UTF8.GetString(File.ReadAllBytes(file));
                            events.Add(() => { var h = PenNotification; if (h != null) h(pen, NotifyType.PEN_NOTIFY, text); });
                        }
                    }
                }
                foreach (Action raise in events)
                {
                    try { raise(); }
                    catch (Exception ex) { Evmetix.Live.Common.PAFLogger.Error("Pen event handler failed: " + ex); }
                }
            }
            catch (Exception ex)
            {
                Evmetix.Live.Common.PAFLogger.Error("Watching the pen store failed: " + ex.Message);
            }
            finally
            {
                Interlocked.Exchange(ref _polling, 0);
            }
        }
    }
}
