// Stand-in: the streaming pen (a device). It replays pen events from files in a folder
// ($EVMETIX_STREAMER_DIR, by default /tmp/evmetix-streamer): format in stubs/README.md.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading;
using Evmetix.GenericStreamer;

namespace EvmetixGenericStreamer
{
    public enum PenType { PenType_Unknown, PenType_DU100 }

    public enum PenTipType { PenTipType_Normal, PenTipType_Eraser }

    public delegate void StreamerPenConnectedHandler(string penSerial, PenType type, ulong time, string productName, ushort pid);
    public delegate void StreamerPenDisconnectedHandler(string penSerial, PenType type, ulong time);
    public delegate void StreamerPenDownHandler(string penSerial, PenType type, ulong time, byte penDownSeqNbr, PenTipType tipType, bool isValidColor, byte r, byte g, byte b, bool isSpcdGenerated);
    public delegate void StreamerPenUpHandler(string penSerial, PenType type, ulong time, byte penDownSeqNbr, bool isSpcdGenerated);
    public delegate void StreamerNewCoordinateHandler(string penSerial, PenType type, ulong time, string page, int x, int y, byte imgSeqNbr, byte force);

    public class PenManagerClass
    {
        class PenState
        {
            public PenType Type;
            public string ProductName = "", ReportVersion = "", HardwareVersion = "", SoftwareVersion = "", BluetoothAddress = "";
            public ushort Vid, Pid;
            public byte FrameRate, Seq, Img;
        }

        readonly Dictionary<string, PenState> _pens = new Dictionary<string, PenState>();
        Thread _thread;
        volatile bool _stop;

        public event StreamerPenConnectedHandler PenConnected;
        public event StreamerPenDisconnectedHandler PenDisconnected;
        public event StreamerPenDownHandler PenDown;
        public event StreamerPenUpHandler PenUp;
        public event StreamerNewCoordinateHandler NewCoordinate;

        private string EventFolder = Environment.GetEnvironmentVariable("EVMETIX_STREAMER_DIR") ?? "/tmp/evmetix-streamer";

        /// <summary>Starts watching EventFolder: each *.pev file is replayed once, in name order, then renamed *.pev.done.</summary>
        public void StartPenManager()
        {
            Directory.CreateDirectory(EventFolder);
            _stop = false;
            _thread = new Thread(Watch) { IsBackground = true, Name = "StreamerReplay" };
            _thread.Start();
        }

        public void Stop()
        {
            if (_thread == null) throw new InvalidOperationException("The pen manager is not started");
            _stop = true;
            _thread.Join();
            _thread = null;
        }

        public void GetPenInfo(string penSerial, out string productName, out string reportVersion, out string hardwareVersion,
            out string softwareVersion, out string bluetoothAddress, out ushort vid, out ushort pid, out byte frameRate)
        {
            PenState p;
            lock (_pens)
                if (!_pens.TryGetValue(penSerial, out p)) throw new ArgumentException("Unknown streaming pen " + penSerial);
            productName = p.ProductName; reportVersion = p.ReportVersion; hardwareVersion = p.HardwareVersion;
            softwareVersion = p.SoftwareVersion; bluetoothAddress = p.BluetoothAddress; vid = p.Vid; pid = p.Pid; frameRate = p.FrameRate;
        }

        void Watch()
        {
            while (!_stop)
            {
                foreach (string file in Directory.GetFiles(EventFolder, "*.pev").OrderBy(f => f, StringComparer.Ordinal))
                {
                    if (_stop) return;
                    string[] lines;
                    try { lines = File.ReadAllLines(file); File.Move(file, file + ".done"); }
                    catch (IOException) { continue; } // still being written
                    foreach (string line in lines)
                    {
                        if (_stop) return;
                        PenEventRecord r = PenEventRecord.Parse(line);
                        if (r != null) Replay(r);
                    }
                }
                Thread.Sleep(100);
            }
        }

        PenState Pen(string serial)
        {
            lock (_pens)
            {
                PenState p;
                if (!_pens.TryGetValue(serial, out p)) _pens[serial] = p = new PenState();
                return p;
            }
        }

        void Replay(PenEventRecord r)
        {
            string[] f = r.Fields;
            if (r.Kind == "WAIT") { Thread.Sleep(int.Parse(f[1])); return; }
            PenState p = Pen(r.Serial);
            switch (r.Kind)
            {
                case "CONNECT":
                    p.Type = (PenType)Enum.Parse(typeof(PenType), f[3]);
                    p.Pid = ushort.Parse(f[4]);
                    p.ProductName = r.Rest;
                    PenConnected?.Invoke(r.Serial, p.Type, r.Time, p.ProductName, p.Pid);
                    break;
                case "INFO":
                    p.ReportVersion = f[2]; p.HardwareVersion = f[3]; p.SoftwareVersion = f[4]; p.BluetoothAddress = f[5];
                    p.Vid = ushort.Parse(f[6]); p.FrameRate = byte.Parse(f[7]);
                    break;
                case "DOWN":
                    PenTipType tip = f.Length > 3 ? (PenTipType)Enum.Parse(typeof(PenTipType), f[3]) : PenTipType.PenTipType_Normal;
                    bool colour = f.Length > 4;
                    int rgb = colour ? Convert.ToInt32(f[4], 16) : 0;
                    p.Seq++;
                    PenDown?.Invoke(r.Serial, p.Type, r.Time, p.Seq, tip, colour, (byte)(rgb >> 16), (byte)(rgb >> 8), (byte)rgb, false);
                    break;
                case "COORD":
                    p.Img ^= 1;
                    NewCoordinate?.Invoke(r.Serial, p.Type, r.Time, f[3], int.Parse(f[4]), int.Parse(f[5]), p.Img, byte.Parse(f[6]));
                    break;
                case "UP":
                    PenUp?.Invoke(r.Serial, p.Type, r.Time, p.Seq, false);
                    break;
                case "DISCONNECT":
                    PenDisconnected?.Invoke(r.Serial, p.Type, r.Time);
                    break;
            }
        }
    }
}
