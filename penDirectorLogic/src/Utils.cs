/*
 * Static helpers for pen handling: mapping the AutoPower setting to seconds, reading a whole file,
 * building a serial-plus-owner label, reading a pen's connection type, and keeping per-pen
 * passwords in a file. Each password line is Base64 text of Triple DES ciphertext, keyed by the
 * MD5 digest of _hashKey, that decrypts to "serial:password". The search and remove methods
 * decrypt every line through DecryptString. EncryptString returns raw bytes, so a writer must
 * Base64-encode them for DecryptString to read them back.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;
using System.Security.Cryptography;
using Evmetix.Live.PenAccess.Client;
using Evmetix.Live.PenAccess.Common;

namespace penDirectorLogic
{
	public class Utils
	{
        private const string _hashKey = "0123456789ABCDEF"; // free key, hash the free key and encrypt with it. Decryption requires this key, used to be unencrypted - Must prevent easy plain text visibility.

        /// <summary>
        ///Return auto pen power off periode
        /// </summary>    
		public static ushort GetDefaultAutoPowerOffInSeconds()
		{
			ushort penPowerOff = 0;
            
            // The setting is hours as text, e.g. "0.25" gives 15 * 60 = 900 seconds and "8" gives
            // 28800, within ushort's 65535. Any other value, or a null setting, falls to default
            // and gives 0, like "0"; a setting that is not a string makes the cast throw.
            switch((string) penDirectorSettings.Instance.GetProperty("AutoPower"))
			{
				case "0":
					penPowerOff = 0;
					break;

                case "0.25":
                    penPowerOff = (ushort) (15 * 60); // 15min 
                    break;

                case "0.5":
					penPowerOff = (ushort) (30 * 60); // 30min 
					break;

				case "1":
					penPowerOff = (ushort) (60 * 60); // 60min 
					break;

				case "2":
					penPowerOff = (ushort) (2 * 60 * 60); // 2*60min 
					break;
				
                case "4":
					penPowerOff = (ushort) (4 * 60 * 60); // 4*60min 
					break;
				
                case "8":
					penPowerOff = (ushort) (8 * 60 * 60); // 8*60min 
					break;
				
                default:
					penPowerOff = 0;
					break;
			}
			
            return penPowerOff;
		}
        
        public static byte[] ReadFile(string FileName)
        {
            byte[] data;
            FileStream fs = null;
            try
            {
                fs = new FileStream(FileName, FileMode.Open, FileAccess.Read);
                // The buffer is sized once from the length seen at open; if fewer bytes arrive,
                // its tail stays zero.
                int length = (int)fs.Length;
                data = new byte[length];		// allocate buffer to save file in
                int count;				        // actual number of bytes read
                int sum = 0;                                    // total number of bytes read

                // read until Read method returns 0 (end of the stream has been reached)
                while ((count = fs.Read(data, sum, length - sum)) > 0 )
                {
                    // Read may return fewer bytes than asked, so reading continues at offset sum.
                    // For example, if a 10000-byte file comes in 4096-byte reads, sum goes 4096,
                    // 8192, 10000, and the next Read returns 0.
                    sum += count;
                }
            }
            finally
            {
                if (fs != null)
                {
                    fs.Close();
                }
            }
            return data;
        }

        /// <summary>
        /// Combine pen serial and pen owner for presentation
        /// </summary>
        /// <param name="pen"></param>
        /// <returns></returns>
        internal static string GetPenIdPlusPenOwner(IPen pen)
        {
            string penSerial = "";
            string penOwner = "";
            // Any exception, including from a null pen, is swallowed and leaves the parts empty;
            // the owner is asked for only when the pen also implements IPenProperties.
            try
            {
                penSerial = pen.GetId();
                IPenProperties props = pen as IPenProperties;
                if (props != null)
                {
                    penOwner = (string) props.GetProperty(PropertyID.OWNER);
                }
            }
            catch (Exception) {}
            return FormatPenIdPlusPenOwner(penSerial, penOwner);
        }

        public static string FormatPenIdPlusPenOwner(string penserial, string penowner)
        {
            // Remove comma from ownername (since they are used when writing syncTransactions.txt)
            StringBuilder output = new StringBuilder();
            output.Append(penserial);
            // With an empty owner the result is the serial alone; otherwise commas become spaces,
            // e.g. ("A123", "Smith, J") gives "A123 - Smith  J".
            if (penowner.Length > 0)
            {
                string ownemrNameNoComma = penowner.Replace(',', ' ');
                output.Append(" - ");
                output.Append(ownemrNameNoComma);
            }

            return output.ToString();
        }

        /// <summary>
        /// Get pen connection type
        /// </summary>
        /// <param name="pen"></param>
        /// <returns></returns>
        public static string GetPenConnectionType(IPen pen)
        {
            // Returns an empty string when the pen does not implement IPenConnection or
            // GetConnection throws; the exception is logged, not rethrown.
            string penType = string.Empty;
            IPenConnection iPen = pen as IPenConnection;
            if (iPen != null)
            {
                try
                {
                    penType = iPen.GetConnection().ToString();
                }
                catch (Exception ex)
                {
                    CommonLogging.FileLoggerImpl.Instance.error("Failed to get pen connection...", ex);
                }			
            }
            return penType;
        }

        internal static bool IsEncrypted(string fileName)
        {
            FileInfo file = new FileInfo(fileName);
            // The extension includes the dot and is lowered, so "a.PGC2" counts and "a.pgc" does
            // not.
            return (file.Extension.ToLower().CompareTo(".pgc2") == 0);
        }


        public static byte[] EncryptString (string textToEncrypt) 
        {	
            MD5CryptoServiceProvider MD5Hasher = new MD5CryptoServiceProvider();
            TripleDESCryptoServiceProvider des3Key = new TripleDESCryptoServiceProvider();
            des3Key.Key = MD5Hasher.ComputeHash(ASCIIEncoding.ASCII.GetBytes (_hashKey));
            des3Key.Mode = CipherMode.ECB;
            des3Key.Padding = PaddingMode.PKCS7;

            byte[] decryptedData = Encoding.UTF8.GetBytes(textToEncrypt);

            // The result is raw ciphertext in whole 8-byte blocks, e.g. 10 UTF-8 bytes become 16.
            return des3Key.CreateEncryptor().TransformFinalBlock(decryptedData, 0, decryptedData.Length);
        }

        public static string DecryptString(string textToDecrypt)
        {
            TripleDESCryptoServiceProvider des3Key = new TripleDESCryptoServiceProvider();

            MD5CryptoServiceProvider MD5Hasher = new MD5CryptoServiceProvider();
            

            byte[] key = MD5Hasher.ComputeHash(Encoding.UTF8.GetBytes(_hashKey));
            des3Key.Key = key;
            des3Key.Mode = CipherMode.ECB;
            des3Key.Padding = PaddingMode.PKCS7;

            // Decrypt the data
            ICryptoTransform Decryptor = des3Key.CreateDecryptor();
		
            // Non-Base64 input throws FormatException here, and a wrong key or damaged data
            // usually fails the padding check below; neither is caught.
            byte[] encryptedData = Convert.FromBase64String(textToDecrypt);

            byte[] decryptedData = Decryptor.TransformFinalBlock(encryptedData, 0, encryptedData.Length);

            return Encoding.UTF8.GetString(decryptedData);
        }

        public static Boolean SearchSavedPasswordInFile(string pathToFile, string penSerial, out string password)
        {
            bool foundPassword = false;
            // A missing file or an undecryptable line throws out of this method. The loop does not
            // stop at a match, so when a serial appears on several lines, the last one's password
            // is returned.
            string[] PenIdentifierPasswordInFile = File.ReadAllLines(pathToFile);
            password = null;
            for (int i = 0; i < PenIdentifierPasswordInFile.Length; i++)
            {
                string decryptedString = Utils.DecryptString(PenIdentifierPasswordInFile[i]);
                // Splitting into at most two parts keeps colons inside the password, e.g.
                // "P1:ab:c" gives serial "P1" and password "ab:c".
                string[] splittedString = decryptedString.Split(new char[] { ':' }, 2);
                if (splittedString[0] == penSerial)
                {
                    password = splittedString[1];
                    foundPassword = true;
                }
            }
            return foundPassword;
        }

        public static Boolean RemoveSavedPasswordFromFile(string pathToFile, string penSerial)
        {
            try
            {
                bool foundPassword = false;
                string[] PenIdentifierPasswordInFile = File.ReadAllLines(pathToFile);
                List<string> remainingLines = System.Linq.Enumerable.ToList(PenIdentifierPasswordInFile);
                // linesLeft counts the lines kept so far, which is also the current line's index
                // in remainingLines, since earlier matches were already removed. For lines A, B,
                // A, C and serial A: removing at 0 gives B, A, C; B is kept (1); removing at 1
                // gives B, C; C is kept (2).
                int linesLeft = 0;

                for (int i = 0; i < PenIdentifierPasswordInFile.Length; i++)
                {
                    string decryptedString = Utils.DecryptString(PenIdentifierPasswordInFile[i]);
                    string[] splittedString = decryptedString.Split(new char[] { ':' }, 2);
                    if (splittedString[0] == penSerial)
                    {
                        // The lines kept so far precede this line in the remaining list
                        remainingLines.RemoveAt(linesLeft);
                        foundPassword = true;
                    }
                    else
                    {
                        linesLeft++;
                    }
                }

                // The file is rewritten only when something was removed, and deleted when nothing
                // remains; an error while reading or decrypting returns false before either
                // happens.
                if (foundPassword)
                {
                    if (linesLeft > 0)
                    {
                        File.WriteAllLines(pathToFile, remainingLines.ToArray());
                    }
                    else
                    {
                        File.Delete(pathToFile);
                    }
                }
                return foundPassword;
            }
            catch (Exception)
            {
                return false;
            }
        }


    }
}
