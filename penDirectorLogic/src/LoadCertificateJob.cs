/*
 * Installs an encryption certificate on a pen, then records the pen in an XML registration file.
 * DoWork first clears the old state through the base helper and installs the certificate. For five
 * pen models it then builds an RSA key, installs it as a signing key on NovaPenClassic, and calls
 * GenerateRegFile. GenerateRegFile either extends the existing file or starts a new one. It
 * replaces any entry with the same PenId and writes the certificate name, the serial, the public
 * key and a timestamp. Any exception marks the report FAILED.
 */
using System;
using System.Xml;
using Evmetix.Live.PenAccess.Client;
using Evmetix.Live.PenAccess.Common;
using Evmetix.Util;
using System.IO;
using System.Security.Cryptography;
using Evmetix.LogInterface;

namespace penDirectorLogic
{
    /// <summary>
    /// Provides a job for certificate installation
    /// </summary>
    public class LoadCertificateJob : ClearCertificateJob
    {
        private EvmetixEncryptionCertificate _certFile;
        private string _regFilePath;
        /// <summary>
        /// When false and the file exists, entries are merged into it instead of replacing the
        /// whole file.
        /// </summary>
        private bool _overwriteRegFile;

        /// <summary>
        /// The main constructor
        /// </summary>
        /// <param name="pen">Pen where the certificate will be programmed</param>
        /// <param name="certificate">The certificate programmed to the pen</param>
        /// <param name="visualisator">The visualisation component providing job-done event (obligatory)</param>
        /// <param name="regFilePath">Path to the registration file description</param>
        /// <param name="overwriteRegFile">A flag specifying if to overwrite the existing registration file or not</param>
        public LoadCertificateJob(IPen pen, EvmetixEncryptionCertificate certificate, IJobVisual visualisator, string regFilePath, bool overwriteRegFile)
            : base(pen, visualisator)
        {
            _certFile = certificate;
            _regFilePath = regFilePath;
            _overwriteRegFile = overwriteRegFile;
        }

        internal override void DoWork()
        {
            try
            {
                _report.Common.Status = StatusType.SUCCESS;
                _report.Common.PenId = Utils.GetPenIdPlusPenOwner(_pen);
                _report.Common.Connection = Utils.GetPenConnectionType(_pen);
                _report.Event = EventTypes.INSTALL_CERTIFICATE;

                // Errors here are rethrown and land in the catch below, so no certificate is
                // installed after a failed clear.
                ClearCertigicateStuff();
                IPenEncryption enc = _pen as IPenEncryption;
                if (enc != null)
                {
                    enc.InstallCertificate(_certFile);
                    if ((_pen.GetPenType() == PenType.NovaPenClassic) ||  //NovaCore
                       (_pen.GetPenType() == PenType.NovaPenISurf) ||  //DU 40
                       (_pen.GetPenType() == PenType.NovaPenMicro) ||  //DU 90
                       (_pen.GetPenType() == PenType.NovaPenLite) ||  //DU 100
                       (_pen.GetPenType() == PenType.NovaPenLiteColor)) //DU 140
                    {
                        // Generates a fresh key pair of the certificate's key size and exports it
                        // including the private parts.
                        RSAParameters rsa = new RSACryptoServiceProvider(_certFile.KeySize).ExportParameters(true);
                        //For NC and DU140 only. installSigningKey doesn't exist in legacy firmwares of other pens
                        if (_pen.GetPenType() == PenType.NovaPenClassic)
                        {
                            enc.InstallSigningKey(rsa);    //for NovaCore pens
                        }
                        //for other pens
                        if ((_pen.GetPenType() == PenType.NovaPenISurf) ||
                           (_pen.GetPenType() == PenType.NovaPenMicro) ||
                           (_pen.GetPenType() == PenType.NovaPenLite) ||
                           (_pen.GetPenType() == PenType.NovaPenLiteColor))
                        {
                            // For these models the registration file records the certificate's
                            // public key rather than the generated one; for NovaPenClassic it
                            // records the installed generated key.
                            rsa.Exponent = _certFile.PublicKey.Exponent;
                            rsa.Modulus = _certFile.PublicKey.Modulus;
                        }

                        String certificateName = _certFile.Info.Name;
                        if (certificateName == null)
                        {
                            _logger.error(String.Format("Failed to get name from the certificate {0}", _certFile));
                            _report.Common.Status = StatusType.FAILED;
                            // The certificate stays installed on the pen, but no registration
                            // entry is written.
                            return;
                        }

                        byte[] certSerial = _certFile.NativeCerificate.GetSerialNumber();
                        
                        // Reverses the serial bytes in place before they are hex-formatted.
                        Array.Reverse(certSerial);//Confirmed in US

                        GenerateRegFile(_pen.GetId(), certificateName, certSerial, rsa.Modulus, rsa.Exponent);
                    }                    
                }
            }
            catch (Exception e)
            {
                _logger.error(String.Format("Failed to install certificate and signing key"), e);
                _report.Common.Status = StatusType.FAILED;
            }
        }

        /// <summary>
        /// Throws if an existing file cannot be parsed or the save fails; DoWork's catch then marks
        /// the job FAILED.
        /// </summary>
        private void GenerateRegFile(String penId, String certificateName, byte[] certSerial, byte[] skModulus, byte[] skExponent)
        {
            XmlDocument RegFileDoc = new XmlDocument();
            // Without a resolver, external resources referenced by the file are not fetched.
            RegFileDoc.XmlResolver = null;
            FileInfo f = new FileInfo(_regFilePath);
            bool needsNew = true;
            string pens = "Pen";
            string penid = "PenId";
            string XMLnamespace = "http://www.evmetix.com/schema/PenRegistrationFile";
            XmlElement top = null;
            
            // Otherwise a new document is built, and Save replaces any existing file.
            if (f.Exists && (_overwriteRegFile == false))
            {
                try
                {
                    // If Load throws, the error is logged and rethrown, so the existing file is
                    // left as it is.
                    RegFileDoc.Load(_regFilePath);
                    top = RegFileDoc.DocumentElement;
                    needsNew = false;
                    foreach (XmlNode n in top.ChildNodes)
                    {
                        foreach (XmlAttribute a in n.Attributes)
                        {
                            if (a.Name.Equals(penid, StringComparison.OrdinalIgnoreCase))
                            {
                                // An existing entry for this pen is dropped, so each pen id keeps
                                // a single entry after the append below.
                                if (a.Value == penId)
                                {
                                    top.RemoveChild(n);
                                }
                            }
                        }
                    }
                }
                catch (System.Exception e)
                {
                    _logger.error(String.Format("Although pen registration file {0} exists, penDirector failed to parse it", _regFilePath), e);
                    throw;
                }
            }
            // Also covers a file that does not exist yet.
            if (needsNew)
            {
                top = RegFileDoc.CreateElement("Pens", XMLnamespace);
                top.SetAttribute("xmlns:xsi", "http://www.w3.org/2001/XMLSchema-instance");
                top.SetAttribute("xsi:schemaLocation", "http://www.evmetix.com/schema/PenRegistrationFile PenRegistrationFile.xsd");
                RegFileDoc.AppendChild(top);
            }

            XmlElement pen = RegFileDoc.CreateElement(pens, XMLnamespace);
            top.AppendChild(pen);
            pen.Attributes.RemoveAll();
            pen.SetAttribute(penid, penId);

            XmlElement certificateName_ = RegFileDoc.CreateElement("CertificateName", XMLnamespace);
            certificateName_.AppendChild(RegFileDoc.CreateTextNode(certificateName));
            pen.AppendChild(certificateName_);
        
            XmlElement certId = RegFileDoc.CreateElement("CertificateId", XMLnamespace);
            // BitConverter gives hyphen-separated hex pairs, e.g. {0A,1B} gives "0A-1B", which
            // becomes "0A 1B".
            certId.AppendChild(RegFileDoc.CreateTextNode(BitConverter.ToString(certSerial).Replace("-", " ")));
            pen.AppendChild(certId);

            XmlElement publicKey = RegFileDoc.CreateElement("PublicSigningKey", XMLnamespace);
            pen.AppendChild(publicKey);
            
            XmlElement rsaModulus = RegFileDoc.CreateElement("RSAModulus", XMLnamespace);
            rsaModulus.AppendChild(RegFileDoc.CreateTextNode(BitConverter.ToString(skModulus).Replace("-", " ")));
            publicKey.AppendChild(rsaModulus);
            
            byte[] pkExp = (byte[])skExponent.Clone();
            // Pads a shorter exponent with zero bytes, or truncates a longer one, to four bytes.
            // On a little-endian machine {01,00,01} becomes {01,00,01,00}, which reads as
            // 0x00010001 = 65537.
            Array.Resize(ref pkExp, 4);
            // Only the lowest three bytes can contribute to the written value.
            pkExp[3] = 0;//Not very nice, but has to do
            XmlElement rsaExp = RegFileDoc.CreateElement("RSAExponent", XMLnamespace);
            rsaExp.AppendChild(RegFileDoc.CreateTextNode(System.BitConverter.ToInt32(pkExp, 0).ToString()));
            publicKey.AppendChild(rsaExp);

            XmlElement dateTime_ = RegFileDoc.CreateElement("Datetime", XMLnamespace);
            DateTime dateTime = DateTime.Now;
            // Local time in day.month.year hour:minute:second form, each field except the year
            // padded to two digits.
            string datetimestr = String.Format("{0:D2}.{1:D2}.{2} {3:D2}:{4:D2}:{5:D2}", dateTime.Day, dateTime.Month, dateTime.Year,
                                                                                    dateTime.Hour, dateTime.Minute, dateTime.Second);
            dateTime_.AppendChild(RegFileDoc.CreateTextNode(datetimestr));
            pen.AppendChild(dateTime_);

            RegFileDoc.Save(_regFilePath);
        }

        public override int CompareTo(object obj)
        {
            LoadCertificateJob job = obj as LoadCertificateJob;
            // Returns 0 only for another LoadCertificateJob on the same pen instance whose
            // certificate is not unequal by the != operator; otherwise -1, never positive.
            if ((job == null) || (job._pen != this._pen) || (job._certFile != this._certFile))
            {
                return -1;
            }

            return 0;
        }
    }
}
