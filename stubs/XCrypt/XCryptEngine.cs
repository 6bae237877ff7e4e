// Stand-in: XCrypt.XCryptEngine, the members RenmeVex calls, done with the framework's Triple DES.
// The key text is hashed with MD5 to a 16-byte (two-key) Triple DES key; ECB, PKCS7 padding;
// the cipher text is Base64 of the encrypted UTF-8 bytes. Not the maker's code.
using System;
using System.Security.Cryptography;
using System.Text;

namespace XCrypt
{
    public class XCryptEngine
    {
        public enum AlgorithmType
        {
            Algorithm_Triple_DES
        }

        AlgorithmType? _algorithm;

        public string Key { get; set; }

        public void InitializeEngine(AlgorithmType algorithm)
        {
            _algorithm = algorithm;
        }

        public string Encrypt(string text)
        {
            byte[] data = Encoding.UTF8.GetBytes(text);
            using (ICryptoTransform t = Create().CreateEncryptor())
                return Convert.ToBase64String(t.TransformFinalBlock(data, 0, data.Length));
        }

        public string Decrypt(string cipherText)
        {
            byte[] data = Convert.FromBase64String(cipherText);
            using (ICryptoTransform t = Create().CreateDecryptor())
                return Encoding.UTF8.GetString(t.TransformFinalBlock(data, 0, data.Length));
        }

        TripleDES Create()
        {
            TripleDES des = TripleDES.Create();
            using (MD5 md5 = MD5.Create())
                des.Key = md5.ComputeHash(Encoding.UTF8.GetBytes(Key));
            des.Mode = CipherMode.ECB;
            des.Padding = PaddingMode.PKCS7;
            return des;
        }
    }
}
