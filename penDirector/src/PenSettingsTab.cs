/*
 * Lists the pens currently available, both those PenManager reports as docked and the interactive
 * pens from ISManager, in a combo box, and shows the settings control of the selected pen in
 * penInfoPanel. Each combo item wraps one PenSettingsInfo. Selecting an item unbinds the previous
 * info, puts the new info's layout into the panel, binds it and refreshes it. InitializeData must
 * run once the tab sits in a form: it fills the combo and subscribes to pen events, and the form's
 * FormClosing later removes those subscriptions. Pen event handlers add, remove or refresh items,
 * matching by pen reference or serial, and only the selected info is ever saved.
 */
using System;
using System.Windows.Forms;
using penDirector.Properties;
using penDirectorLogic;
using CommonLogging;
using Evmetix.LocalizationLibrary;
using Evmetix.Live.PenAccess.Client;
using Evmetix.Live.PenAccess.Common;
using PenManager = penDirectorLogic.PenManager;


namespace penDirector
{
    public partial class PenSettingsTab
        : UserControl, ISheetPage
    {
        /// <summary>
        /// Kept in fields so that Unsubscribe removes the same handler instances that
        /// InitializeData attached.
        /// </summary>
        private PenConnectHandler ConnectHandler;
        private PenDisconnectHandler DisconnectHandler;
        private MalfunctionedPenConnectedHandler MalfunctionedConnectedHandler;
        private FormClosingEventHandler FormClosingHandler;
        private LanguageManager _localizationManager;
        private IPagesSheet pagesOwner;
        /// <summary>
        /// Settings info of the selected combo item, or null when nothing is selected or the last
        /// pen was removed. Most refresh handlers act only when an event's serial equals this
        /// info's serial.
        /// </summary>
        private PenSettingsInfo _currentPenSettingsInfo = null;
        /// <summary>
        /// One control per pen family, built once in the constructor and passed to every settings
        /// info of that family. Pens of the same family therefore share one control, and binding
        /// decides which pen it shows.
        /// </summary>
        private UsbPenSettingsCtrl usbPenCtrl;
        private InteractivePenSettingsCtrl intPenCtrl;
        private LivePen2SettingsCtrl livePen2Ctrl;
        private TigerPenSettingsCtrl tigerPenCtrl;
        private LivescribePenSettingsCtrl livescribePenCtrl;

        /// <summary>
        /// Set only while InitializeData makes its first selection. The selection handler then
        /// binds the panel but skips UpdateInfo, and ActivePage refreshes afterwards if this tab is
        /// showing.
        /// </summary>
        bool _freezUpdate = false;

        public PenSettingsTab()
        {
            try
            {
                // Must run before the language handler, because that handler writes to
                // lblCurrentPen.
                InitializeComponent();

                _localizationManager = penDirectorApp.LocalizationManager;
                _localizationManager.ChangeLanguage += 
                    localizationManager_ChangeLanguage;
                // Called once directly so the label gets its text now instead of waiting for a
                // language change.
                localizationManager_ChangeLanguage();
            }
            catch (LanguageException lex)
            {
                // A localization failure is only reported. Construction then goes on, so the
                // settings controls below are still created.
                System.Windows.Forms.MessageBox.Show(lex.Message);
            }

            // Created outside the try so they exist even when localization fails.
            // AddAppropriatePen and UpdateCombo pass them into every settings info they build.
            usbPenCtrl = new UsbPenSettingsCtrl();
            intPenCtrl = new InteractivePenSettingsCtrl();
            livePen2Ctrl = new LivePen2SettingsCtrl();
            tigerPenCtrl = new TigerPenSettingsCtrl();
            livescribePenCtrl = new LivescribePenSettingsCtrl();
        }

        /// <summary>
        /// The warning label is refreshed from the selected pen's ErrorMessage. Without a selection
        /// it keeps its previous text.
        /// </summary>
        private void localizationManager_ChangeLanguage()
        {
            lblCurrentPen.Text = _localizationManager.GetString("ID_PENSETTINGS_CURRENT_PEN");
            if (_currentPenSettingsInfo != null)
            {
                lblWarning.Text = _currentPenSettingsInfo.ErrorMessage;
            }
            
        }

        #region ISheetPage implementation
        /// <summary>
        /// Always returns true. Failures inside the try are shown or logged, and the initial
        /// selection below still happens.
        /// </summary>
        public bool InitializeData(IPagesSheet pagesOwner)
        {
            this.pagesOwner = pagesOwner;
            this.ConnectHandler = new PenConnectHandler(PenConnectedHandler);
            this.DisconnectHandler = new PenDisconnectHandler(PenDisconnectedHandler);
            this.MalfunctionedConnectedHandler = new MalfunctionedPenConnectedHandler(MalfunctionedPenConnectedHandler);
            try
            {
                // The combo is filled before any subscription. If filling throws, every
                // subscription below is skipped, FormClosing included, so Unsubscribe is never
                // wired.
                UpdateCombo();
                PenManager.PenConnected += this.ConnectHandler;
                PenManager.PenDisconnected += this.DisconnectHandler;
                PenManager.MalfunctionedPenConnected += this.MalfunctionedConnectedHandler;
                this.FormClosingHandler = new FormClosingEventHandler(ParentForm_FormClosing);
                // Needs ParentForm to be non-null, so this page must already be placed in its
                // form. The FormClosing handler is what detaches all the pen events.
                this.ParentForm.FormClosing +=
                    this.FormClosingHandler;

                penDirectorApp.ISManager.PenStateChanged +=
                    OnInteractiveStrokesUpdated;
                penDirectorApp.ISManager.PenConnected +=
                    OnInteractivePenConnected;
                penDirectorApp.ISManager.PenDisconnected +=
                    OnInteractivePenDisconnected;
                penDirectorApp.ISManager.PenRemoved +=
                    OnInteractiveStrokesRemoved;
            }
            catch (PenException exp)
            {
                MessageBox.Show(exp.Message);
            }
            catch (Exception exp)
            {
                FileLoggerImpl.Instance.error("Error when initializing data", exp);
            }

            // With _freezUpdate set, selecting index 0 binds the first pen's control without
            // refreshing it. With an empty list the panel is cleared instead. UpdateCombo cleared
            // the items first, so index 0 is a real change and the selection handler fires.
            this._freezUpdate = true;
            if (cmbCurrentPen.Items.Count != 0)
                cmbCurrentPen.SelectedIndex = 0;
            else
            {
                cmbCurrentPen.SelectedItem = null;
                penInfoPanel.Controls.Clear();
            }

            this._freezUpdate = false;
            // The first pen's panel is filled here when its tab is shown.
            ActivePage(pagesOwner);

            return true;
        }

        /// <summary>
        /// Returns the resource key of the tab title, not translated text.
        /// </summary>
        public string GetName()
        {
            return "ID_PENSETTINGS_TITLE";
        }

        public UserControl GetLayoutControl()
        {
            return this;
        }

        public bool VerifyData()
        {
            return true;
        }

        /// <summary>
        /// Returns true when there is nothing to save. When no pen at all is docked it also returns
        /// true without saving. A SaveInfo failure is logged and reported as false. The docked
        /// check looks at any docked pen, not specifically at the selected one.
        /// </summary>
        public bool ApplyData()
        {
            if (this._currentPenSettingsInfo == null || !this._currentPenSettingsInfo.IsModified())
            {
                return true;
            }

            try
            {
                if (!PenManager.Instance.IsAnyPenDocked())
                    return true;

                this._currentPenSettingsInfo.SaveInfo();
            }
            catch (Exception exp)
            {
                FileLoggerImpl.Instance.error("Failed to get pen information", exp);
                return false;
            }

            return true;
        }

        /// <summary>
        /// Only the selected item's info is checked.
        /// </summary>
        public bool IsModified()
        {
            return this._currentPenSettingsInfo != null && this._currentPenSettingsInfo.IsModified();
        }
        #endregion

        #region User controls
        /// <summary>
        /// Update combobox items
        /// </summary>
        public void UpdateComboItems()
        {
            // The drop-down is closed before its item list is changed.
            cmbCurrentPen.DroppedDown = false;
            cmbCurrentPen.SuspendLayout();
            object oldSelectedItem = cmbCurrentPen.SelectedItem;
            // Removing and reinserting each item at the same index makes the combo read each pen
            // title again, for instance after an unlock changes it. Removing the selected item can
            // drop the selection, so the selection saved above is put back afterwards.
            // The handler is detached while items are moved: on Mono removing the selected item reports
            // a passing "no selection", which would rebind the panel and refresh it again without end.
            cmbCurrentPen.SelectedIndexChanged -= cmbCurrentPen_SelectedIndexChanged;
            // Each pass keeps both order and count. For example, with [A,B,C] and i=1, B is
            // removed to give [A,C] and reinserted at 1 to give [A,B,C] again. Remove finds B by
            // reference, because PenComboBoxItem does not override Equals.
            for (int i = 0; i < cmbCurrentPen.Items.Count; ++i)
            {
                object item = cmbCurrentPen.Items[i];
                cmbCurrentPen.Items.Remove(cmbCurrentPen.Items[i]);
                cmbCurrentPen.Items.Insert(i, item);
            }
            cmbCurrentPen.SelectedIndexChanged += cmbCurrentPen_SelectedIndexChanged;
            // With no earlier selection and a non-empty list, the first item is selected. The
            // handler is attached again by then, so this binds the first pen's panel.
            if (oldSelectedItem != null)
            {
                cmbCurrentPen.SelectedItem = oldSelectedItem;
            }
            else if (cmbCurrentPen.Items.Count > 0 && cmbCurrentPen.SelectedItem == null)
            {
                cmbCurrentPen.SelectedIndex = 0;
            }
            cmbCurrentPen.ResumeLayout();
        }
        #endregion

        #region ISheetPage members
        public void Cancel() { }

        /// <summary>
        /// Always returns null, whatever the event, and ignores a null args.
        /// </summary>
        public object Notify(object sender, SheetPageNotifyArgs args)
        {
            if (args != null)
            {
                switch (args.Event)
                {
                    case SheetPageNotifyArgs.SheetPageEvent.SheetPageNotifyShowPen:
                        // Data is cast to IPen. When a combo item matches, selecting it binds that
                        // pen's panel through the selection handler.
                        IPen pen = (IPen)(args.Data);
                        SetPenSelected(pen);
                        break;
                    case SheetPageNotifyArgs.SheetPageEvent.SheetPageNotify:
                        // Data is read as a pen serial string. Memory info is refreshed only when
                        // a pen is selected and its serial matches. Errors are logged and not
                        // passed on.
                        if (cmbCurrentPen.SelectedItem is PenComboBoxItem)
                        {
                            try
                            {
                                string penSerial = (string)args.Data;
                                if (this._currentPenSettingsInfo != null && 
                                    this._currentPenSettingsInfo.GetPenSerial() == penSerial)
                                {
                                    this._currentPenSettingsInfo.UpdateMemoryInfo();
                                }
                            }
                            catch (Exception ex)
                            {
                                FileLoggerImpl.Instance.error("Failed to update memory info for pen.", ex);
                            }
                        }
                        break;
                    case SheetPageNotifyArgs.SheetPageEvent.SheetPageDestroy:
                        // Only the language handler is removed here. Pen events are detached by
                        // Unsubscribe when the form closes.
                        this._localizationManager.ChangeLanguage -=
                            new ChangeLanguageEvent(localizationManager_ChangeLanguage);
                        break;
                    case SheetPageNotifyArgs.SheetPageEvent.SheetPageUnlocked:
                        // After an unlock the selected pen's info is reloaded. The combo titles
                        // are then reread so the list shows the unlocked pen's new title.
                        string unlocked = (string)args.Data;
                        if (this._currentPenSettingsInfo != null && 
                            this._currentPenSettingsInfo.GetPenSerial() == unlocked)
                        {
                            // Reset the pen info
                            this._currentPenSettingsInfo.UpdateInfo();
                            UpdateComboItems();
                        }
                        break;
                    default:
                        break;

                }
            }


            return null;
        }

        /// <summary>
        /// Does nothing unless this tab is the selected page. The selected info is reloaded from
        /// the pen only when it has no unsaved edits, so pending changes are not overwritten.
        /// </summary>
        public void ActivePage(IPagesSheet pageSheet)
        {
            if (pageSheet.SelectedPage != this)
                return;

            if (this._currentPenSettingsInfo != null &&
                !this._currentPenSettingsInfo.IsModified())
            {
                this._currentPenSettingsInfo.UpdateInfo();
            }
        }
        #endregion

        public void SetPenSelected(IPen pen)
        {
            // Every combo item is assumed to be a PenComboBoxItem. If no serial matches the pen ID,
            // the selection stays unchanged.
            foreach (PenComboBoxItem item in cmbCurrentPen.Items)
            {
                // The first serial equal to pen.GetId() wins. Selecting a different item fires the
                // selection handler, which binds that pen.
                if (item._penInfo.GetPenSerial() == pen.GetId())
                {
                    cmbCurrentPen.SelectedItem = item;
                    break;
                }
            }
        }

        /// <summary>
        /// Add the settings item that matches the type of the pen to the combo
        /// </summary>
        private void AddAppropriatePen(IPen pen)
        {
            try
            {
                // Several pen families share LivePen2Info with the one livePen2Ctrl, Teachy uses
                // TigerPenInfo, and USB and Livescribe have their own info types. A type not
                // listed falls to default, so that pen never appears in the combo.
                PenType ptype = pen.GetPenType();
                System.Console.WriteLine("Pen Type = {0}", ptype.ToString());
                switch (ptype)
                {
                    case PenType.USB:
                        cmbCurrentPen.Items.Add(new PenComboBoxItem(new UsbPenSettingsCtrl.UsbPenInfo(pen, this.usbPenCtrl, this)));
                        break;
                    case PenType.Tiger:
                    case PenType.Tiger_Pro:
                    case PenType.LivePen2:
                    case PenType.LivePen3:
                    case PenType.LivePenPro:
                    case PenType.LivePen_Live:
                    case PenType.LivePen_Studio:
                    case PenType.Panda:
                    case PenType.Sitka:
                        cmbCurrentPen.Items.Add(new PenComboBoxItem(new LivePen2SettingsCtrl.LivePen2Info(pen, this.livePen2Ctrl, this)));
                        break;
                    case PenType.ILP:
                        cmbCurrentPen.Items.Add(new PenComboBoxItem(new LivePen2SettingsCtrl.LivePen2Info(pen, this.livePen2Ctrl, this)));
                        break;
                    case PenType.Teachy:
                        cmbCurrentPen.Items.Add(new PenComboBoxItem(new TigerPenSettingsCtrl.TigerPenInfo(pen, this.tigerPenCtrl, this)));
                        break;
                    case PenType.Livescribe:
                        cmbCurrentPen.Items.Add(new PenComboBoxItem(new LivescribePenSettingsCtrl.LivescribePenInfo(pen, this.livescribePenCtrl, this)));
                        break;
                    default:
                        break;
                }

            }
            catch (Exception exp)
            {
                // Logged and swallowed, so UpdateCombo goes on with the next docked pen.
                FileLoggerImpl.Instance.error("Error when updating usb list", exp);
            }
        }

        private void UpdateCombo()
        {
            // Clearing also drops the selection. DisplayMember names GetText, and ToString returns
            // the same pen title, so the list shows titles.
            cmbCurrentPen.Items.Clear();
            cmbCurrentPen.DisplayMember = "GetText";
            foreach (IPen pen in PenManager.Instance.GetDockedPens())
            {
                AddAppropriatePen(pen);
			}

            // Docked pens come first and interactive pens after them. A null result leaves only
            // the docked pens listed.
            ISInfo[] isPens = penDirectorApp.ISManager.getAllPensFullInfo();

            if (isPens == null)
                return;

            foreach (ISInfo pen in isPens)
            {
                cmbCurrentPen.Items.Add(new PenComboBoxItem(new InteractivePenSettingsCtrl.InteractivePenInfo(pen, intPenCtrl, this)));
            }
        }

        private string GetPenOwner(IPen pen)
        {

            string owner = "";
            IPenSecurity pSecurity = pen as IPenSecurity;
            // Get the current owner

            if (pSecurity == null || !pSecurity.IsLocked())
            {
                IPenProperties pProp = pen as IPenProperties;
                if (pProp != null)
                {
                    owner = (pProp.GetProperty(PropertyID.Owner) as string).Replace(',', ' ');
                }
            }

            return owner;
        }

        /// <summary>
        /// Only the first pen added to an empty list is selected automatically. Otherwise the old
        /// index is restored only if the selection was lost. If the pen's type is not listed, the
        /// count stays the same.
        /// </summary>
        private void AddPenToList(IPen pen)
        {
            // Remember the selection so that adding a pen does not result in us showing another pen
            int oldselindex = cmbCurrentPen.SelectedIndex;
            try
            {
                cmbCurrentPen.DroppedDown = false;
                AddAppropriatePen(pen);
                if (cmbCurrentPen.Items.Count == 1)
                {
                    oldselindex = 0;
                    cmbCurrentPen.SelectedIndex = 0;
                }
            }
            catch (Exception exp)
            {
                FileLoggerImpl.Instance.error("Failed to get pen information", exp);
            }
            if (cmbCurrentPen.Items.Count > 0)
            {
                if (cmbCurrentPen.SelectedIndex == -1) //If no row is selected
                {
                    FileLoggerImpl.Instance.info("Setting selected index to" + oldselindex);
                    // For example, oldselindex -1 with three items gives index 0, and oldselindex
                    // 2 gives index 2.
                    cmbCurrentPen.SelectedIndex = oldselindex == -1 ? 0 : oldselindex;
                }
            }
        }

        private void PenConnectedHandler(IPen pen)
        {
            // The combo change runs through InvokeOnOtherThreadIfRequired, like every pen event
            // handler in this class.
            this.InvokeOnOtherThreadIfRequired(new MethodInvoker(delegate()
            {
                AddPenToList(pen);
            }));
        }

        private void MalfunctionedPenConnectedHandler(IPen pen)
        {
            // A malfunctioning pen is listed exactly like a normal one. Its info can then report
            // error mode, which shows the warning bar when the pen is selected.
            this.InvokeOnOtherThreadIfRequired(new MethodInvoker(delegate()
            {
                AddPenToList(pen);
            }));
        }

        private void PenDisconnectedHandler(IPen pen)
        {
            // Matching is by IPen reference through PafPenSettingsInfo.Pen, so interactive items
            // never match here.
            this.InvokeOnOtherThreadIfRequired(new MethodInvoker(delegate()
            {
                PenComboBoxItem itemToRemove = GetComboItem(pen);
                if (itemToRemove != null)
                {
                    RemovePenFormComboBox(itemToRemove);
                }
            }));
        }

        private void OnInteractivePenConnected(string penSerial, ISInfo penInfo, bool addedToList)
        {
            this.InvokeOnOtherThreadIfRequired(new MethodInvoker(delegate()
            {
                // addedToList false means the pen is already listed. In that case it is only
                // refreshed below.
                if (addedToList)
                {
                    cmbCurrentPen.Items.Add(new PenComboBoxItem(new InteractivePenSettingsCtrl.InteractivePenInfo(penInfo, intPenCtrl, this)));

                    if (cmbCurrentPen.Items.Count == 1)
                    {
                        cmbCurrentPen.SelectedIndex = 0;
                    }
                }

                // If the pen connected with the same serial as the current (and does now, possibly, have new info such as fonts)
                // we need to alert the displayed pens and reset
                if (_currentPenSettingsInfo != null && _currentPenSettingsInfo.GetPenSerial() == penSerial)
                {
                    // When the selected pen connects again, its specific info is always refreshed.
                    // A full UpdateInfo runs only when InfoChanged reports a difference from
                    // penInfo.
                    _currentPenSettingsInfo.UpdateSpecificInfo();
                    if (_currentPenSettingsInfo.InfoChanged(penInfo))
                    {
                        this._currentPenSettingsInfo.UpdateInfo();
                    }
                }
            }));
        }

        private void OnInteractivePenDisconnected(string penSerial)
        {
            // The item stays in the combo and only the selected pen's specific info is refreshed.
            // Items are removed through PenRemoved, which calls OnInteractiveStrokesRemoved.
            this.InvokeOnOtherThreadIfRequired(new MethodInvoker(delegate()
            {
                if (_currentPenSettingsInfo != null && 
                    _currentPenSettingsInfo.GetPenSerial() == penSerial)
                {
                    _currentPenSettingsInfo.UpdateSpecificInfo();
                }
            }));
        }

        private void OnInteractiveStrokesUpdated(string penSerial)
        {
            // Attached to PenStateChanged. Memory info is refreshed only when the changed pen is
            // the selected one.
            this.InvokeOnOtherThreadIfRequired(new MethodInvoker(delegate()
            {
                if (_currentPenSettingsInfo != null && _currentPenSettingsInfo.GetPenSerial() == penSerial)
                {
                    _currentPenSettingsInfo.UpdateMemoryInfo();
                }
            }));
        }

        private void OnInteractiveStrokesAdded(ISInfo penInfo)
        {
            this.InvokeOnOtherThreadIfRequired(new MethodInvoker(delegate()
            {
                cmbCurrentPen.DroppedDown = false;
                cmbCurrentPen.Items.Add(new PenComboBoxItem(new InteractivePenSettingsCtrl.InteractivePenInfo(penInfo, intPenCtrl, this)));
                if (cmbCurrentPen.Items.Count == 1)
                {
                    cmbCurrentPen.SelectedIndex = 0;
                }
            }));
        }

        private void OnInteractiveStrokesRemoved(string penSerial)
        {
            this.InvokeOnOtherThreadIfRequired(new MethodInvoker(delegate()
            {
                // Matching is by serial, so any info type can match, and the first item with that
                // serial is removed.
                PenComboBoxItem itemToRemove = GetComboItem(penSerial);
                if (itemToRemove != null)
                {
                    RemovePenFormComboBox(itemToRemove);
                }
            }));
        }

        private void positionPenSettingsInfo(bool displayWarning,string warning="")
        {
            // Layout is suspended while the bar is reset to hidden and then possibly shown, so the
            // docked panels are rearranged once at ResumeLayout.
            this.SuspendLayout();
            
            this.lblWarning.Visible = false;
            this.warningPicBox.Visible = false;
            warningPanel.Height = 1;
            warningPanel.Visible = false;
            if (displayWarning)
            {
                

                // The warning bar takes panelTop's height (41 in the designer). warningPanel is
                // docked above panelTop, so showing it pushes the pen panel down.
                int height = this.panelTop.Size.Height ;
                warningPanel.Visible = true;
                warningPanel.Height = height;

                this.lblWarning.Visible = true;
                this.warningPicBox.Visible = true;

                this.lblWarning.Text = warning;
            }

            this.ResumeLayout();
        }

        /// <summary>
        /// Selecting the info that is already current does nothing. Clearing the selection unbinds
        /// and releases the current info but leaves the panel's controls in place.
        /// </summary>
        private void cmbCurrentPen_SelectedIndexChanged(object sender, EventArgs e)
        {
            PenComboBoxItem selItem = cmbCurrentPen.SelectedItem as PenComboBoxItem;
            if (selItem != null)
            {
                if (selItem._penInfo != this._currentPenSettingsInfo)
                {
                    if (this._currentPenSettingsInfo != null)
                    {
                        this._currentPenSettingsInfo.UnbindUserControls();
                    }

                    this._currentPenSettingsInfo = selItem._penInfo;
                    if (this._currentPenSettingsInfo != null)
                    {
                        this.penInfoPanel.Controls.Clear();
                        // Pens of the same family share one control, so switching between two of
                        // them clears and adds back the same layout. BindUserControls then ties it
                        // to the new info.
                        this.penInfoPanel.Controls.Add(this._currentPenSettingsInfo.GetBindedCtrl().GetAdditionalLayout());
                        this._currentPenSettingsInfo.BindUserControls(this.pagesOwner);
                        if (!this._freezUpdate)
                        {
                            this._currentPenSettingsInfo.UpdateInfo();
                        }

                        // The warning bar is shown or hidden from the new pen's error state each
                        // time the selection changes.
                        positionPenSettingsInfo(this._currentPenSettingsInfo.IsInErrorMode(),this._currentPenSettingsInfo.ErrorMessage);
                    }
                }
            }
            else
            {
                if (this._currentPenSettingsInfo != null)
                {
                    this._currentPenSettingsInfo.UnbindUserControls();
                }
                this._currentPenSettingsInfo = null;
            }
        }

        private PenComboBoxItem GetComboItem(IPen pen)
        {
            // Only PafPenSettingsInfo items are compared, and the comparison uses the IPen
            // reference.
            foreach (PenComboBoxItem item in cmbCurrentPen.Items)
            {
                PafPenSettingsInfo settings = item._penInfo as PafPenSettingsInfo;
                if (settings != null && settings.Pen == pen)
                {
                    return item;
                }
            }

            return null;
        }

        private PenComboBoxItem GetComboItem(string serial)
        {
            foreach (PenComboBoxItem item in cmbCurrentPen.Items)
            {
                PenSettingsInfo settings = item._penInfo;
                if (settings != null && settings.GetPenSerial() == serial)
                {
                    return item;
                }
            }

            return null;
        }

        private void RemovePenFormComboBox(PenComboBoxItem itemToRemove)
        {
            // Close the drop down and suspend the layout to enable safe removal of the pen from the
            // combobox.
            if (cmbCurrentPen.DroppedDown)
            {
                cmbCurrentPen.DroppedDown = false;
            }
            cmbCurrentPen.SuspendLayout();

            // For example, with [A,B,C] and B selected, removing B leaves [A,C] and C, the last
            // item, is selected. If A was selected instead, A stays selected.
            object prevSelectedItem = cmbCurrentPen.SelectedItem;

            cmbCurrentPen.Items.Remove(itemToRemove);

            //We need to check if we are on the row that are about to be removed
            if (prevSelectedItem == itemToRemove)
            {
                //Select the last row in the list
                if (cmbCurrentPen.Items.Count > 0)
                {
                    // Setting SelectedItem fires the selection handler, which binds the newly
                    // selected pen.
                    cmbCurrentPen.SelectedItem = cmbCurrentPen.Items[cmbCurrentPen.Items.Count - 1];
                }
            }


            // No pens, clear the selected pen and remove the info panel
            if (cmbCurrentPen.Items.Count == 0)
            {
                // With the list empty, the panel is cleared, the warning bar is hidden and the
                // current info is released.
                this.penInfoPanel.Controls.Clear();
                this.positionPenSettingsInfo(false, "");
                if (this._currentPenSettingsInfo != null)
                {
                    this._currentPenSettingsInfo.UnbindControls();
                    this._currentPenSettingsInfo = null;
                }
            }

            cmbCurrentPen.ResumeLayout();
        }

        /// <summary>
        /// Detaches every handler InitializeData attached, except the language handler, which
        /// SheetPageDestroy removes. ParentForm must still be set.
        /// </summary>
        private void Unsubscribe()
        {
            this.ParentForm.FormClosing -= this.FormClosingHandler;
            PenManager.PenConnected -= ConnectHandler;
            PenManager.PenDisconnected -= DisconnectHandler;
            PenManager.MalfunctionedPenConnected -= MalfunctionedConnectedHandler;

            penDirectorApp.ISManager.PenStateChanged -=
                OnInteractiveStrokesUpdated;
            penDirectorApp.ISManager.PenConnected -= 
                OnInteractivePenConnected;
            penDirectorApp.ISManager.PenDisconnected -= 
                OnInteractivePenDisconnected;
            penDirectorApp.ISManager.PenRemoved -= 
                OnInteractiveStrokesRemoved;
        }

        private void ParentForm_FormClosing(object sender,
            FormClosingEventArgs e)
        {
            Unsubscribe();
        }

        private void btnRecover_Click(object sender, EventArgs e)
        {
            // After the recovery attempt the warning bar is evaluated again and hides if error
            // mode has cleared. The button sits inside warningPanel, which is shown only for a
            // selected pen in error mode.
            this._currentPenSettingsInfo.TryToRecover();

            positionPenSettingsInfo(this._currentPenSettingsInfo.IsInErrorMode(), this._currentPenSettingsInfo.ErrorMessage);
        }

        private void groupBoxInnerWarning_Enter(object sender, EventArgs e)
        {

        }

        internal void UpdateDataAfterSync(IPen pen)
        {
            // Reloads only when the synchronized pen's ID equals the selected pen's serial.
            if (_currentPenSettingsInfo != null && this._currentPenSettingsInfo.GetPenSerial() == pen.GetId())
            {
                this._currentPenSettingsInfo.UpdateInfo();
            }
        }

        internal void DisableDataChange(IPen pen)
        {
            if (_currentPenSettingsInfo != null && _currentPenSettingsInfo.GetPenSerial() == pen.GetId())
            {
                // Acts only when the pen's ID equals the selected pen's serial. Other pens are not
                // affected.
                this._currentPenSettingsInfo.DisableDataChange();
            }
        }
    }

    /// <summary>
    /// Wraps one settings info for the combo. It has no Equals override, so Remove, SelectedItem
    /// and comparisons match items by reference.
    /// </summary>
    class PenComboBoxItem
    {
        public PenSettingsInfo _penInfo;

        public PenComboBoxItem(PenSettingsInfo penInfo)
        {
            this._penInfo = penInfo;
        }

        public string GetText()
        {
            // Same text as ToString. DisplayMember names this method, so both give the title shown
            // in the combo.
            return _penInfo.GetPenTitle();
        }

        public override string ToString()
        {
            return _penInfo.GetPenTitle();
        }
    }
}
