// Stand-in for the pen SDK's small types: the members the project calls, no more.
using System;
using System.Security.Cryptography;
using System.Security.Cryptography.X509Certificates;
using Evmetix.Live.PenAccess.Common;

namespace Evmetix.Live.PenAccess.Client
{
    /// <summary>A page address D.S.B.P (segment, shelf, book, page), as the pen-data format writes it.</summary>
    public class PageAddress
    {
        /// <summary>Stands for every regular page.</summary>
        public static readonly PageAddress AllRegularAddress = new PageAddress("*.*.*.*");

        private readonly string _address;

        public PageAddress(string address)
        {
            _address = address;
        }

        public override string ToString() { return _address; }
        public override bool Equals(object obj) { return obj is PageAddress && ((PageAddress)obj)._address == _address; }
        public override int GetHashCode() { return _address.GetHashCode(); }
    }

    /// <summary>A pen operation that failed.</summary>
    public class PenException : Exception
    {
        public PenException(PEN_ERROR errorCode, string message) : base(message)
        {
            ErrorCode = errorCode;
        }

        public PEN_ERROR ErrorCode { get; private set; }
    }

    /// <summary>Outcome of an asynchronous call.</summary>
    public class CallbackResult
    {
        public CallbackResult(Exception error) { Error = error; }
        public bool Succeeded { get { return Error == null; } }
        public Exception Error { get; private set; }
    }

    /// <summary>An encryption certificate (X.509, DER or PEM) to install on a pen.</summary>
    public class EvmetixEncryptionCertificate
    {
        public EvmetixEncryptionCertificate(byte[] certificate)
        {
            NativeCerificate = new X509Certificate2(certificate);
            Data = certificate;
        }

        public X509Certificate2 NativeCerificate { get; private set; }
        internal byte[] Data { get; private set; }

        public CertificateInfo Info { get { return new CertificateInfo(NativeCerificate.GetNameInfo(X509NameType.SimpleName, false)); } }

        public int KeySize { get { return NativeCerificate.PublicKey.Key.KeySize; } }

        public RSAParameters PublicKey { get { return ((RSA)NativeCerificate.PublicKey.Key).ExportParameters(false); } }
    }

    public class CertificateInfo
    {
        internal CertificateInfo(string name) { Name = name; }
        public string Name { get; private set; }
    }
}

namespace Evmetix.Live.PenAccess.Common
{
    /// <summary>A pen's id (its serial), as text or as a number.</summary>
    public class PenId
    {
        public static readonly PenId Undefined = new PenId(0UL);
        private readonly ulong _id;
        public PenId(ulong id) { _id = id; }
        public PenId(string id) { _id = ulong.Parse(id); }
        public ulong ToNumber() { return _id; }
        public override string ToString() { return _id.ToString(); }
    }

    public static class Util
    {
        /// <summary>Copies a native ANSI string, leaving its memory to its owner.</summary>
        public static string ExtractStringWithoutFree(IntPtr str)
        {
            return System.Runtime.InteropServices.Marshal.PtrToStringAnsi(str);
        }
    }
}

namespace Evmetix.Live.Common
{
    public enum LIBRARY_ERROR
    {
        ILLEGAL_PARAMETER = 1,
    }

    public class LibraryException : Exception
    {
        public LibraryException(LIBRARY_ERROR error) : base("Library error: " + error) { Error = error; }
        public LIBRARY_ERROR Error { get; private set; }
    }

    /// <summary>The SDK's log: lines go to standard error.</summary>
    public static class PAFLogger
    {
        public static void Error(string message) { Console.Error.WriteLine("PAF error: " + message); }
    }
}
