/*
 * Hosts a set of settings pages as tabs and coordinates their load, modify, apply, cancel and
 * notification life cycle through the ISheetPage interface. The constructor adds a General tab and
 * then each optional tab whose visibility setting is true. Each TabPage holds exactly one child,
 * the page's layout control, at Controls[0], and every loop here casts that child back to
 * ISheetPage. The sheet-wide _modified flag and the Apply button follow the pages' SetModified and
 * SetNotModified calls. OK and Apply push changes through ApplyAll, which saves settings only when
 * every modified page verifies and applies.
 */
using System;
using System.Windows.Forms;
using Evmetix.LocalizationLibrary;
using Evmetix.Live.PenAccess.Client;
using penDirector.Properties;
using penDirectorLogic;

namespace penDirector
{
    /// <summary>
    /// Frame containing the banner, tabs and ok/cancel/apply buttons
    /// </summary>
    /// /////////////////////////////////////////////////////////////
    /// PagesSheet
    public partial class PagesSheet : PersistentForm, IPagesSheet
    {
        #region Private variables
        private LanguageManager _localizationManager;
        /// <summary>
        /// True once any page has called SetModified; cleared on load, after a fully successful
        /// ApplyAll, or when no page reports IsModified any more.
        /// </summary>
        private bool _modified = false;
        #endregion

        #region Constructor, Init, Dispose
        public PagesSheet()
        {
            InitializeComponent();
            _localizationManager = penDirectorApp.LocalizationManager;
            // Subscribed here and removed again in PagesSheet_FormClosing.
            _localizationManager.ChangeLanguage += new ChangeLanguageEvent(localizationManager_ChangeLanguage);

            // General  tab
            GeneralTab general = new GeneralTab();
            // The General tab is always added; the tabs below are added only when their setting
            // flag is true, so tab indexes vary with configuration.
            AddPage(general);

            // PenData tab
            if ((bool)penDirectorSettings.Instance.GetProperty("PenDataTransferTabVisible"))
            {
                penDispatcherTab penDispatcher = new penDispatcherTab();
                AddPage(penDispatcher);
            }

            // Bluetooth tab
            if ((bool)penDirectorSettings.Instance.GetProperty("BTPairingTabVisible"))
            {
                BluetoothTab bluetooth = new BluetoothTab();
                AddPage(bluetooth);
            }

            // Sync tab
            if ((bool)penDirectorSettings.Instance.GetProperty("SyncTabVisible"))
            {
                SyncronizationTab sync = new SyncronizationTab();
                AddPage(sync);
            }

            // Pen settings tab
            if ((bool)penDirectorSettings.Instance.GetProperty("PenSettingsTabVisible"))
            {
                PenSettingsTab penSettings = new PenSettingsTab(); ;
                AddPage(penSettings);
            }

            // Runs once after all pages are added so that tab captions, button texts and the title
            // are translated from the start.
            localizationManager_ChangeLanguage();

            // Set up the banner
            EvmetixBanner banner = new EvmetixBanner(this, (string)penDirectorSettings.Instance.GetProperty("PathToLogo"), Resources.Evmetix_penDirector_banner_408x36);
            banner.Apply();

            // Called last, after the tabs and banner are in place.
            InitializePosition();
        }

        /// <summary>
        /// Select / show specified tab in the tabcontrol this frame contains
        /// </summary>
        /// <param name="typeToSelect">Identify page via objecttype i.e typeof(myspecifiedPage) </param>
        public void SelectTab(Type typeToSelect)
        {
            // Compares the exact runtime type, so a subclass of typeToSelect does not match; the
            // first match wins, and nothing changes when no tab matches.
            for (int i = 0; i < tabControl.Controls.Count; ++i)
            {
                Type type = ((ISheetPage)tabControl.Controls[i].Controls[0]).GetType();
                if (typeToSelect == type)
                {
                    tabControl.SelectTab((TabPage)tabControl.Controls[i]);
                    break;
                }
            }
        }

        /// <summary>
        /// This function makes it possible to mark the frame as modified
        /// </summary>
        public void SetModified()
        {
            _modified = true;

            // Enable apply button
            applyBtn.Enabled = true;
        }

        /// <summary>
        /// This function is used to mark the frame as not modified if called 
        /// from all pages it contains has set modified flag to false
        /// </summary>
        public void SetNotModified()
        {
            // Nothing to clear when the sheet was never marked modified.
            if (!_modified)
                return;

            // Counts pages that still report changes; for example, if two pages were modified and
            // one reverts, the count is 1 and Apply stays enabled.
            Int32 numModified = 0;

            foreach (Object o in tabControl.Controls)
            {
                ISheetPage Page = (ISheetPage)((TabPage)o).Controls[0];

                if (Page.IsModified())
                    ++numModified;
            }
            if (0 == numModified)
            {
                _modified = false;
                applyBtn.Enabled = false; // Disable apply button
            }
        }

        public ISheetPage SelectedPage
        {
            // Yields null when the selected tab's child is not an ISheetPage.
            get { return tabControl.SelectedTab.Controls[0] as ISheetPage; }
        }

        /// <summary>
        /// Adds a ISheetPage to this SheetPage control
        /// </summary>
        /// <param name="page"></param>
        private void AddPage(ISheetPage page)
        {
            this.SuspendLayout();

            // The tab's Name holds the page's resource key, which
            // localizationManager_ChangeLanguage later uses to re-translate the caption.
            var tabPage = new TabPage
                              {
                                  Name = page.GetName(),
                                  Text = _localizationManager.GetString(page.GetName())
                              };
            // Adding the layout control first makes it Controls[0] of the tab, which every cast to
            // ISheetPage in this class relies on.
            tabPage.Controls.Add(page.GetLayoutControl());
            tabControl.Controls.Add(tabPage);

            this.ResumeLayout();
        }
        #endregion

        #region Private functions
        /// <summary>
        /// Stops at the first modified page whose VerifyData or ApplyData fails, selects that tab
        /// and returns false. Pages earlier in tab order may already have applied their data, while
        /// _modified stays true and settings are not saved. ApplyData is not called when VerifyData
        /// fails. Unmodified pages are skipped entirely.
        /// </summary>
        private Boolean ApplyAll()
        {
            foreach (Control tabPage in tabControl.Controls)
            {
                ISheetPage Page = (ISheetPage)((TabPage)tabPage).Controls[0];

                if (Page.IsModified())
                {
                    if ((!Page.VerifyData()) || (!Page.ApplyData()))
                    {
                        tabControl.SelectTab((TabPage)tabPage);
                        return false;
                    }
                }
            }

            // All apply calls succeeded
            _modified = false;

            // All operation has succeeded
            penDirectorSettings.Instance.SaveProperties();

            // Returns true only after all modified pages have applied and the settings have been
            // saved.
            return true;
        }

        private void CancelAll()
        {
            // Calls Cancel on every page, whether or not it reports changes.
            foreach (Object o in tabControl.Controls)
            {
                ISheetPage Page = (ISheetPage)((TabPage)o).Controls[0];
                Page.Cancel();
            }
        }
        #endregion

        #region Events
        private void PageSheet_Load(Object sender, EventArgs e)
        {
            _modified = false;

            foreach (Object o in tabControl.Controls)
            {
                ISheetPage Page = (ISheetPage)((TabPage)o).Controls[0];
                // Each page receives this sheet so it can call SetModified or SetNotModified
                // later.
                Page.InitializeData(this);
            }

            // Disabled after InitializeData, so Apply starts disabled even if a page reports a
            // change while loading.
            applyBtn.Enabled = false;

            if ((bool)penDirectorSettings.Instance.GetProperty("HelpEnabled"))
            {
                helpButton.Visible = true;
            }
            else
            {
                helpButton.Visible = false;
            }
        }

        private void localizationManager_ChangeLanguage()
        {
            foreach (TabPage tp in tabControl.Controls)
            {
                // Uses the tab Name set in AddPage as the resource key.
                tp.Text = _localizationManager.GetString(tp.Name);
            }

            okBtn.Text = _localizationManager.GetString("ID_MAIN_OK");
            cancelBtn.Text = _localizationManager.GetString("ID_MAIN_CANCEL");
            applyBtn.Text = _localizationManager.GetString("ID_MAIN_APPLY");
            Text = _localizationManager.GetString("ID_MAIN_TITLE");
            helpButton.Text = _localizationManager.GetString("ID_MAINMENU_HELP");
        }

        private void okBtn_Click(object sender, EventArgs e)
        {
            // With no changes the form closes without asking the pages to verify or apply.
            if (!_modified)
            {
                // BeginInvoke queues Close to run after this click handler has returned.
                BeginInvoke(new MethodInvoker(Close));
                return;
            }

            // On failure the form stays open with the failing tab selected by ApplyAll.
            if (ApplyAll())
            {
                BeginInvoke(new MethodInvoker(Close));
            }
        }

        private void CancelBtn_Click(object sender, EventArgs e)
        {
            CancelAll();
            // Closes unconditionally after every page has discarded its changes.
            BeginInvoke(new MethodInvoker(Close));
        }

        private void applyBtn_Click(object sender, EventArgs e)
        {
            if (ApplyAll())
            {
                // On failure Apply stays enabled so the user can retry after correcting the
                // selected tab.
                applyBtn.Enabled = false; // Disable apply button
            }
        }
        #endregion

        #region notifications
        //Sends notifications to all tabs
        internal void NotifyAllTabs(SheetPageNotifyArgs paramData)
        {
            foreach (Control tpage in tabControl.Controls)
            {
                ISheetPage page = (ISheetPage)tpage.Controls[0];
                page.Notify(this, paramData);
            }
        }

        /// <summary>
        /// Only the first tab whose child has exactly tabType is notified.
        /// </summary>
        internal void NotifyTab(Type tabType, SheetPageNotifyArgs paramData)
        {
            foreach (Control tpage in tabControl.Controls)
            {
                if (tpage.Controls[0].GetType() == tabType)
                {
                    ISheetPage page = (ISheetPage)tpage.Controls[0];
                    page.Notify(this, paramData);
                    break;
                }
            }
        }

        /// <summary>
        /// Forwards only to PenSettingsTab pages; other tabs are skipped.
        /// </summary>
        internal void UpdateDataAfterSync(IPen pen)
        {
            foreach (Control tpage in tabControl.Controls)
            {
                PenSettingsTab page = tpage.Controls[0] as PenSettingsTab;
                if (page != null)
                    page.UpdateDataAfterSync(pen);
            }
        }

        internal void DisableDataChange(IPen pen)
        {
            // Apply is disabled before the pen settings tabs are told to block edits.
            applyBtn.Enabled = false;

            foreach (Control tpage in tabControl.Controls)
            {
                PenSettingsTab page = tpage.Controls[0] as PenSettingsTab;
                if (page != null)
                    page.DisableDataChange(pen);
            }
        }
        #endregion

        private void PagesSheet_FormClosing(object sender, FormClosingEventArgs e)
        {
            // Every page is told the sheet is being destroyed before the language handler is
            // removed.
            SheetPageNotifyArgs paramData = new SheetPageNotifyArgs(SheetPageNotifyArgs.SheetPageEvent.SheetPageDestroy); ;
            NotifyAllTabs(paramData);

            // Unregister 
            _localizationManager.ChangeLanguage -= new ChangeLanguageEvent(localizationManager_ChangeLanguage);
        }

        private void PagesSheet_Activated(object sender, EventArgs e)
        {
            // Runs each time the form is activated and calls ActivePage on every page, not just
            // the selected one.
            foreach (Control tpage in tabControl.Controls)
            {
                ISheetPage page = (ISheetPage)tpage.Controls[0];
                page.ActivePage(this);
            }
        }

        private void helpButton_Click(object sender, EventArgs e)
        {
            // The button is shown only when HelpEnabled is set (see PageSheet_Load), so no setting
            // check is made here.
            HelpHandler.ShowHelp(this);
        }

        private void PagesSheet_HelpRequested(object sender, HelpEventArgs hlpevent)
        {
            // F1 help is gated by the same HelpEnabled setting that controls the Help button's
            // visibility.
            if ((bool)penDirectorSettings.Instance.GetProperty("HelpEnabled"))
                HelpHandler.ShowHelp(this);
        }

        private void tabControl_Selected(object sender, TabControlEventArgs e)
        {
            // Only the newly selected page is activated; a child that is not an ISheetPage is
            // ignored.
            ISheetPage sheetPage = e.TabPage.Controls[0] as ISheetPage;
            if (sheetPage != null)
            {
                sheetPage.ActivePage(this);
            }
        }
    }
}
