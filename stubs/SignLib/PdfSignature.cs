// Stand-in: SignLib and SignLib.Pdf, the members RenmeVex calls. It signs a PDF with the
// framework's CMS classes (SignedCms, detached, over the PDF's /ByteRange) and appends the signature
// to the PDF as an incremental update: a signature dictionary, a signature field in the catalog's
// /AcroForm, a new cross-reference section. Only PDFs whose catalog is a plain (uncompressed) object
// are handled. The visible-signature settings are kept in the field's rectangle; no appearance is drawn.
// Not the maker's code.
using System;
using System.Globalization;
using System.IO;
using System.Security.Cryptography;
using System.Security.Cryptography.Pkcs;
using System.Security.Cryptography.X509Certificates;
using System.Text;
using System.Text.RegularExpressions;

namespace SignLib
{
    public enum HashAlgorithm
    {
        SHA1,
        SHA256,
        SHA384,
        SHA512
    }
}

namespace SignLib.Pdf
{
    public enum PdfSignatureStandard
    {
        Cms,
        Cades
    }

    public enum PadesLtvLevel
    {
        None,
        PAdES_LT_4_EpesOrTimestamped
    }

    public enum SignaturePosition
    {
        TopLeft,
        TopMiddle,
        TopRight,
        MiddleLeft,
        MiddleCenter,
        MiddleRight,
        BottomLeft,
        BottomMiddle,
        BottomRight
    }

    public class PdfSignature
    {
        const int ContentsBytes = 16384;
        static readonly Encoding Latin1 = Encoding.GetEncoding("iso-8859-1");
        byte[] _pdf;

        public PdfSignature(string serialNumber) { }

        public SignLib.HashAlgorithm HashAlgorithm { get; set; } = SignLib.HashAlgorithm.SHA256;
        public PdfSignatureStandard SignatureStandard { get; set; }
        /// <summary>
        /// This stub never reads PadesLtvLevel, so no long-term validation data is embedded at any
        /// level, unlike SignLib, which adds such data for the PAdES-LT level.
        /// </summary>
        public PadesLtvLevel PadesLtvLevel { get; set; }
        public SignaturePosition SignaturePosition { get; set; } = SignaturePosition.BottomRight;
        public System.Drawing.Rectangle SignatureAdvancedPosition { get; set; }
        /// <summary>
        /// SignatureAppearsOnAllPages and SignaturePage are never read by this stub: the widget
        /// gets no /P entry and goes into no page's /Annots, so it sits on no page, whereas SignLib
        /// places a visible signature on the page or pages these choose.
        /// </summary>
        public bool SignatureAppearsOnAllPages { get; set; }
        public int SignaturePage { get; set; } = 1;
        public string SigningReason { get; set; }
        public string SigningLocation { get; set; }
        public bool VisibleSignature { get; set; }
        public X509Certificate2 DigitalSignatureCertificate { get; set; }

        public void LoadPdfDocument(string fileName)
        {
            _pdf = File.ReadAllBytes(fileName);
            if (!Latin1.GetString(_pdf, 0, Math.Min(_pdf.Length, 1024)).Contains("%PDF-"))
                throw new InvalidDataException("SignLib stand-in: not a PDF: " + fileName);
        }

        /// <summary>The signed PDF.</summary>
        public byte[] ApplyDigitalSignature()
        {
            if (_pdf == null) throw new InvalidOperationException("SignLib stand-in: no PDF loaded");
            X509Certificate2 cert = DigitalSignatureCertificate;
            if (cert == null || !cert.HasPrivateKey) throw new CryptographicException("SignLib stand-in: no signing certificate with a private key");

            string text = Latin1.GetString(_pdf);
            MatchCollection xrefs = Regex.Matches(text, @"startxref\s+(\d+)");
            Match root = Last(Regex.Matches(text, @"/Root\s+(\d+)\s+(\d+)\s+R"));
            Match size = Last(Regex.Matches(text, @"/Size\s+(\d+)"));
            if (xrefs.Count == 0 || root == null || size == null) throw new InvalidDataException("SignLib stand-in: no trailer");
            string prev = xrefs[xrefs.Count - 1].Groups[1].Value;
            int rootNum = int.Parse(root.Groups[1].Value), rootGen = int.Parse(root.Groups[2].Value);
            int next = int.Parse(size.Groups[1].Value);
            Match obj = Last(Regex.Matches(text, @"(?<![0-9])" + rootNum + @"\s+" + rootGen + @"\s+obj\s*<<"));
            if (obj == null) throw new NotSupportedException("SignLib stand-in: the catalog is in a compressed object stream");
            int dictStart = obj.Index + obj.Length - 2;
            string catalog = text.Substring(dictStart + 2, DictEnd(text, dictStart) - dictStart - 2);
            catalog = Regex.Replace(catalog, @"/AcroForm\s*(\d+\s+\d+\s+R|<<.*?>>)", "", RegexOptions.Singleline);

            int sigNum = next, fieldNum = next + 1;
            string rect = VisibleSignature ? Rect() : "0 0 0 0";
            var sb = new StringBuilder();
            sb.Append(text.EndsWith("\n") ? "" : "\n");
            int baseOffset = _pdf.Length;
            int[] offsets = new int[3];
            offsets[0] = baseOffset + sb.Length;
            sb.Append(sigNum).Append(" 0 obj\n<< /Type /Sig /Filter /Adobe.PPKLite /SubFilter /")
              .Append(SignatureStandard == PdfSignatureStandard.Cades ? "ETSI.CAdES.detached" : "adbe.pkcs7.detached")
              .Append(" /Reason ").Append(PdfString(SigningReason)).Append(" /Location ").Append(PdfString(SigningLocation))
              .Append(" /M (D:").Append(DateTime.UtcNow.ToString("yyyyMMddHHmmss", CultureInfo.InvariantCulture)).Append("Z)")
              .Append(" /ByteRange [0 ##########0 ##########1 ##########2]")
              .Append(" /Contents <").Append(new string('0', ContentsBytes * 2)).Append("> >>\nendobj\n");
            offsets[1] = baseOffset + sb.Length;
            sb.Append(fieldNum).Append(" 0 obj\n<< /FT /Sig /Type /Annot /Subtype /Widget /T (Signature").Append(sigNum)
              .Append(") /V ").Append(sigNum).Append(" 0 R /F 132 /Rect [").Append(rect).Append("] >>\nendobj\n");
            offsets[2] = baseOffset + sb.Length;
            sb.Append(rootNum).Append(' ').Append(rootGen).Append(" obj\n<<").Append(catalog)
              .Append(" /AcroForm << /Fields [").Append(fieldNum).Append(" 0 R] /SigFlags 3 >> >>\nendobj\n");
            int xref = baseOffset + sb.Length;
            sb.Append("xref\n").Append(rootNum).Append(" 1\n").Append(offsets[2].ToString("D10")).Append(' ').Append(rootGen.ToString("D5")).Append(" n \n")
              .Append(sigNum).Append(" 2\n").Append(offsets[0].ToString("D10")).Append(" 00000 n \n").Append(offsets[1].ToString("D10")).Append(" 00000 n \n")
              .Append("trailer\n<< /Size ").Append(next + 2).Append(" /Root ").Append(rootNum).Append(' ').Append(rootGen)
              .Append(" R /Prev ").Append(prev).Append(" >>\nstartxref\n").Append(xref).Append("\n%%EOF\n");

            byte[] tail = Latin1.GetBytes(sb.ToString());
            byte[] signedPdf = new byte[_pdf.Length + tail.Length];
            Buffer.BlockCopy(_pdf, 0, signedPdf, 0, _pdf.Length);
            Buffer.BlockCopy(tail, 0, signedPdf, _pdf.Length, tail.Length);

            string all = Latin1.GetString(signedPdf);
            int contentsStart = all.IndexOf("/Contents <", _pdf.Length, StringComparison.Ordinal) + 10;
            int contentsEnd = contentsStart + ContentsBytes * 2 + 2;
            int[] range = { 0, contentsStart, contentsEnd, signedPdf.Length - contentsEnd };
            for (int i = 1; i < 4; i++)
                Write(signedPdf, all.IndexOf("##########" + (i - 1), _pdf.Length, StringComparison.Ordinal), range[i].ToString().PadRight(11));

            byte[] signedData = new byte[range[1] + range[3]];
            Buffer.BlockCopy(signedPdf, 0, signedData, 0, range[1]);
            Buffer.BlockCopy(signedPdf, range[2], signedData, range[1], range[3]);
            var cms = new SignedCms(new ContentInfo(signedData), true);
            var signer = new CmsSigner(cert);
            signer.DigestAlgorithm = new Oid(DigestOid());
            signer.SignedAttributes.Add(new Pkcs9SigningTime(DateTime.UtcNow));
            cms.ComputeSignature(signer, true);
            byte[] der = cms.Encode();
            if (der.Length > ContentsBytes) throw new CryptographicException("SignLib stand-in: signature too large");
            StringBuilder hex = new StringBuilder();
            foreach (byte b in der) hex.Append(b.ToString("X2"));
            Write(signedPdf, contentsStart + 1, hex.ToString());
            return signedPdf;
        }

        string DigestOid()
        {
            switch (HashAlgorithm)
            {
                case SignLib.HashAlgorithm.SHA1: return "1.3.14.3.2.26";
                case SignLib.HashAlgorithm.SHA384: return "2.16.840.1.101.3.4.2.2";
                case SignLib.HashAlgorithm.SHA512: return "2.16.840.1.101.3.4.2.3";
                default: return "2.16.840.1.101.3.4.2.1";
            }
        }

        // The field's rectangle in PDF points: the advanced position if given, else a 200x50 box
        // at the named position of an A4 page.
        string Rect()
        {
            var r = SignatureAdvancedPosition;
            if (r.Width == 0 || r.Height == 0)
            {
                int col = (int)SignaturePosition % 3, row = (int)SignaturePosition / 3;
                r = new System.Drawing.Rectangle(20 + col * 187, 20 + (2 - row) * 371, 200, 50);
            }
            return r.X + " " + r.Y + " " + (r.X + r.Width) + " " + (r.Y + r.Height);
        }

        static string PdfString(string s)
        {
            return "(" + (s ?? "").Replace("\\", "\\\\").Replace("(", "\\(").Replace(")", "\\)") + ")";
        }

        static int DictEnd(string text, int start)
        {
            int depth = 0;
            for (int i = start; i < text.Length - 1; i++)
            {
                if (text[i] == '<' && text[i + 1] == '<') { depth++; i++; }
                else if (text[i] == '>' && text[i + 1] == '>') { depth--; i++; if (depth == 0) return i - 1; }
            }
            throw new InvalidDataException("SignLib stand-in: unterminated catalog");
        }

        static Match Last(MatchCollection m) { return m.Count == 0 ? null : m[m.Count - 1]; }

        static void Write(byte[] target, int at, string s)
        {
            byte[] b = Latin1.GetBytes(s);
            Buffer.BlockCopy(b, 0, target, at, b.Length);
        }
    }
}
