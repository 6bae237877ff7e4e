/*
 * Saves and restores a form's screen position across runs in an XML file under the local
 * application data folder. Each entry is keyed by the form's Name, and its value is "x;y". A
 * subclass calls InitializePosition, which reads any stored coordinates at once and hooks Load and
 * FormClosed. Load moves the form to those coordinates, and closing writes the current location
 * back. If the file fails to load, it is deleted and another load is tried; parse and save errors
 * are swallowed.
 */
using System;
using System.Windows.Forms;
using MelnoRel;
using Evmetix.LogInterface;
using CommonLogging;
using System.IO;

namespace penDirector
{
    public class PersistentForm : Form
    {
        private XmlPropertySource _xml;
        private int _x, _y;
        private bool _useCoords;
        private string _xmlFile;
        private ILogger _log;

        protected PersistentForm()
        {
            _xmlFile = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) + "\\Evmetix\\penDirector\\positions.xml";
            _xml = new XmlPropertySource(new FileInfo(_xmlFile), FileLoggerImpl.Instance);
            _log = FileLoggerImpl.Instance;
        }

        private bool CheckXmlValidity()
        {
            // A false load result deletes the file, and if that delete fails the error is only
            // logged.
            bool valid = _xml.Load();
            if (!valid)
            {
                _log.info(string.Format("File {0} was damaged. File will be deleted.", _xmlFile));
                try
                {
                    File.Delete(_xmlFile);
                }
                catch (Exception exc)
                {
                    _log.error(string.Format("Error when deleting file {0}", _xmlFile), exc);
                }
            }
            return valid;
        }

        protected void SavePosition()
        {
            try
            {
                // After a failed load has deleted the file, Load runs once more before the write
                // below.
                if (!CheckXmlValidity())
                {
                    _xml.Load();
                }
                _x = this.Location.X;
                _y = this.Location.Y;
                // A form at (120, 45) is stored as "120;45".
                string coords = _x.ToString() + ";" + _y.ToString();
                _xml.SetElementValue(this.Name, coords);
                _xml.Save();
            }
            catch (Exception)
            {
                return;
            }
        }

        private void LoadPosition()
        {
            try
            {
                if (!CheckXmlValidity())
                {
                    _xml.Load();
                }
                string coords;
                if (_xml.GetElementValue(this.Name, out coords))
                {
                    // "120;45" gives _x 120 and _y 45. A value without a semicolon throws on
                    // split[1] and is swallowed below, so _useCoords stays false.
                    string[] split = coords.Split(';');
                    _x = Convert.ToInt32(split[0]);
                    _y = Convert.ToInt32(split[1]);
                    _useCoords = true;
                }
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Must run before the form is shown, so that the handlers are attached and the coordinates
        /// are read before Load fires.
        /// </summary>
        protected void InitializePosition()
        {
            FormClosed += new FormClosedEventHandler(PersistentForm_FormClosed);
            Load += new EventHandler(PersistentForm_FormLoad);
            LoadPosition();
        }

        private void PersistentForm_FormClosed(object sender, FormClosedEventArgs e)
        {
            SavePosition();
        }

        private void PersistentForm_FormLoad(object sender, EventArgs e)
        {
            if (_useCoords)
            {
                this.Left = _x;
                this.Top = _y;
            }

        }
    }
}
