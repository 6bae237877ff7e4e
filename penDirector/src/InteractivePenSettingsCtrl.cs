/*
 * Shows an interactive pen's product name, connection status and stored stroke data size in a
 * WinForms panel, with a button that clears the stored data. The nested InteractivePenInfo holds
 * one ISInfo record and pushes its values into the panel's controls. Fields it cannot fill are
 * collected as "not available" controls and overwritten with a localized placeholder. A language
 * change relabels every caption and reapplies the status and placeholder text. The Clear click
 * handler is attached in BindControls and detached in UnbindControls, so each bind should be
 * paired with one unbind.
 */
namespace penDirector
{
    using Evmetix.LocalizationLibrary;
    using penDirectorLogic;
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Drawing;
    using System.Text;
    using System.Windows.Forms;

    public class InteractivePenSettingsCtrl : UserControl, IPenSettingsLayout
    {
        
        private LanguageManager _localizationManager;
        /// <summary>
        /// Starts as true, so the constructor's language pass shows the connected text until
        /// StateConnected reports otherwise.
        /// </summary>
        private bool _penStatusValueConnected = true;
        /// <summary>
        /// Controls whose value was missing on the last update; UpdateNACtrls writes the localized
        /// IDS_NA text into each of them.
        /// </summary>
        private List<Control> _naControls;
        private IContainer components = null;
        private GroupBox interactivePenInfoGroupBox;
        private Label productNameLabel;
        private Label productNameValue;
        private GroupBox penDataGroupBox;
        private Button buttonClear;
        private Label dataSizeValue;
        private Label dataSizeLabel;
        private Label penStatusLabel;
        private Label penStatusValue;
        
        /// <summary>
        /// Adapter between one ISInfo record and this panel; it reads pen state through
        /// penDirectorApp.ISManager using the record's penSerial.
        /// </summary>
        public class InteractivePenInfo : PenSettingsInfo
        {
            private InteractivePenSettingsCtrl _bindedUserCtrl;
            private ISInfo _penInfo;

            public InteractivePenInfo(ISInfo penInfo, InteractivePenSettingsCtrl userCtrl, PenSettingsTab settingsTab)
                : base(settingsTab)
            {
                _bindedUserCtrl = userCtrl;
                _penInfo = penInfo;
            }

            public override void UpdateInfo()
            {
                // Reset the list before filling values, otherwise a control flagged on an earlier
                // update would be overwritten with the placeholder even after it received a real
                // value.
                _bindedUserCtrl.ClearNACtrls();

                SetTextToControl(_bindedUserCtrl.productNameValue, _penInfo.productName);

                // Must run after every SetTextToControl call so that all controls flagged in this
                // pass get the placeholder.
                _bindedUserCtrl.UpdateNACtrls();

                UpdateMemoryInfo();
                UpdateSpecificInfo();
            }

            public override bool InfoChanged(object newInfo)
            {
                ISInfo ipInfo = (ISInfo)newInfo;
                // A change is detected only through ISInfo's != operator; when it reports a
                // change, the stored record is replaced and the caller gets true.
                bool isChanged = ipInfo != _penInfo;
                if (isChanged)
                    _penInfo = ipInfo;
                return isChanged;
            }

            private void SetTextToControl(Control ctrl, string text)
            {
                // Only null counts as missing; an empty string is still written to the control as
                // is.
                if (text == null)
                    _bindedUserCtrl.AddNACtrl(ctrl);
                else
                    ctrl.Text = text;
            }

            private void SetTextToControl(Control ctrl, int text)
            {
                // Zero counts as missing, so 0 shows the placeholder while 5 shows "5".
                if (text == 0)
                    _bindedUserCtrl.AddNACtrl(ctrl);
                else
                    ctrl.Text = text.ToString();
            }     

            /// <summary>
            /// The panel has no editable fields, so it never reports changes and SaveInfo has
            /// nothing to write.
            /// </summary>
            public override bool IsModified()
            {
                return false;
            }

            public override void SaveInfo()
            {
                return;
            }

            public override void UpdateMemoryInfo()
            {
                int dataSize = penDirectorApp.ISManager.GetStrokesSize(_penInfo.penSerial);
                // For example, 1024 shows "1024" followed by the localized unit and enables Clear,
                // while 0 disables Clear.
                _bindedUserCtrl.buttonClear.Enabled = (dataSize != 0);
                _bindedUserCtrl.dataSizeValue.Text = dataSize.ToString() + " " + penDirectorApp.LocalizationManager.GetString("ID_LOCAL_STROKES_BYTES");
            }

            public override void UpdateSpecificInfo()
            {
                // The setter refreshes the label only when the connection state flips.
                _bindedUserCtrl.StateConnected = penDirectorApp.ISManager.IsPenConnected(_penInfo.penSerial);
            }

            public override string GetPenSerial()
            {
                return _penInfo.penSerial;
            }

            public override string GetPenTitle()
            {
                // The title is just the pen serial.
                StringBuilder sb = new StringBuilder();
                sb.Append(_penInfo.penSerial);
                return sb.ToString();
            }

            /// <summary>
            /// The sheet argument is ignored; binding only wires the Clear button.
            /// </summary>
            public override void BindUserControls(IPagesSheet sheet)
            {
                BindControls();
            }

            public override void UnbindUserControls()
            {
                UnbindControls();
            }

            public override void BindControls()
            {
                // Each call adds another subscription. UnbindControls can remove it because
                // delegates built from the same method and target compare equal.
                _bindedUserCtrl.buttonClear.Click += new System.EventHandler(buttonClear_Click);
            }

            public override void UnbindControls()
            {
                _bindedUserCtrl.buttonClear.Click -= new System.EventHandler(buttonClear_Click);
            }

            private void buttonClear_Click(object sender, EventArgs e)
            {
                penDirectorApp.ISManager.ClearPen(_penInfo.penSerial);
            }

            public override IPenSettingsLayout GetBindedCtrl()
            {
                return _bindedUserCtrl;
            }

            public override void DisableDataChange()
            {
                // This lasts only until the next UpdateMemoryInfo, which re-enables Clear whenever
                // stored data is nonzero.
                _bindedUserCtrl.buttonClear.Enabled = false;
            }

        }

        public InteractivePenSettingsCtrl()
        {
            _naControls = new List<Control>();
            // A LanguageException from this setup is only shown in a message box. The control is
            // still created, but captions may stay at their designer defaults.
            try
            {
                this.InitializeComponent();
                _localizationManager = penDirectorApp.LocalizationManager;
                _localizationManager.ChangeLanguage += new ChangeLanguageEvent(localizationManager_ChangeLanguage);
                // Apply the current language once now; later changes arrive through the event.
                localizationManager_ChangeLanguage();
            }
            catch (LanguageException ex)
            {
                MessageBox.Show(ex.Message);
            }
        }

        public void AddNACtrl(Control naCtrl)
        {
            _naControls.Add(naCtrl);
        }

        public void ClearNACtrls()
        {
            _naControls.Clear();
        }

        public void UpdateNACtrls()
        {
            foreach (Control naCtrl in _naControls)
                naCtrl.Text = _localizationManager.GetString("IDS_NA");
        }

        /// <summary>
        /// Write-only property, so the label is rewritten only when the value differs from the
        /// stored state.
        /// </summary>
        public bool StateConnected
        {
            set
            {
                if (_penStatusValueConnected != value)
                {
                    _penStatusValueConnected = value;
                    UpdateStatusValue();
                }
            }
        }

        private void UpdateStatusValue()
        {
            // The resource keys are used exactly as spelled.
            string statusKey = _penStatusValueConnected ? "ID_INTERACTIVE_PEN_CONNECTED" : "ID_INTERACTIVE_PEN_DISCCONNECTED";
            penStatusValue.Text = penDirectorApp.LocalizationManager.GetString(statusKey);
        }

        private void localizationManager_ChangeLanguage()
        {
            interactivePenInfoGroupBox.Text = _localizationManager.GetString("IDS_PEN_STATUS");
            penStatusLabel.Text = _localizationManager.GetString("ID_PEN_DATA_TRANSFER_STATUS_TITLE");
            productNameLabel.Text = _localizationManager.GetString("ID_INTERACTIVE_PRODUCT_NAME");

            penDataGroupBox.Text = _localizationManager.GetString("ID_LOCAL_STROKES_GROUP_NAME");
            dataSizeLabel.Text = _localizationManager.GetString("ID_LOCAL_STROKES_SIZE");
            buttonClear.Text = _localizationManager.GetString("ID_LOCAL_STROKES_CLEAR");

            // Status text and placeholders are localized as well, so they must be rewritten after
            // a language switch.
            UpdateStatusValue();
            UpdateNACtrls();
        }
    

        /// <summary>
        /// The panel itself serves as the layout returned to the settings host.
        /// </summary>
        public UserControl GetAdditionalLayout()
        {
            return this;
        }

        protected override void Dispose(bool disposing)
        {
            // Disposes only the designer's component container; the child controls are disposed by
            // the base class.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.interactivePenInfoGroupBox = new System.Windows.Forms.GroupBox();
            this.penStatusValue = new System.Windows.Forms.Label();
            this.penStatusLabel = new System.Windows.Forms.Label();
            this.productNameValue = new System.Windows.Forms.Label();
            this.productNameLabel = new System.Windows.Forms.Label();
            this.penDataGroupBox = new System.Windows.Forms.GroupBox();
            this.buttonClear = new System.Windows.Forms.Button();
            this.dataSizeValue = new System.Windows.Forms.Label();
            this.dataSizeLabel = new System.Windows.Forms.Label();
            this.interactivePenInfoGroupBox.SuspendLayout();
            this.penDataGroupBox.SuspendLayout();
            this.SuspendLayout();
            // 
            // interactivePenInfoGroupBox
            // 
            this.interactivePenInfoGroupBox.Controls.Add(this.penStatusValue);
            this.interactivePenInfoGroupBox.Controls.Add(this.penStatusLabel);
            this.interactivePenInfoGroupBox.Controls.Add(this.productNameValue);
            this.interactivePenInfoGroupBox.Controls.Add(this.productNameLabel);
            this.interactivePenInfoGroupBox.Location = new System.Drawing.Point(3, 3);
            this.interactivePenInfoGroupBox.Name = "interactivePenInfoGroupBox";
            this.interactivePenInfoGroupBox.Size = new System.Drawing.Size(364, 74);
            this.interactivePenInfoGroupBox.TabIndex = 0;
            this.interactivePenInfoGroupBox.TabStop = false;
            this.interactivePenInfoGroupBox.Text = "Interactive pen information";
            // 
            // penStatusValue
            // 
            this.penStatusValue.AutoSize = true;
            this.penStatusValue.Location = new System.Drawing.Point(187, 25);
            this.penStatusValue.Name = "penStatusValue";
            this.penStatusValue.Size = new System.Drawing.Size(82, 13);
            this.penStatusValue.TabIndex = 14;
            this.penStatusValue.Text = "penStatusValue";
            // 
            // penStatusLabel
            // 
            this.penStatusLabel.AutoSize = true;
            this.penStatusLabel.Location = new System.Drawing.Point(6, 25);
            this.penStatusLabel.Name = "penStatusLabel";
            this.penStatusLabel.Size = new System.Drawing.Size(57, 13);
            this.penStatusLabel.TabIndex = 13;
            this.penStatusLabel.Text = "Pen status";
            // 
            // productNameValue
            // 
            this.productNameValue.AutoSize = true;
            this.productNameValue.Location = new System.Drawing.Point(187, 48);
            this.productNameValue.Name = "productNameValue";
            this.productNameValue.Size = new System.Drawing.Size(98, 13);
            this.productNameValue.TabIndex = 1;
            this.productNameValue.Text = "productNameValue";
            // 
            // productNameLabel
            // 
            this.productNameLabel.AutoSize = true;
            this.productNameLabel.Location = new System.Drawing.Point(6, 48);
            this.productNameLabel.Name = "productNameLabel";
            this.productNameLabel.Size = new System.Drawing.Size(73, 13);
            this.productNameLabel.TabIndex = 0;
            this.productNameLabel.Text = "Product name";
            // 
            // penDataGroupBox
            // 
            this.penDataGroupBox.Controls.Add(this.buttonClear);
            this.penDataGroupBox.Controls.Add(this.dataSizeValue);
            this.penDataGroupBox.Controls.Add(this.dataSizeLabel);
            this.penDataGroupBox.Location = new System.Drawing.Point(3, 80);
            this.penDataGroupBox.Name = "penDataGroupBox";
            this.penDataGroupBox.Size = new System.Drawing.Size(364, 90);
            this.penDataGroupBox.TabIndex = 1;
            this.penDataGroupBox.TabStop = false;
            this.penDataGroupBox.Text = "Pen Data";
            // 
            // buttonClear
            // 
            this.buttonClear.Location = new System.Drawing.Point(277, 52);
            this.buttonClear.Name = "buttonClear";
            this.buttonClear.Size = new System.Drawing.Size(75, 23);
            this.buttonClear.TabIndex = 2;
            this.buttonClear.Text = "Clear";
            this.buttonClear.UseVisualStyleBackColor = true;
            // 
            // dataSizeValue
            // 
            this.dataSizeValue.AutoSize = true;
            this.dataSizeValue.Location = new System.Drawing.Point(187, 27);
            this.dataSizeValue.Name = "dataSizeValue";
            this.dataSizeValue.Size = new System.Drawing.Size(75, 13);
            this.dataSizeValue.TabIndex = 1;
            this.dataSizeValue.Text = "dataSizeValue";
            // 
            // dataSizeLabel
            // 
            this.dataSizeLabel.AutoSize = true;
            this.dataSizeLabel.Location = new System.Drawing.Point(6, 27);
            this.dataSizeLabel.Name = "dataSizeLabel";
            this.dataSizeLabel.Size = new System.Drawing.Size(85, 13);
            this.dataSizeLabel.TabIndex = 0;
            this.dataSizeLabel.Text = "Data size (bytes)";
            // 
            // InteractivePenSettingsCtrl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.penDataGroupBox);
            this.Controls.Add(this.interactivePenInfoGroupBox);
            this.Name = "InteractivePenSettingsCtrl";
            this.Size = new System.Drawing.Size(370, 185);
            this.interactivePenInfoGroupBox.ResumeLayout(false);
            this.interactivePenInfoGroupBox.PerformLayout();
            this.penDataGroupBox.ResumeLayout(false);
            this.penDataGroupBox.PerformLayout();
            this.ResumeLayout(false);

        }
    }
}
