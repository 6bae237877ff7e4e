// Stand-in: a pen of the pen SDK, backed by one emulated pen of the pen store (stubs/README.md).
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Security.Cryptography;
using System.Text;
using System.Threading;
using Evmetix.Live.PenAccess.Common;

namespace Evmetix.Live.PenAccess.Client.Impl
{
    internal class EmulatedPen : IPen, IPenProperties, IPenStrokes, IPenStrokesPages, IPenMemory, IPenConnection, IPenSecurity,
        IPenAutoPower, IPenBluetooth, IPenPatternLicense, IPenMaintenance, IPenNotifications, IErrorPen, IPenUpgradeable, IPenEncryption
    {
        internal const long TotalMemory = 8L * 1024 * 1024;
        private static readonly int[] OffValues = { 0, 900, 1800, 3600, 7200, 14400, 28800 };
        private readonly string _serial;

        internal EmulatedPen(string serial) { _serial = serial; }

        public event ApiProgressDelegate Progress;

        internal bool NotificationsEnabled { get; private set; }

        // ---- IPen
        public string GetId() { return _serial; }

        public PenType GetPenType()
        {
            PenType type;
            return Enum.TryParse(Prop("type") ?? "", out type) ? type : PenType.UltimateSmallMem;
        }

        public int GetBatteryStatus() { return (int)Int(Prop("battery"), 100); }
        public string GetFirmareVersion() { return Prop("firmware") ?? ""; }
        public long GetPID() { return Int(Prop("pid"), 0); }
        public long GetVID() { return Int(Prop("vid"), 0); }
        public IPenProperties PenProperties { get { return this; } }
        public IPenStrokes PenStrokes { get { return this; } }
        public IPenStrokesPages PenStrokesPages { get { return this; } }
        public IPenConnection PenConnection { get { return this; } }

        public override bool Equals(object obj) { var p = obj as EmulatedPen; return p != null && p._serial == _serial; }
        public override int GetHashCode() { return _serial.GetHashCode(); }
        public override string ToString() { return _serial; }

        // ---- IPenProperties: every property is kept under one key of the store's properties file.
        private static string Key(PropertyID id)
        {
            switch (id)
            {
                case PropertyID.PenOwner: return "owner";
                case PropertyID.Email: return "email";
                case PropertyID.Phone: return "phone";
                case PropertyID.CurrentTime: return "clockoffset";
                case PropertyID.BluetoothPower: return "btpower";
                case PropertyID.DISCOVERABLE: return "discoverable";
                case PropertyID.BluetoothAddress: return "btaddress";
                case PropertyID.ShipmentMode: return "shipment";
                case PropertyID.PID_WAKE_UP_TIME: return "wakeup";
                case PropertyID.LeftHand: return "lefthand";
                case PropertyID.MODEL: return "type";
                case PropertyID.BRAND: return "brand";
                case PropertyID.MEMORY_LAST_SESSION_TIME: return "lastsession";
            }
            throw new PenException(PEN_ERROR.PEN_ERROR_NOT_SUPPORTED, "Property not supported: " + id);
        }

        public bool HasProperty(PropertyID propertyId) { return Enum.IsDefined(typeof(PropertyID), propertyId); }

        public object GetProperty(PropertyID propertyId)
        {
            RequireDocked();
            string value = Prop(Key(propertyId));
            switch (propertyId)
            {
                case PropertyID.CurrentTime:
                    return DateTime.UtcNow.AddMilliseconds(Int(value, 0));
                case PropertyID.MEMORY_LAST_SESSION_TIME:
                    return value == null ? DateTime.UtcNow : new DateTime(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc).AddMilliseconds(Int(value, 0));
                case PropertyID.BluetoothPower:
                case PropertyID.DISCOVERABLE:
                case PropertyID.ShipmentMode:
                case PropertyID.LeftHand:
                    return value == "1";
                case PropertyID.PID_WAKE_UP_TIME:
                    return (int)Int(value, 0);
                case PropertyID.BRAND:
                    return value ?? "Evmetix";
            }
            return value ?? "";
        }

        public void SetProperty(PropertyID propertyId, object value)
        {
            RequireUnlocked();
            string text;
            switch (propertyId)
            {
                case PropertyID.CurrentTime:
                    text = ((long)(((DateTime)value).ToUniversalTime() - DateTime.UtcNow).TotalMilliseconds).ToString(CultureInfo.InvariantCulture);
                    break;
                case PropertyID.MEMORY_LAST_SESSION_TIME:
                    text = ((long)(((DateTime)value).ToUniversalTime() - new DateTime(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc)).TotalMilliseconds).ToString(CultureInfo.InvariantCulture);
                    break;
                case PropertyID.BluetoothPower:
                case PropertyID.DISCOVERABLE:
                case PropertyID.ShipmentMode:
                case PropertyID.LeftHand:
                    text = (bool)value ? "1" : "0";
                    break;
                case PropertyID.BluetoothAddress:
                case PropertyID.MODEL:
                    throw new PenException(PEN_ERROR.PEN_ERROR_NOT_SUPPORTED, "Property is read-only: " + propertyId);
                default:
                    text = Convert.ToString(value, CultureInfo.InvariantCulture);
                    break;
            }
            PenStore.SetProperty(_serial, Key(propertyId), text);
        }

        // ---- IPenStrokes / IPenStrokesPages: the strokes are the store object strokes.stf2.
        private byte[] Strokes()
        {
            RequireUnlocked();
            byte[] data = PenStore.ReadObject(_serial, PenStore.StrokesObject);
            return data != null && data.Length > 0 ? data : null;
        }

        public IPenData[] GetStrokes()
        {
            byte[] data = Strokes();
            if (data != null)
                RequireLicence(Stf.Pages(data));
            OnProgress(100);
            return data == null ? new IPenData[0] : new IPenData[] { new StfPenData(_serial, data) };
        }

        public void GetStrokes(EndGetStrokes callback, object customObject)
        {
            ThreadPool.QueueUserWorkItem(delegate
            {
                IPenData[] data = null;
                Exception error = null;
                try { data = GetStrokes(); }
                catch (Exception ex) { error = ex; }
                callback(new CallbackResult(error), this, data, customObject);
            });
        }

        public void RemoveStrokes()
        {
            RequireUnlocked();
            PenStore.DeleteObject(_serial, PenStore.StrokesObject);
        }

        public PageAddress[] GetPageList()
        {
            byte[] data = Strokes();
            return data == null ? new PageAddress[0] : Stf.Pages(data).Select(p => new PageAddress(p)).ToArray();
        }

        public IPenData[] GetStrokes(PageAddress[] pages)
        {
            byte[] data = Strokes();
            var wanted = new HashSet<string>(pages.Select(p => p.ToString()));
            if (data == null || !Stf.Pages(data).Any(wanted.Contains))
                return new IPenData[0];
            RequireLicence(Stf.Pages(data).Where(wanted.Contains));
            return new IPenData[] { new StfPenData(_serial, Stf.Filter(data, wanted.Contains)) };
        }

        public void RemovePage(PageAddress[] pages)
        {
            byte[] data = Strokes();
            if (data == null)
                return;
            var gone = new HashSet<string>(pages.Select(p => p.ToString()));
            byte[] rest = Stf.Filter(data, p => !gone.Contains(p));
            if (Stf.Pages(rest).Length == 0)
                PenStore.DeleteObject(_serial, PenStore.StrokesObject);
            else
                PenStore.WriteObject(_serial, PenStore.StrokesObject, rest);
        }

        // ---- IPenMemory
        public long GetUsedMemory()
        {
            RequireDocked();
            return PenStore.Objects(_serial).Sum(f => new System.IO.FileInfo(f).Length);
        }

        public long GetTotalMemory() { return Int(Prop("totalmemory"), TotalMemory); }

        // ---- IPenConnection
        public ConnectionType GetConnection() { return PenStore.Docking(_serial); }

        // ---- IPenSecurity
        public bool IsLocked() { return Prop("locked") == "1"; }
        public bool IsPasswordSet() { return !string.IsNullOrEmpty(Prop("password")); }
        public string GetPasswordHint() { return Prop("passwordhint") ?? ""; }

        public void Unlock(string password)
        {
            CheckPassword(password);
            PenStore.SetProperty(_serial, "locked", "0");
        }

        public void SetPassword(string oldPassword, string newPassword, string hint)
        {
            if (IsPasswordSet())
                CheckPassword(oldPassword);
            PenStore.SetProperties(_serial, Pair("password", newPassword ?? ""), Pair("passwordhint", hint ?? ""), Pair("locked", "0"));
        }

        public void RemovePassword(string password)
        {
            CheckPassword(password);
            PenStore.SetProperties(_serial, Pair("password", ""), Pair("passwordhint", ""), Pair("locked", "0"));
        }

        private void CheckPassword(string password)
        {
            RequireDocked();
            if ((Prop("password") ?? "") != (password ?? ""))
                throw new PenException(PEN_ERROR.PEN_ERROR_PEN_LOCKED, "Wrong password.");
        }

        // ---- IPenAutoPower (seconds; 0 never)
        public int GetOffInterval() { return (int)Int(Prop("autopower"), 0); }
        public int[] GetOffSupportedValues() { return (int[])OffValues.Clone(); }

        public void SetOffInterval(int interval)
        {
            RequireUnlocked();
            PenStore.SetProperty(_serial, "autopower", interval.ToString(CultureInfo.InvariantCulture));
        }

        // ---- IPenBluetooth
        public string GetPin() { return Prop("pin") ?? ""; }

        public void SetPin(string pin)
        {
            RequireUnlocked();
            if (string.IsNullOrEmpty(pin) || !pin.All(char.IsDigit))
                throw new PenException(PEN_ERROR.PEN_ERROR_INVALID_PARAMETER, "A PIN is made of digits.");
            PenStore.SetProperty(_serial, "pin", pin);
        }

        // ---- IPenPatternLicense: "licensedpages" names the pages (D.S.B.P, * fits any part) whose strokes need
        // the licence; "licenseexpiry" (ms since 1970) ends an active licence; "licenseduration" (ms) is a licence
        // not yet activated, which the first read of licensed pages activates.
        public ulong GetExpiration()
        {
            string expiry = Prop("licenseexpiry");
            if (expiry == null)
                throw new PenException(PEN_ERROR.LicenseRequired, "The pen " + _serial + " holds no pattern licence.");
            return (ulong)Math.Max(0, Int(expiry, 0));
        }

        public ulong GetDuration() { return (ulong)Math.Max(0, Int(Prop("licenseduration"), 0)); }

        private void RequireLicence(IEnumerable<string> pages)
        {
            string[] licensed = (Prop("licensedpages") ?? "").Split(new[] { ' ', ',' }, StringSplitOptions.RemoveEmptyEntries);
            if (!pages.Any(p => licensed.Any(l => Fits(l, p))))
                return;
            long now = (long)(DateTime.UtcNow - new DateTime(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc)).TotalMilliseconds;
            if (Int(Prop("licenseexpiry"), 0) > now)
                return;
            long duration = Int(Prop("licenseduration"), 0);
            if (duration <= 0)
                throw new PenException(PEN_ERROR.LicenseRequired, "The pages need a pattern licence the pen " + _serial + " does not hold.");
            PenStore.SetProperties(_serial, Pair("licenseexpiry", (now + duration).ToString(CultureInfo.InvariantCulture)), Pair("licenseduration", null));
        }

        private static bool Fits(string pattern, string page)
        {
            string[] a = pattern.Split('.'), b = page.Split('.');
            return a.Length == b.Length && a.Zip(b, (x, y) => x == "*" || x == y).All(ok => ok);
        }

        // ---- IPenMaintenance
        public void ClearMemory()
        {
            RequireUnlocked();
            foreach (string f in PenStore.Objects(_serial))
                System.IO.File.Delete(f);
        }

        public void FactoryReset()
        {
            ClearMemory();
            PenStore.SetProperties(_serial, Pair("owner", ""), Pair("email", ""), Pair("phone", ""), Pair("password", ""),
                Pair("passwordhint", ""), Pair("locked", "0"), Pair("pin", "0000"), Pair("btpower", "1"), Pair("discoverable", "0"),
                Pair("shipment", "0"), Pair("lefthand", null), Pair("autopower", null), Pair("wakeup", null), Pair("clockoffset", null));
        }

        // ---- IPenNotifications
        public void SetNotificationsFilter(PenNotificationType filter) { }
        public void SetNotificationsEnabled(bool enabled) { NotificationsEnabled = enabled; }

        // ---- IErrorPen: the store key "error" holds the pen's error code (0 none).
        public PEN_ERROR GetError() { return (PEN_ERROR)Int(Prop("error"), 0); }

        public PEN_ERROR Recover()
        {
            RequireDocked();
            PenStore.SetProperty(_serial, "error", null);
            return GetError();
        }

        // ---- IPenUpgradeable
        public IPenUpgrader CreateUpgrader(byte[] firmwarePackage)
        {
            RequireUnlocked();
            return new FirmwareUpgrader(this, firmwarePackage);
        }

        internal void SetFirmware(string version) { PenStore.SetProperty(_serial, "firmware", version); }

        // ---- IPenEncryption: certificate, authenticator and signing key are pen objects.
        public void InstallCertificate(EvmetixEncryptionCertificate certificate)
        {
            RequireUnlocked();
            PenStore.WriteObject(_serial, "certificate.der", certificate.Data);
        }

        public void InstallCertificateAuthenticator(byte[] oldAuthenticator, byte[] newAuthenticator)
        {
            RequireUnlocked();
            byte[] current = PenStore.ReadObject(_serial, "authenticator");
            if (current != null && (oldAuthenticator == null || !current.SequenceEqual(oldAuthenticator)))
                throw new PenException(PEN_ERROR.PEN_ERROR_PEN_LOCKED, "The current authenticator does not match.");
            PenStore.WriteObject(_serial, "authenticator", newAuthenticator);
        }

        public void InstallSigningKey(RSAParameters key)
        {
            RequireUnlocked();
            using (var rsa = new RSACryptoServiceProvider())
            {
                rsa.ImportParameters(key);
                PenStore.WriteObject(_serial, "signingkey.xml", Encoding.UTF8.GetBytes(rsa.ToXmlString(false)));
            }
        }

        public bool HasSigningKey() { return PenStore.ReadObject(_serial, "signingkey.xml") != null; }

        public void ClearSigningKey()
        {
            RequireUnlocked();
            PenStore.DeleteObject(_serial, "signingkey.xml");
        }

        public void ClearCertificate()
        {
            RequireUnlocked();
            PenStore.DeleteObject(_serial, "certificate.der");
            PenStore.DeleteObject(_serial, "authenticator");
        }

        // ---- helpers
        internal void OnProgress(int percent)
        {
            var handler = Progress;
            if (handler != null)
                handler(this, percent);
        }

        private string Prop(string key) { return PenStore.GetProperty(_serial, key); }

        private static long Int(string text, long fallback)
        {
            long v;
            return long.TryParse(text, NumberStyles.Integer, CultureInfo.InvariantCulture, out v) ? v : fallback;
        }

        private static KeyValuePair<string, string> Pair(string key, string value) { return new KeyValuePair<string, string>(key, value); }

        internal void RequireDocked()
        {
            if (PenStore.Docking(_serial) == ConnectionType.EMPTY_CONNECTION)
                throw new PenException(PEN_ERROR.PEN_ERROR_NOT_CONNECTED, "The pen " + _serial + " is not connected.");
        }

        private void RequireUnlocked()
        {
            RequireDocked();
            if (IsLocked())
                throw new PenException(PEN_ERROR.PEN_ERROR_PEN_LOCKED, "The pen " + _serial + " is locked.");
        }
    }

    /// <summary>
    /// Upgrades an emulated pen from a firmware package: text lines "EVMETIX-FIRMWARE 1", "PID n", "VID n",
    /// "VERSION v" (numbers decimal or 0x hex), then anything.
    /// </summary>
    internal class FirmwareUpgrader : IPenUpgrader, IPenUpgraderAbortable
    {
        private readonly EmulatedPen _pen;
        private volatile bool _aborted;

        internal FirmwareUpgrader(EmulatedPen pen, byte[] package)
        {
            _pen = pen;
            string[] lines = Encoding.UTF8.GetString(package ?? new byte[0]).Split('\n').Select(l => l.Trim()).ToArray();
            if (lines.Length == 0 || lines[0] != "EVMETIX-FIRMWARE 1")
                throw new PenException(PEN_ERROR.PEN_ERROR_INVALID_PARAMETER, "Not a firmware package.");
            foreach (string line in lines)
            {
                if (line.StartsWith("PID ")) PackagePID = Number(line.Substring(4));
                else if (line.StartsWith("VID ")) PackageVID = Number(line.Substring(4));
                else if (line.StartsWith("VERSION ")) PackageVersion = line.Substring(8).Trim();
            }
            if (PackageVersion == null)
                throw new PenException(PEN_ERROR.PEN_ERROR_INVALID_PARAMETER, "The firmware package names no version.");
        }

        public event ApiProgressDelegate Progress;
        public long PackagePID { get; private set; }
        public long PackageVID { get; private set; }
        public string PackageVersion { get; private set; }

        public IPen Upgrade(bool keepStrokes)
        {
            if (_pen.GetPID() != PackagePID || _pen.GetVID() != PackageVID)
                throw new PenException(PEN_ERROR.PEN_ERROR_INVALID_PARAMETER, "The firmware package is for another pen (PID/VID).");
            _pen.RequireDocked();
            for (int percent = 0; percent <= 100; percent += 20)
            {
                if (_aborted)
                    throw new OperationCanceledException("The upgrade was aborted.");
                var handler = Progress;
                if (handler != null)
                    handler(_pen, percent);
                Thread.Sleep(50);
            }
            if (!keepStrokes)
                _pen.RemoveStrokes();
            _pen.SetFirmware(PackageVersion);
            return _pen;
        }

        public void Abort() { _aborted = true; }

        private static long Number(string text)
        {
            text = text.Trim();
            return text.StartsWith("0x", StringComparison.OrdinalIgnoreCase)
                ? long.Parse(text.Substring(2), NumberStyles.HexNumber, CultureInfo.InvariantCulture)
                : long.Parse(text, CultureInfo.InvariantCulture);
        }
    }
}
