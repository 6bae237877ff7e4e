/*
 * Keeps a per-user list of Bluetooth device names keyed by six-byte address, stored as XML under
 * the local application data folder. ReadNames loads the file into memory. AddName and RemoveName
 * change the list by address and rewrite the whole file through SaveNames. Each device becomes one
 * name element, with the address as space-separated decimal bytes and the name as text. Read and
 * write errors are swallowed.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Xml;

namespace penDirectorLogic {
    internal class ObexNames {
        /// <summary>
        /// Every add goes through FindAndUpdateDevice first, so the list holds at most one entry
        /// per address.
        /// </summary>
        private List<PenDirectorBTDevice> _devices;
        private String _obexFileName = "";

        public ObexNames() {
            _obexFileName = System.Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) + @"\Evmetix\penDirector\" + "obexNames.xml";
            _devices = new List<PenDirectorBTDevice>();
        }

        public void ReadNames() {
            XmlTextReader reader = null;

            try {
                reader = new XmlTextReader(_obexFileName);
                reader.XmlResolver = null;
                reader.WhitespaceHandling = WhitespaceHandling.None;

                // Each name element yields one device. The loop ends at end of file or at the
                // first error, and devices read before that are kept.
                while (reader.ReadToFollowing("name")) {
                    String addressStr = reader.GetAttribute("address");
                    String name = reader.ReadString();

                    PenDirectorBTDevice device = new PenDirectorBTDevice();
                    device.Name = name;
                    device.Address = ConvertStringAddressToByte(addressStr);

                    // Added without saving: the file is still open for reading here (Mono would
                    // empty it).
                    if (!FindAndUpdateDevice(device)) {
                        _devices.Add(device);
                    }
                }
            } catch (Exception) {
                // do nothing
            } finally {
                if (reader != null) {
                    reader.Close();
                }
            }
        }

        public void AddName(ref PenDirectorBTDevice device) {
            // A known address keeps its position and only takes the new name. The whole list is
            // then written out.
            if (!FindAndUpdateDevice(device)) {
                _devices.Add(device);
            }
            SaveNames();
        }

        public void RemoveName(PenDirectorBTDevice device) {
            // The file is rewritten only when an entry with that address was removed.
            if (FindAndRemoveDevice(device)) {
                SaveNames();
            }
        }

        private String ConvertByteAddressToString(Byte[] address) {
            String addressStr = "";

            // Example: bytes 0, 17, 34, 171, 205, 239 become "0 17 34 171 205 239". Exactly the
            // first six bytes are written.
            for (int i=0; i<6; i++) {
                addressStr += ((int) address[i]).ToString();
                if (i < 5) {
                    addressStr += " ";
                }
            }
            return addressStr;
        }

        private Byte[] ConvertStringAddressToByte(String address) {
            char[] separators = new Char[] { ' ' };

            // Splitting into at most six parts leaves any extra text in the sixth part. Fewer than
            // six parts, or a part that is not a number from 0 to 255, throws. ReadNames catches
            // this and stops reading.
            String[] addresses = address.Split(separators, 6);

            Byte[] byteAddress = new Byte[6];
            for (int i = 0; i < 6; i++) {
                byteAddress[i] = Convert.ToByte(addresses[i]);
            }

            return byteAddress;
        }

        public void SaveNames() {
            XmlTextWriter writer = null;

            try {
                // Creates or overwrites the file as UTF-16 text, so the in-memory list becomes the
                // file's entire content.
                writer = new XmlTextWriter(_obexFileName, Encoding.Unicode);
                writer.WriteStartDocument();
                writer.WriteStartElement("obexnames");

                for (int i = 0; i < _devices.Count; i++) {
                    writer.WriteStartElement("name");
                    writer.WriteStartAttribute("address");
                    writer.WriteValue(ConvertByteAddressToString(_devices[i].Address));
                    writer.WriteEndAttribute();
                    writer.WriteValue(_devices[i].Name);
                    writer.WriteEndElement();
                }

            } catch (Exception) {
                // do nothing
            } finally {
                if (writer != null) {
                    writer.Close();
                }
            }
        }

        public void CleanNames() {
            // Clears only the memory; the file keeps its names until the next SaveNames.
            _devices.Clear();
        }

        public bool AreAddressesEqual(Byte[] address1, Byte[] address2) {
            // True when both arrays have the same length and the same bytes in order.
            return address1.SequenceEqual(address2.ToArray());
        }

        public bool FindDevice(PenDirectorBTDevice device, ref PenDirectorBTDevice existingDevice) {
            // The first entry with a matching address is returned through existingDevice, which is
            // left unchanged when nothing matches.
            for (int i = 0; i < _devices.Count; i++) {
                if (AreAddressesEqual(device.Address, _devices[i].Address)) {
                    existingDevice = _devices[i];
                    return true;
                }
            }
            return false;
        }

        public bool FindAndUpdateDevice(PenDirectorBTDevice device) {
            for (int i = 0; i < _devices.Count; i++) {
                if (AreAddressesEqual(device.Address, _devices[i].Address)) {
                    // The entry is read out, given the new name and stored back at the same index,
                    // so its address and position stay.
                    PenDirectorBTDevice existingDevice = _devices[i];
                    existingDevice.Name = device.Name;
                    _devices[i] = existingDevice;
                    return true;
                }
            }
            return false;
        }

        public bool FindAndRemoveDevice(PenDirectorBTDevice device) {
            for (int i = 0; i < _devices.Count; i++) {
                if (AreAddressesEqual(device.Address, _devices[i].Address)) {
                    _devices.RemoveAt(i);
                    return true;
                }
            }
            return false;

        }
    }
}
