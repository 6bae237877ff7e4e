/*
 * Shows the program's transaction history in a list that can be filtered by transaction source.
 * The constructor loads the merged transaction collection, subscribes to new-transaction and
 * language-change events, then applies the localized strings. Setting the filter combo's selection
 * fires its change handler, which filters the collection and fills the table. Later transactions
 * arrive through the log's event, are trimmed to the configured maximum and added on the UI
 * thread. ConfigureUI then refreshes the title, the button states and any one-time row highlight.
 * Closing the form removes both event subscriptions.
 */
using Evmetix.LocalizationLibrary;
using CommonLogging;
using penDirectorLogic;
using System;
using System.Collections;
using System.Linq;
using System.Windows.Forms;

namespace penDirector
{
    public partial class TransactionForm : PersistentForm
    {
        #region Private fields

        /// <summary>
        /// The declaration order is load-bearing: UpdateFilterCombo fills the combo in this order,
        /// and GetFilterComboboxSelectionAsEnum maps the selected index back through the same
        /// order. Each name also serves as the localization key for its combo text and its source
        /// label.
        /// </summary>
        private enum FilterEnum
        {
            IDS_ALL_FILTER,
            IDS_PENDIRECTOR_FILTER,
            IDS_PENKEYLOADER_FILTER,
            IDS_PENUPGRADER_FILTER,
            IDS_REPOST_FILTER,
            IDS_SHIPMENTMODE_FILTER,
        }

        private LanguageManager _localizationManager = penDirectorApp.LocalizationManager;
        /// <summary>
        /// Stays null when there is no transaction log, and is set back to null after a successful
        /// clear. FilterCollection then yields null, which leaves the table empty.
        /// </summary>
        private Transactions _transactionsCollection;

        /// <summary>
        /// Confirmation texts for clearing the log. They are filled by the language handler, so
        /// they follow the current language.
        /// </summary>
        private string DELETE_TITLE;
        private string DELETE_ACTION;



        #endregion

        #region Constructor

        public TransactionForm()
        {
            InitializeComponent();

            if (JobRouter.Instance.TransactionLog != null)
            {
                // This must be assigned before localizationManager_ChangeLanguage runs below. That
                // call ends up firing the combo's SelectedIndexChanged, and that handler fills the
                // table from this collection.
                _transactionsCollection = JobRouter.Instance.TransactionLog.GetMaxTransactionsMerged();
                JobRouter.Instance.TransactionLog.TransactionAdded += new EventHandler<TransactionManager.TransactionEventArgs>(TransactionLog_transactionAdded);
            }

            _localizationManager.ChangeLanguage += new ChangeLanguageEvent(localizationManager_ChangeLanguage);
            // On this first call the combo is empty, so UpdateFilterCombo selects index 0 (All).
            // That selection fires the change handler and fills the table.
            localizationManager_ChangeLanguage(); //Set localized strings

            InitializePosition();
        }

        #endregion
        #region Private methods

        private void localizationManager_ChangeLanguage()
        {
            if (_localizationManager != null)
            {
                repostFailedPostsBtn.Text = _localizationManager.GetString("ID_SYNCHISTORY_REPOST");
                clearLogBtn.Text = _localizationManager.GetString("ID_SYNCHISTORY_CLEARLOG");
                exportBtn.Text = _localizationManager.GetString("ID_SYNCHISTORY_EXPORT");
                okBtn.Text = _localizationManager.GetString("ID_SYNCHISTORY_CLOSE");
                Text = _localizationManager.GetString("IDS_TRANSACTION_HISTORY");

                this.DELETE_TITLE = _localizationManager.GetString("IDS_TITLE_DELETE_HISTORY");
                this.DELETE_ACTION = _localizationManager.GetString("IDS_ACTION_DELETE_HISTORY");

                //Table header info
                idColumn.Text = _localizationManager.GetString("IDS_ID_HEADER");
                timestampColumn.Text = _localizationManager.GetString("IDS_TIMESTAMP_HEADER");
                typeColumn.Text = _localizationManager.GetString("IDS_SOURCE_HEADER");
                connectionTypeColumn.Text = _localizationManager.GetString("IDS_CONNECTION_TYPE");
                penColumn.Text = _localizationManager.GetString("IDS_PEN_OWNER_HEADER");
                statusColumn.Text = _localizationManager.GetString("IDS_STATUS_HEADER");

                UpdateFilterCombo();
            }
        }

        /// <summary>
        /// Rebuilds the combo items in the current language and keeps the user's filter choice.
        /// Restoring SelectedIndex fires filterComboBox_SelectedIndexChanged, so the table is also
        /// refilled after a language change.
        /// </summary>
        private void UpdateFilterCombo()
        {
            int indexSelection = 0;
            if (filterComboBox.Items.Count > 0)
            {
                indexSelection = filterComboBox.SelectedIndex;
                filterComboBox.Items.Clear();
            }
            Array s = Enum.GetValues(typeof(FilterEnum));
            String[] optionsstrings = new string[s.Length];
            for (int i = 0; i < s.Length; i++)
            {
                optionsstrings[i] = _localizationManager.GetString(((FilterEnum)s.GetValue(i)).ToString());
            }
            filterComboBox.Items.AddRange(optionsstrings);
            filterComboBox.SelectedIndex = indexSelection;
        }

        /// <summary>
        /// Public so that other code can refresh the form after the table changes. An empty table
        /// switches the title to the no-history text and disables Clear and Export.
        /// </summary>
        public void ConfigureUI()
        {
            bool isTableEmpty = transactionsList.Items.Count == 0;
            Text = isTableEmpty ? _localizationManager.GetString("IDS_TRANSACTION_NO_HISTORY") : _localizationManager.GetString("IDS_TRANSACTION_HISTORY");
            clearLogBtn.Enabled = !isTableEmpty;
            exportBtn.Enabled = !isTableEmpty;

            // Any non-negative HiglightedTrnsId selects and scrolls to the row whose Id column
            // parses to that value. It is reset to -1 afterwards, so the highlight happens only
            // once.
            if (HiglightedTrnsId >= 0)
            {
                for (int i = 0; i < transactionsList.Items.Count; i++)
                {
                    int EleID = 0;
                    if (Int32.TryParse(transactionsList.Items[i].Text, out EleID) && EleID == HiglightedTrnsId)
                    {
                        transactionsList.EnsureVisible(i);
                        transactionsList.SelectedIndices.Clear();
                        transactionsList.SelectedIndices.Add(i);
                        break;
                    }
                }
                HiglightedTrnsId = -1;
            }
        }

        void TransactionLog_transactionAdded(object sender, TransactionManager.TransactionEventArgs e)
        {
            // The collection is refreshed on the thread that raised the event, before the UI work
            // is marshalled. This keeps later filter changes in step with the log.
            _transactionsCollection = JobRouter.Instance.TransactionLog.GetMaxTransactionsMerged();
            this.InvokeOnOtherThreadIfRequired(new Action(() =>
            {
                var maxValue = (int)penDirectorSettings.Instance.GetProperty(TransactionManager.TRANSACTION_LOG_FILE_SIZE);
                // Removes the oldest rows from the top so the count after the add is at most
                // maxValue. For example, with maxValue 100: 100 rows gives i = 1 and removes one
                // row, while 99 rows removes none. Trimming happens even when the current filter
                // then drops the new transaction.
                for (int i = transactionsList.Items.Count - maxValue + 1; i > 0; i--)
                {
                    transactionsList.Items.RemoveAt(0);
                }
                AddTransaction(e.Transaction);

                ConfigureUI();
            }));
        }

        /// <summary>
        /// Always clears the table first, so a null collection leaves it empty. Each element is
        /// cast to ITransaction, and AddTransaction applies the current filter again.
        /// </summary>
        private void AddTransactionsTotable(IEnumerable transactions)
        {
            transactionsList.Items.Clear();

            if (transactions == null)
                return;

            IEnumerator currentTransaction = transactions.GetEnumerator();
            while (currentTransaction.MoveNext())
            {
                ITransaction t = (ITransaction)currentTransaction.Current;
                AddTransaction(t);
            }
        }

        private void transactionsList_MouseDoubleClick(object sender, MouseEventArgs e)
        {
            // MultiSelect is off, so at most one row is selected. Its Tag holds the ITransaction
            // that AddTransaction stored.
            if (transactionsList.SelectedItems.Count == 1)
            {
                SynchronizationDetails syncDetailsFrm = new SynchronizationDetails((ITransaction)transactionsList.SelectedItems[0].Tag);
                syncDetailsFrm.ShowDialog();
            }
        }

        public void AddTransaction(ITransaction transaction)
        {
            if (transaction == null)
                return;

            FilterEnum currentFilter = GetFilterComboboxSelectionAsEnum();
            // A transaction is shown only if the filter is All or its source type matches the
            // selected filter.
            if (FilterEnum.IDS_ALL_FILTER != currentFilter && GetSourceFilter(transaction) != currentFilter)
                return;

            // The Id is written as plain decimal because ConfigureUI parses this text back to find
            // the highlighted row.
            ListViewItem row = new ListViewItem(transaction.id.ToString("d"));
            // Five cells, one for each column after Id. They stay empty when Common is null, in
            // which case the row shows only the Id.
            String[] subItems = new String[] { string.Empty, string.Empty, string.Empty, string.Empty, string.Empty };


            if (transaction.Common != null)
            {
                string sSubItem;

                sSubItem = transaction.Common.TimeStamp.ToLocalTime().ToLongDateString() + " " + transaction.Common.TimeStamp.ToLocalTime().ToLongTimeString();
                subItems[0] = string.IsNullOrEmpty(sSubItem) ? string.Empty : sSubItem;

                sSubItem = _localizationManager.GetString(GetSourceFilter(transaction).ToString());
                subItems[1] = string.IsNullOrEmpty(sSubItem) ? string.Empty : sSubItem;

                sSubItem = transaction.Common.Connection;
                subItems[2] = string.IsNullOrEmpty(sSubItem) ? "N/A" : sSubItem;

                sSubItem = transaction.Common.PenId;
                subItems[3] = string.IsNullOrEmpty(sSubItem) ? string.Empty : sSubItem;

                // Status text is looked up under the key formed by "IDS_" plus the status enum
                // name.
                string sId = "IDS_" + transaction.Common.Status.ToString();
                subItems[4] = (_localizationManager.GetString(sId));
            }

            row.SubItems.AddRange(subItems);
            row.Tag = transaction;

            transactionsList.Items.Add(row);
        }

        /// <summary>
        /// Maps the runtime type to a filter value, and the first matching test wins. Types not
        /// listed map to IDS_ALL_FILTER, so they appear only under All and take the All label as
        /// their source.
        /// </summary>
        private FilterEnum GetSourceFilter(ITransaction transaction)
        {
            var transactionType = FilterEnum.IDS_ALL_FILTER;
            if (transaction is TransactionsPenDirectorTrans)
            {
                transactionType = FilterEnum.IDS_PENDIRECTOR_FILTER;
            }
            else if (transaction is TransactionsPenKeyloaderTrans)
            {
                transactionType = FilterEnum.IDS_PENKEYLOADER_FILTER;
            }
            else if (transaction is TransactionsPenUpgraderTrans)
            {
                transactionType = FilterEnum.IDS_PENUPGRADER_FILTER;
            }
            else if (transaction is RepostTransactionType)
            {
                transactionType = FilterEnum.IDS_REPOST_FILTER;
            }
            else if (transaction is TransactionsShipmentModeTrans)
            {
                transactionType = FilterEnum.IDS_SHIPMENTMODE_FILTER;
            }

            return transactionType;

        }

        /// <summary>
        /// Returns null when there is no collection. The LINQ queries are deferred, so they run
        /// only when AddTransactionsTotable enumerates them.
        /// </summary>
        private IEnumerable FilterCollection(FilterEnum filter)
        {
            IEnumerable theCollection = null;
            if (_transactionsCollection != null)
            {
                switch (filter)
                {
                    case FilterEnum.IDS_ALL_FILTER:
                        theCollection = _transactionsCollection.Items;
                        break;
                    case FilterEnum.IDS_PENDIRECTOR_FILTER:
                        theCollection = from t in _transactionsCollection.Items where t is TransactionsPenDirectorTrans select t;
                        break;
                    case FilterEnum.IDS_PENKEYLOADER_FILTER:
                        theCollection = from t in _transactionsCollection.Items where t is TransactionsPenKeyloaderTrans select t;
                        break;
                    case FilterEnum.IDS_PENUPGRADER_FILTER:
                        theCollection = from t in _transactionsCollection.Items where t is TransactionsPenUpgraderTrans select t;
                        break;
                    case FilterEnum.IDS_REPOST_FILTER:
                        theCollection = from t in _transactionsCollection.Items where t is RepostTransactionType select t;
                        break;
                    case FilterEnum.IDS_SHIPMENTMODE_FILTER:
                        theCollection = from t in _transactionsCollection.Items where t is TransactionsShipmentModeTrans select t;
                        break;
                    default:
                        return null;
                }
            }

            return theCollection;
        }

        #endregion

        #region Event handlers

        private void clearLogBtn_Click(object sender, EventArgs e)
        {
            if (transactionsList.Items.Count > 0 && MessageBox.Show(this.DELETE_ACTION, this.DELETE_TITLE, MessageBoxButtons.YesNo) == DialogResult.Yes)
            {
                // The table and the cached collection are cleared only if the log reports that its
                // clear succeeded. Otherwise the rows stay and a message is logged.
                if (JobRouter.Instance.TransactionLog != null && JobRouter.Instance.TransactionLog.ClearAllTransactionLogs())
                {
                    transactionsList.Items.Clear();
                    _transactionsCollection = null;
                    this.ConfigureUI();
                }
                else
                {
                    FileLoggerImpl.Instance.info("Could not clear the logs: transactionLog is not existing or is not set.");
                }
            }
        }

        private void exportBtn_Click(object sender, EventArgs e)
        {
            if (JobRouter.Instance.TransactionLog != null && transactionsList.Items.Count > 0)
            {
                // Hands the save dialog and the log's file path to Utils.ExportTransactionLog.
                // Export is skipped when the table is empty or there is no log.
                Utils.ExportTransactionLog(exportLogFileDlg, JobRouter.Instance.TransactionLog.TransactionLogPath);
            }
        }

        private void filterComboBox_SelectedIndexChanged(object sender, EventArgs e)
        {
            IEnumerable theCollection = FilterCollection(GetFilterComboboxSelectionAsEnum());
            AddTransactionsTotable(theCollection);
        }

        private FilterEnum GetFilterComboboxSelectionAsEnum()
        {
            // Depends on the combo items being in FilterEnum order, which UpdateFilterCombo
            // guarantees.
            return (FilterEnum)Enum.GetValues(typeof(FilterEnum)).GetValue(filterComboBox.SelectedIndex);
        }

        /// <summary>
        /// The designer also makes this button the CancelButton, so pressing Esc closes the form as
        /// well.
        /// </summary>
        private void okBtn_Click(object sender, EventArgs e)
        {
            this.Close();
        }

        private void TransactionForm_Shown(object sender, EventArgs e)
        {
            Width = Width + 1; // Workaround to force the width of the columns to be recalculated.
            ConfigureUI();
        }

        private void TransactionForm_FormClosing(object sender, FormClosingEventArgs e)
        {
            // Detaching from the JobRouter singleton's event stops a closed form from still
            // receiving new transactions. Removing it with a new delegate works because delegates
            // compare equal by target and method.
            if (JobRouter.Instance.TransactionLog != null)
            {
                JobRouter.Instance.TransactionLog.TransactionAdded -= new EventHandler<TransactionManager.TransactionEventArgs>(TransactionLog_transactionAdded);
            }

            _localizationManager.ChangeLanguage -= new ChangeLanguageEvent(localizationManager_ChangeLanguage);
        }

        /// <summary>
        /// Set by callers before the form is shown or refreshed. ConfigureUI consumes it and resets
        /// it to -1.
        /// </summary>
        public int HiglightedTrnsId { get; set; }

        private void repostFailedPostsBtn_Click_1(object sender, EventArgs e)
        {
            // Reuses the main form's single repost dialog. Its items are refreshed only when it is
            // hidden and no repost is running; a dialog that is already visible is simply brought
            // to the front.
            RepostDialog repostDialog = penDirectorApp.MainForm.GetRepostDialog();
            if (!repostDialog.Visible)
            {
                if (!repostDialog.IsReposting())
                {
                    repostDialog.UpdateRepostItems();
                }
                repostDialog.Show();
            }
            else
            {
                repostDialog.BringToFront();
            }
        }

        private void TransactionForm_Activated(object sender, EventArgs e)
        {
            // The repost button's state is rechecked each time the form is activated.
            repostFailedPostsBtn.Enabled = RepostDialog.IsAnythingToPost(CommonLogging.FileLoggerImpl.Instance);
        }

        private void TransactionForm_Load(object sender, EventArgs e)
        {
            // Runs before Shown and scrolls so the newest row, the last one added, is visible.
            if (transactionsList.Items.Count > 0)
            {
                transactionsList.EnsureVisible(transactionsList.Items.Count - 1);
            }
        }

        #endregion

    }
}
