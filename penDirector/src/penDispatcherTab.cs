/*
 * Shows the configurations held by ConfigurationManager.Instance in a ListView as a page of a
 * property sheet, and lets the user add, edit and delete them through ConfigurationDialog. Each
 * list item keeps its penDirectorConfiguration in Tag, and adppPost configurations get their
 * StatusChaged event wired to UpdateStatusHandler in AddItem and unwired in RemoveItem, so items
 * should enter and leave the list only through those two methods. The Load handler hooks the
 * parent form's FormClosing, creates the status delegate and fills the list. ApplyData and Cancel
 * both rebuild the list from the manager. The first change after a load flags the page and tells
 * the owning sheet, which InitializeData must have set.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using Evmetix.LocalizationLibrary;
using penDirectorLogic;
using CommonLogging;
using System.ComponentModel;

namespace penDirector
{
    /// <summary>
    /// Summary description for penDispatcherTab.
    /// </summary>
    public class penDispatcherTab : UserControl, ISheetPage
    {
        /// <summary>
        /// InitializeComponent must run first because the language handler writes into the buttons
        /// and column it creates; the handler is then called once so the current language applies
        /// at once. A LanguageException is shown in a message box rather than escaping the
        /// constructor.
        /// </summary>
        public penDispatcherTab()
        {
            // This call is required by the Windows.Forms Designer.
            try
            {
                InitializeComponent();
                _localizationManager = penDirectorApp.LocalizationManager;
                _localizationManager.ChangeLanguage += localizationManager_ChangeLanguage;
                localizationManager_ChangeLanguage();
            }
            catch (LanguageException e)
            {
                MessageBox.Show(e.Message);
            }
        }

        #region ISheetPage Members
        public bool InitializeData(IPagesSheet pagesOwner)
        {
            // Kept so that SetPageModified can report the first change to the owning sheet.
            this.pagesOwner = pagesOwner;
            return true;
        }

        public bool VerifyData()
        {
            return true;
        }

        /// <summary>
        /// Rebuilds the list from the manager while keeping the user's selection by display text.
        /// If two items share that text, only the first match is reselected.
        /// </summary>
        public bool ApplyData()
        {
            string selectedText = "";
            if (lbConfigurations.SelectedItems.Count > 0)
            {
                selectedText = lbConfigurations.SelectedItems [0].Text;
            }

            RemoveAllItems();
            // Passes false because the previous selection is restored below instead of defaulting
            // to the first item.
            LoadConfigurations(false);

            foreach (ListViewItem item in lbConfigurations.Items)
            {
                if (item.Text == selectedText)
                {
                    item.Selected = true;
                    break;
                }
            }
            _modified = false;
            return true;
        }

        /// <summary>
        /// Only acts after a change on this page. It asks the manager to drop its unsaved changes,
        /// then reruns the Load handler to rebuild the list and reset _modified.
        /// </summary>
        public void Cancel()
        {
            if (_modified)
            {
                // Restore configurations in XML file
                ConfigurationManager.Instance.CancelModified();
                penDispatcherTab_Load(null, null);
            }
        }

        public bool IsModified()
        {
            return _modified;
        }

        public UserControl GetLayoutControl()
        {
            return this;
        }

        public string GetName()
        {
            return "ID_PEN_DATA_TRANSFER_TITLE";
        }

        /// <summary>
        /// Only the destroy event matters here: it detaches the language handler added in the
        /// constructor. The result is always null.
        /// </summary>
        public object Notify(Object sender, SheetPageNotifyArgs args)
        {
            if (args != null)
            {
                SheetPageNotifyArgs.SheetPageEvent pageEvent = args.Event;
                if (pageEvent == SheetPageNotifyArgs.SheetPageEvent.SheetPageDestroy)
                {
                    _localizationManager.ChangeLanguage -= localizationManager_ChangeLanguage;
                }
            }
            return null;
        }

        public void ActivePage(IPagesSheet pageSheet)
        {
            // Unused
        }
        #endregion

        /// <summary>
        /// The column text is set only while the list has exactly its one designer column.
        /// UpdateAllItems then refreshes every item's text from its configuration.
        /// </summary>
        private void localizationManager_ChangeLanguage()
        {
            btnAdd.Text = _localizationManager.GetString(LOCALIZATION_ADD_BTN);
            btnEdit.Text = _localizationManager.GetString(LOCALIZATION_EDIT_BTN);
            btnDelete.Text = _localizationManager.GetString(LOCALIZATION_DELETE_BTN);
            if (lbConfigurations.Columns.Count == 1)
            {
                lbConfigurations.Columns [0].Text = _localizationManager.GetString(LOCALIZATION_NAME_COL);
            }
            UpdateAllItems();
        }

        private void btnAdd_Click(object sender, EventArgs e)
        {
            // A fresh configuration is shown in the dialog. It is appended at the end of the list
            // and selected only when the dialog reports a modification.
            ConfigurationDialog configDialog = new ConfigurationDialog();
            configDialog.Configuration = new penDirectorConfiguration(FileLoggerImpl.Instance);
            configDialog.SetModified(true);
            configDialog.ShowDialog();
            if (configDialog.WasModified())
            {
                AddItem(configDialog.Configuration, -1).Selected = true;
                SetPageModified();
            }
        }

        private void btnEdit_Click(object sender, EventArgs e)
        {
            // The list is single-select, so the first selected index is the only one.
            if (lbConfigurations.SelectedIndices.Count > 0)
            {
                int id = lbConfigurations.SelectedIndices [0];
                ListViewItem item = lbConfigurations.Items [id];

                penDirectorConfiguration conf = lbConfigurations.Items [id].Tag as penDirectorConfiguration;
                if (conf != null)
                {
                    ConfigurationDialog configDialog = new ConfigurationDialog();
                    configDialog.Configuration = conf;
                    configDialog.ShowDialog();
                    if (configDialog.WasModified())
                    {
                        // Replaces the item in place. For example, editing index 2 of 5 items
                        // leaves 4 after removal, and the new item is inserted back at index 2, so
                        // the order is unchanged. Remove then add also re-registers the status
                        // handler for the dialog's configuration.
                        RemoveItem(item);
                        ListViewItem newItem = AddItem(configDialog.Configuration, id); ;
                        newItem.Selected = true;

                        UpdateItem(newItem);
                        SetPageModified();
                    }
                }
            }
        }

        private void btnDelete_Click(object sender, EventArgs e)
        {
            // Read-only configurations are taken out of the list but not deleted from the manager.
            // The manager is saved after each removal.
            foreach (ListViewItem item in lbConfigurations.SelectedItems)
            {
                int id = item.Index;
                penDirectorConfiguration configuration = item.Tag as penDirectorConfiguration;
                if ((configuration != null) && !configuration.ReadOnly)
                {
                    // Delete configuration from XML file
                    ConfigurationManager.Instance.DeleteConfiguration(configuration);
                }
                RemoveItem(item);
                SetPageModified();
                ConfigurationManager.Instance.Save();//to save XML file without deleted configuration

                // Keeps a selection near the deleted row. With 3 items, deleting index 0 selects
                // the new index 0, while deleting index 2 leaves 2 items, so 2 < 2 fails and index
                // 1 is selected.
                if (lbConfigurations.Items.Count != 0)
                {
                    lbConfigurations.SelectedIndices.Clear();
                    if (id < lbConfigurations.Items.Count)
                    {
                        lbConfigurations.SelectedIndices.Add(id);
                    }
                    else
                    {
                        lbConfigurations.SelectedIndices.Add(lbConfigurations.Items.Count - 1);
                    }
                }
            }
        }

        /// <summary>
        /// Items whose Tag is not a configuration are left in place. RemoveAllItems clears any such
        /// leftovers afterwards.
        /// </summary>
        private void RemoveItem(ListViewItem item)
        {
            penDirectorConfiguration conf = item.Tag as penDirectorConfiguration;
            if (conf != null)
            {
                if (conf.TransferData.Type == TransferProperties.TransferType.adppPost)
                {
                    conf.StatusChaged -= UpdateStatusHandler;
                }

                lbConfigurations.Items.Remove(item);
            }
        }

        private void UpdateItem(ListViewItem item)
        {
            penDirectorConfiguration conf = item.Tag as penDirectorConfiguration;
            if (conf != null)
            {
                item.Text = conf.ToString();
            }
        }

        /// <summary>
        /// A negative pos appends the item; any other value inserts it at that index. The item is
        /// returned so callers can select it.
        /// </summary>
        private ListViewItem AddItem(penDirectorConfiguration conf, int pos)
        {
            ListViewItem item = new ListViewItem();

            item.Text = conf.ToString();
            item.Tag = conf;
            if (conf.TransferData.Type == TransferProperties.TransferType.adppPost)
            {
                conf.StatusChaged += UpdateStatusHandler;
            }
            if (pos < 0)
            {
                lbConfigurations.Items.Add(item);
            }
            else
            {
                lbConfigurations.Items.Insert(pos, item);
            }
            return item;
        }

        private void penDispatcherTab_Load(object sender, EventArgs e)
        {
            // Existing items are removed before UpdateStatusHandler is replaced, so their
            // unsubscription uses the delegate they were subscribed with.
            RemoveAllItems();

            FormClosingHandler = new FormClosingEventHandler(ParentForm_FormClosing);
            ParentForm.FormClosing += FormClosingHandler;

            // Must be assigned before LoadConfigurations, because AddItem subscribes adppPost
            // configurations with this delegate.
            UpdateStatusHandler = new StatusHandler(UpdateStatusInfo);

            LoadConfigurations(true);

            // Called directly so the Edit and Delete buttons match the initial selection.
            lbConfigurations_SelectedIndexChanged(null, null);

            _modified = false;
        }

        /// <summary>
        /// A null list from the manager leaves the ListView empty. When select is true, the first
        /// item is selected if there is one.
        /// </summary>
        private void LoadConfigurations(bool select)
        {
            List<penDirectorConfiguration> configurations = ConfigurationManager.Instance.Configurations;
            if (configurations != null)
            {
                foreach (penDirectorConfiguration conf in configurations)
                {
                    AddItem(conf, -1);
                }
                if (select && lbConfigurations.Items.Count > 0)
                {
                    lbConfigurations.SelectedIndices.Add(0);
                }
            }
        }

        private void SetPageModified()
        {
            // Only the first change reaches the owner. Later calls do nothing until ApplyData or a
            // reload resets _modified.
            if (!_modified)
            {
                _modified = true;
                pagesOwner.SetModified();
            }
        }

        private void lbConfigurations_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Edit and Delete need a selection, and Delete is further turned off for a read-only
            // configuration. Because the loop overwrites the Delete state, the last selected item
            // decides it.
            bool isSelected = (lbConfigurations.SelectedItems.Count > 0);
            btnEdit.Enabled = isSelected;
            btnDelete.Enabled = isSelected;

            foreach (object selectedItem in lbConfigurations.SelectedItems)
            {
                ListViewItem item = selectedItem as ListViewItem;
                penDirectorConfiguration conf = item.Tag as penDirectorConfiguration;
                if (conf != null)
                {
                    //look for not read only configuration
                    if (conf.ReadOnly)
                    {
                        btnDelete.Enabled = false;
                    }
                    else
                    {
                        btnDelete.Enabled = true;
                    }
                }
            }
        }

        private void lbConfigurations_MouseDoubleClick(object sender, MouseEventArgs e)
        {
            btnEdit_Click(sender, e);
        }

        private void ParentForm_FormClosing(System.Object sender, System.Windows.Forms.FormClosingEventArgs e)
        {
            // Removing the items unsubscribes their status events before the form goes away.
            RemoveAllItems();
        }

        private void RemoveAllItems()
        {
            foreach (ListViewItem item in lbConfigurations.Items)
            {
                RemoveItem(item);
            }
            lbConfigurations.Items.Clear();
        }

        private void UpdateAllItems()
        {
            foreach (ListViewItem item in lbConfigurations.Items)
            {
                UpdateItem(item);
            }
        }

        /// <summary>
        /// May be raised off the UI thread, so the lookup runs through
        /// InvokeOnOtherThreadIfRequired. Only the first item whose current text equals name is
        /// refreshed.
        /// </summary>
        private void UpdateStatusInfo(string name) 
        {
            Action refreshItem = delegate {
                foreach (ListViewItem item in lbConfigurations.Items)
                {
                    if (item.Text == name)
                    {
                        UpdateItem(item);
                        break;
                    }
                }
            }; 
                
            this.InvokeOnOtherThreadIfRequired(refreshItem);            
        }


        #region variables
        private IContainer components;
        #region Controls
        private Button btnAdd;
        private Button btnEdit;
        private Button btnDelete;
        private ListView lbConfigurations;
        private ColumnHeader NameColumn;
        #endregion

        /// <summary>
        /// True from the first add, edit or delete until ApplyData or the Load handler resets it.
        /// </summary>
        private bool _modified;
        private IPagesSheet pagesOwner;

        private LanguageManager _localizationManager;

        // Event
        FormClosingEventHandler FormClosingHandler;
        /// <summary>
        /// One shared delegate, so each += in AddItem has a matching -= in RemoveItem.
        /// </summary>
        StatusHandler UpdateStatusHandler;
        #endregion
        #region Definitions
        /// <summary>
        /// Resource keys passed to _localizationManager.GetString.
        /// </summary>
        private const string LOCALIZATION_ADD_BTN = "ID_ADDREMPATTERNS_BUTTON_ADD";
        private const string LOCALIZATION_EDIT_BTN = "ID_ADDREMPATTERNS_BUTTON_EDIT";
        private const string LOCALIZATION_DELETE_BTN = "ID_ADDREMPATTERNS_BUTTON_DELETE";
        private const string LOCALIZATION_NAME_COL = "ID_PEN_DATA_TRANSFER_NAME";
        #endregion


        #region Windows.Forms Designer generated code
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Builds a single-select Details view with one column, which the language handler checks
        /// for. HideSelection is false, so the selection stays visible while a button has focus.
        /// </summary>
        private void InitializeComponent()
        {
            this.btnAdd = new System.Windows.Forms.Button();
            this.btnEdit = new System.Windows.Forms.Button();
            this.btnDelete = new System.Windows.Forms.Button();
            this.lbConfigurations = new System.Windows.Forms.ListView();
            this.NameColumn = new System.Windows.Forms.ColumnHeader();
            this.SuspendLayout();
            // 
            // btnAdd
            // 
            this.btnAdd.Location = new System.Drawing.Point(133, 288);
            this.btnAdd.Name = "btnAdd";
            this.btnAdd.Size = new System.Drawing.Size(75, 23);
            this.btnAdd.TabIndex = 1;
            this.btnAdd.Text = "Add";
            this.btnAdd.UseVisualStyleBackColor = true;
            this.btnAdd.Click += new System.EventHandler(this.btnAdd_Click);
            // 
            // btnEdit
            // 
            this.btnEdit.Location = new System.Drawing.Point(218, 288);
            this.btnEdit.Name = "btnEdit";
            this.btnEdit.Size = new System.Drawing.Size(75, 23);
            this.btnEdit.TabIndex = 2;
            this.btnEdit.Text = "Edit";
            this.btnEdit.UseVisualStyleBackColor = true;
            this.btnEdit.Click += new System.EventHandler(this.btnEdit_Click);
            // 
            // btnDelete
            // 
            this.btnDelete.Location = new System.Drawing.Point(303, 288);
            this.btnDelete.Name = "btnDelete";
            this.btnDelete.Size = new System.Drawing.Size(75, 23);
            this.btnDelete.TabIndex = 3;
            this.btnDelete.Text = "Delete";
            this.btnDelete.UseVisualStyleBackColor = true;
            this.btnDelete.Click += new System.EventHandler(this.btnDelete_Click);
            // 
            // lbConfigurations
            // 
            this.lbConfigurations.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.NameColumn});
            this.lbConfigurations.FullRowSelect = true;
            this.lbConfigurations.HideSelection = false;
            this.lbConfigurations.Location = new System.Drawing.Point(12, 12);
            this.lbConfigurations.MultiSelect = false;
            this.lbConfigurations.Name = "lbConfigurations";
            this.lbConfigurations.Size = new System.Drawing.Size(366, 270);
            this.lbConfigurations.TabIndex = 0;
            this.lbConfigurations.UseCompatibleStateImageBehavior = false;
            this.lbConfigurations.View = System.Windows.Forms.View.Details;
            this.lbConfigurations.MouseDoubleClick += new System.Windows.Forms.MouseEventHandler(this.lbConfigurations_MouseDoubleClick);
            this.lbConfigurations.SelectedIndexChanged += new System.EventHandler(this.lbConfigurations_SelectedIndexChanged);
            // 
            // NameColumn
            // 
            this.NameColumn.Text = "Name";
            this.NameColumn.Width = 180;
            // 
            // penDispatcherTab
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.lbConfigurations);
            this.Controls.Add(this.btnDelete);
            this.Controls.Add(this.btnEdit);
            this.Controls.Add(this.btnAdd);
            this.Name = "penDispatcherTab";
            this.Size = new System.Drawing.Size(394, 323);
            this.Load += new System.EventHandler(this.penDispatcherTab_Load);
            this.ResumeLayout(false);
        }
        #endregion
    }
}
