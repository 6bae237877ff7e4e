using System;
using System.Collections.Generic;
using System.IO;
using System.Security.Cryptography;
using System.Xml;

namespace penDirector
{
    /// <summary>
    /// The domain and authentication key name chosen in penKeyLoader's authentication mode.
    /// </summary>
    internal class KeyPair
    {
        public string DomainName;
        public string KeyName;

        public KeyPair(string domainName, string keyName)
        {
            DomainName = domainName;
            KeyName = keyName;
        }
    }

    /// <summary>
    /// The authentication keys (PUK codes) made for the pens, by domain and key name, kept in
    /// authenticationKeys.xml under local application data.
    /// </summary>
    internal class AuthenticationKeyStore
    {
        private class Entry
        {
            public string Domain;
            public string Name;
            public string Puk;
        }

        private List<Entry> _entries = new List<Entry>();

        public static string FilePath
        {
            get
            {
                return Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) + @"\Evmetix\penDirector\authenticationKeys.xml";
            }
        }

        /// <summary>
        /// Reads the store; a missing file gives an empty store.
        /// </summary>
        public static AuthenticationKeyStore Load()
        {
            AuthenticationKeyStore store = new AuthenticationKeyStore();
            if (File.Exists(FilePath))
            {
                XmlDocument doc = new XmlDocument();
                doc.Load(FilePath);
                foreach (XmlElement key in doc.DocumentElement.SelectNodes("key"))
                {
                    store._entries.Add(new Entry { Domain = key.GetAttribute("domain"), Name = key.GetAttribute("name"), Puk = key.InnerText });
                }
            }
            return store;
        }

        public void Save()
        {
            Directory.CreateDirectory(Path.GetDirectoryName(FilePath));
            XmlDocument doc = new XmlDocument();
            XmlElement root = doc.CreateElement("authenticationKeys");
            doc.AppendChild(root);
            foreach (Entry entry in _entries)
            {
                XmlElement key = doc.CreateElement("key");
                key.SetAttribute("domain", entry.Domain);
                key.SetAttribute("name", entry.Name);
                key.InnerText = entry.Puk;
                root.AppendChild(key);
            }
            doc.Save(FilePath);
        }

        public List<string> Domains
        {
            get
            {
                List<string> domains = new List<string>();
                foreach (Entry entry in _entries)
                {
                    if (!domains.Contains(entry.Domain))
                        domains.Add(entry.Domain);
                }
                return domains;
            }
        }

        public List<string> KeyNames(string domain)
        {
            List<string> names = new List<string>();
            foreach (Entry entry in _entries)
            {
                if (entry.Domain == domain)
                    names.Add(entry.Name);
            }
            return names;
        }

        /// <summary>
        /// The PUK code of the key, or null when the domain has no key of that name.
        /// </summary>
        public string GetPuk(string domain, string name)
        {
            foreach (Entry entry in _entries)
            {
                if (entry.Domain == domain && entry.Name == name)
                    return entry.Puk;
            }
            return null;
        }

        /// <summary>
        /// Makes a new random PUK code for the key unless it already has one, and returns it.
        /// </summary>
        public string AddKey(string domain, string name)
        {
            string puk = GetPuk(domain, name);
            if (puk == null)
            {
                byte[] random = new byte[8];
                using (RandomNumberGenerator rng = RandomNumberGenerator.Create())
                {
                    rng.GetBytes(random);
                }
                puk = BitConverter.ToString(random).Replace("-", "");
                _entries.Add(new Entry { Domain = domain, Name = name, Puk = puk });
            }
            return puk;
        }

        /// <summary>
        /// The authenticator written to the pen: the bytes of the key's PUK code.
        /// </summary>
        public byte[] GetAuthenticator(string domain, string name)
        {
            string puk = GetPuk(domain, name);
            if (puk == null)
            {
                throw new InvalidOperationException(string.Format("No authentication key {0} in domain {1}", name, domain));
            }
            byte[] authenticator = new byte[puk.Length / 2];
            for (int i = 0; i < authenticator.Length; i++)
            {
                authenticator[i] = Convert.ToByte(puk.Substring(i * 2, 2), 16);
            }
            return authenticator;
        }
    }

    internal static class CertificateAuthKeys
    {
        /// <summary>
        /// The domain and key name entered in the mode's control.
        /// </summary>
        internal static KeyPair GetKeyPair(this CertificateAuth auth)
        {
            penKeyLoaderControl control = (penKeyLoaderControl)auth.GetControls();
            return new KeyPair(control.certificate.domainName, control.authentication.authKeyName);
        }
    }
}
