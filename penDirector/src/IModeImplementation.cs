using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;

using penDirectorLogic;
using Evmetix.Live.PenAccess.Client;
using Evmetix.Live.PenAccess.Common;
using Evmetix.LogInterface;

namespace penDirector
{
    /// <summary>
    /// Implementation interface for diffent penKeyLoader modes
    /// </summary>
    public interface IModeImplementation
    {
        /// <summary>
        /// Creates a list of jobs to be processed by penKeyLoader mode for a particular pen
        /// </summary>
        /// <param name="pen">Pen to be processed</param>
        /// <param name="jobVisual">Job visualization interface - informs penKeyLoader form about the job status</param>
        /// <returns>List of jobs</returns>
        penDirectorJob[] CreateJob(IPen pen, IJobVisual jobVisual);

        /// <summary>
        /// Returns controls for this pen keyloader mode
        /// </summary>
        /// <returns>User controls</returns>
        UserControl GetControls();

        /// <summary>
        /// Returns string representation of a mode
        /// </summary>
        /// <returns></returns>
        string GetModeString();

        /// <summary>
        /// Returns information about current mode
        /// </summary>
        /// <returns></returns>
        string GetModeInfo();
        
        /// <summary>
        /// Tells Imode implementation to clear allocated resources
        /// </summary>
        void Clear();

        /// <summary>
        /// Called when the jobs are completed.
        /// </summary>
        void JobCompleted();

        /// <summary>
        /// Called when the language has changed
        /// </summary>
        void LanguageChanged();

        /// <summary>
        /// Called before starting a job to verify the mode has the required data available
        /// </summary>
        /// <returns>
        /// true if all data is available, false otherwise
        /// </returns>
        bool CheckData();
    }

    /// <summary>
    /// Implements mode which install authentication key together with prototype certificate
    /// </summary>
    internal class CertificateAuth : IModeImplementation
    {
        /// <summary>
        /// Created once per instance. Because penKeyLoader keeps one static instance per mode, the
        /// control and its entered values stay across window openings.
        /// </summary>
        protected penKeyLoaderControl _control;

        /// <summary>
        /// CertiicateAuth construstor - creates pen keyloader control
        /// </summary>
        public CertificateAuth()
        {
            _control = new penKeyLoaderControl();
            // Sets the info text at construction, before any language change event has arrived.
            LanguageChanged();

        }

        #region IModeImplementation Members

        /// <summary>
        /// Changes mode info label.
        /// </summary>
        public void LanguageChanged()
        {
            _control.labelInfo.Text = penDirectorApp.LocalizationManager.GetString("IDS_NOTE_EKL_STRING");
        }

        /// <summary>
        /// CertificateAuth's implementation of CheckData
        /// </summary>
        /// <returns></returns>
        public bool CheckData()
        {
            bool success = false;
            // The control's own validation must pass before anything else is checked.
            if (_control.ValidateData())
            {
                // With no PUK code entered, the key is added through a settings form that is shown
                // invisibly and closed at once.
                if (_control.pukCode.Text == string.Empty)
                {
                    SettingsForm settings = new SettingsForm(this.GetKeyPair());
                    settings.SelectAddNewKey();
                    // Opacity 0 keeps the settings form from being seen while it is shown.
                    settings.Opacity = 0;
                    freeComboBox selectKeyCombo = settings.Controls.Find("pukComboBox", true)[0] as freeComboBox;
                    freeComboBox selectDomainCombo = settings.Controls.Find("domainNameBox", true)[0] as freeComboBox;
                    if (selectKeyCombo != null && selectDomainCombo != null)
                    {
                        // IndexOf returns -1 for a name that is not in the list, which leaves that
                        // combo without a selection.
                        selectDomainCombo.SelectedIndex = selectDomainCombo.Items.IndexOf(_control.certificate.domainName);
                        selectKeyCombo.SelectedIndex = selectKeyCombo.Items.IndexOf(_control.authentication.authKeyName);
                    }
                    settings.Show();
                    settings.Close();
                    // Only an OK result left by the settings form lets the job start; any other
                    // result returns false.
                    if (settings.DialogResult != DialogResult.OK)
                    {
                        return success;
                    }
                    else
                    {
                        // Reloads the control with the key pair so the job uses the key just
                        // added.
                        _control.loadAuthControl.UpdateLoadAuthControl(this.GetKeyPair());
                    }
                }
                // Reached only when validation passed and, if the PUK code was empty, the settings
                // step returned OK.
                success = true;
            }
            return success;
        }

        /// <summary>
        /// CertificateAuth's implementation of CreateJob
        /// </summary>
        /// <param name="pen">Pen to be processed</param>
        /// <param name="jobVisual">Job visualization interface - informs penKeyLoader form about the job status</param>
        /// <returns></returns>
        public penDirectorJob[] CreateJob(IPen pen, IJobVisual jobVisual)
        {
            return new penDirectorJob[] { new JobLoadPrototypeAuth(pen, _control.certificate, _control.authentication.authKeyName, jobVisual) };
        }

        /// <summary>
        /// CertificateAuth's implementation of Clear
        /// </summary>
        public void Clear()
        {
            _control.loadAuthControl.Clear();
        }

        /// <summary>
        /// Called when a pen was successfully processed.
        /// </summary>
        public void JobCompleted()
        {
            // The load-auth control is cleared after each successful pen, the same way Clear does
            // it.
            _control.loadAuthControl.Clear();
        }

        /// <summary>
        /// CertificateAuth's implementation of GetControl
        /// </summary>
        /// <returns>pen keyloader control</returns>
        public UserControl GetControls()
        {
            return this._control;
        }

        /// <summary>
        /// CertificateAuth's implementation of GetModeString
        /// </summary>
        /// <returns></returns>
        public string GetModeString()
        {
            return penDirectorApp.LocalizationManager.GetString("IDS_MODE2_TEXT");
        }

        /// <summary>
        /// CertificateAuth's implementation of GetModeInfo
        /// </summary>
        /// <returns></returns>
        public string GetModeInfo()
        {
            return penDirectorApp.LocalizationManager.GetString("IDS_NOTEPROTOTYPE_STRING");
        }

        #endregion
    }


    /// <summary>
    /// Implements mode which deletes certificate from pen
    /// </summary>
    internal class CertificateRemove : IModeImplementation
    {
        #region IModeImplementation Members

        /// <summary>
        /// Changes mode info label.
        /// </summary>
        public void LanguageChanged()
        {
        }

        /// <summary>
        /// CertificateRemove's implementation of CheckData
        /// </summary>
        /// <returns></returns>
        public bool CheckData()
        {
            return true;
        }

        /// <summary>
        /// CertificateRemove's implementation of CreateJob
        /// </summary>
        /// <param name="pen">Pen to be processed</param>
        /// <param name="jobVisual">Job visualization interface - informs penKeyLoader form about the job status</param>
        /// <returns></returns>
        public penDirectorJob[] CreateJob(IPen pen, IJobVisual jobVisual)
        {
            return new penDirectorJob[] { new ClearCertificateJob(pen, jobVisual) };
        }

        /// <summary>
        /// CertificateRemove's implementation of Clear
        /// </summary>
        public void Clear()
        {
        }

        /// <summary>
        /// Called when a pen was successfully processed.
        /// </summary>
        public void JobCompleted()
        {
        }

        /// <summary>
        /// CertificateRemove's implementation of GetControls
        /// </summary>
        /// <returns></returns>
        public UserControl GetControls()
        {
            return new UserControl() { Size = new System.Drawing.Size(0, 0) };
        }

        /// <summary>
        /// CertificateRemove's implementation of GetModeString
        /// </summary>
        /// <returns></returns>
        public string GetModeString()
        {
            return penDirectorApp.LocalizationManager.GetString("ID_MODE4_TEXT");
        }

        /// <summary>
        /// CertificateRemove's implementation of GetModeInfo
        /// </summary>
        /// <returns></returns>
        public string GetModeInfo()
        {
            return penDirectorApp.LocalizationManager.GetString("IDS_NOTEREMOVING_STRING");
        }
        #endregion
    }
}
