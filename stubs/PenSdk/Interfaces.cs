// Stand-in for the pen SDK's client interfaces: the members the project calls, no more.
using System;
using System.IO;
using System.Security.Cryptography;
using Evmetix.Live.PenAccess.Common;

namespace Evmetix.Live.PenAccess.Client
{
    public delegate void PenConnectedDelegate(IPen pen);
    public delegate void PenDisconnectedDelegate(IPen pen);
    public delegate void PenNotificationDelegate(IPen pen, NotifyType type, string customData);
    public delegate void MalfunctionedPenConnectedDelegate(IErrorPen errorPen);
    public delegate void ApiProgressDelegate(IPen pen, int progressPercents);
    public delegate void EndGetStrokes(CallbackResult result, IPen pen, IPenData[] penStrokes, object customObject);

    public interface IPen
    {
        event ApiProgressDelegate Progress;
        string GetId();
        PenType GetPenType();
        int GetBatteryStatus();
        string GetFirmareVersion();
        long GetPID();
        long GetVID();
        IPenProperties PenProperties { get; }
        IPenStrokes PenStrokes { get; }
        IPenStrokesPages PenStrokesPages { get; }
        IPenConnection PenConnection { get; }
    }

    /// <summary>One block of pen data (strokes or a pen document).</summary>
    public interface IPenData : IDisposable
    {
        PenDataType GetDataType();
        Stream GetAsStream();
        long GetDataSize();
        PageAddress[] GetPageAddresses();
        string SaveToFile(string path);
    }

    public interface IPenProperties
    {
        object GetProperty(PropertyID propertyId);
        void SetProperty(PropertyID propertyId, object value);
        bool HasProperty(PropertyID propertyId);
    }

    public interface IPenStrokes
    {
        IPenData[] GetStrokes();
        void GetStrokes(EndGetStrokes callback, object customObject);
        void RemoveStrokes();
    }

    public interface IPenStrokesPages
    {
        PageAddress[] GetPageList();
        IPenData[] GetStrokes(PageAddress[] pages);
        void RemovePage(PageAddress[] pages);
    }

    public interface IPenMemory
    {
        long GetUsedMemory();
        long GetTotalMemory();
    }

    public interface IPenConnection
    {
        ConnectionType GetConnection();
    }

    public interface IPenSecurity
    {
        bool IsLocked();
        bool IsPasswordSet();
        string GetPasswordHint();
        void Unlock(string password);
        void SetPassword(string oldPassword, string newPassword, string hint);
        void RemovePassword(string password);
    }

    public interface IPenAutoPower
    {
        int GetOffInterval();
        void SetOffInterval(int interval);
        int[] GetOffSupportedValues();
    }

    public interface IPenBluetooth
    {
        string GetPin();
        void SetPin(string pin);
    }

    public interface IPenPatternLicense
    {
        ulong GetExpiration();
        ulong GetDuration();
    }

    public interface IPenMaintenance
    {
        void FactoryReset();
        void ClearMemory();
    }

    public interface IPenNotifications
    {
        void SetNotificationsFilter(PenNotificationType filter);
        void SetNotificationsEnabled(bool enabled);
    }

    public interface IErrorPen
    {
        PEN_ERROR GetError();
        PEN_ERROR Recover();
    }

    public interface IPenUpgradeable
    {
        IPenUpgrader CreateUpgrader(byte[] firmwarePackage);
    }

    public interface IPenUpgrader
    {
        event ApiProgressDelegate Progress;
        long PackagePID { get; }
        long PackageVID { get; }
        string PackageVersion { get; }
        IPen Upgrade(bool keepStrokes);
    }

    public interface IPenUpgraderAbortable
    {
        void Abort();
    }

    public interface IPenEncryption
    {
        void InstallCertificate(EvmetixEncryptionCertificate certificate);
        void InstallCertificateAuthenticator(byte[] oldAuthenticator, byte[] newAuthenticator);
        void InstallSigningKey(RSAParameters key);
        bool HasSigningKey();
        void ClearSigningKey();
        void ClearCertificate();
    }
}

namespace Evmetix.Live.PenAccess.Common
{
    /// <summary>A stream the pen hands out.</summary>
    public interface IPenStream
    {
    }
}
