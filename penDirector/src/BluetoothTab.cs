/*
 * A settings-sheet page that lists the paired Bluetooth pens and lets the user add, rename or
 * remove them. RefreshList rebuilds both _devices and the list box from BluetoothManager. It runs
 * on load, on a sheet notify, when the radio goes up or down, after a remove or rename, and every
 * five seconds while the radio is up and no pairing scan is running. _devices and the list box
 * items are added in the same order, so a list box index selects the matching device directly.
 * Language and radio handlers are attached in the constructor and detached when the sheet sends
 * its destroy notification.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using Evmetix.LocalizationLibrary;
using penDirectorLogic;
using Evmetix.Bluetooth.Pairing;
using Extensions = penDirector.Extensions;

namespace penDirector
{

	/// <summary>
	/// Summary description For BluetoothTab.
	/// </summary>
	public class BluetoothTab : System.Windows.Forms.UserControl, ISheetPage
	{
		#region Constructor
		public BluetoothTab()
		{
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();
			// Both buttons stay disabled until RefreshList finds at least one paired device.
			removeBtn.Enabled = false;
			renameBtn.Enabled = false;

			_localizationManager = penDirectorApp.LocalizationManager;
			_localizationManager.ChangeLanguage += new ChangeLanguageEvent(this.localizationManager_ChangeLanguage);
			// Called once directly so the captions get localized text before any language change
			// is raised.
			this.localizationManager_ChangeLanguage();

			// Adding a pen needs the radio, and RadioStatusChange updates this state whenever the
			// radio goes up or down.
			addPenBtn.Enabled = BluetoothManager.Instance.RadioIsUp;
			BluetoothManager.Instance.RadioDown += RadioStatusChange;
			BluetoothManager.Instance.RadioUp += RadioStatusChange;

			// At regular intervals, check for changes (like physical buttons on USB device)
			_refreshTimer = new System.Windows.Forms.Timer
			{
				Interval = 5000
			};
			// A Windows Forms timer raises Tick on the UI thread, here every 5000 ms.
			_refreshTimer.Tick += new EventHandler(_refreshTimer_Tick);
			_refreshTimer.Start();
		}
		#endregion

		#region Dispose
		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		override protected void Dispose( bool disposing )
		{
            // The tick handler checks _refreshTimer for null under this same lock before stopping
            // or restarting it, so a tick that races with disposal finds null and does not restart
            // the timer.
            lock (this)
            {
                _refreshTimer.Stop();
                _refreshTimer = null;
			}
		    if( disposing && components != null )
			{
				components.Dispose();
			}
			base.Dispose( disposing );
		}
		#endregion

		#region Event Functions

		/// <summary>
		/// The timer is stopped while the refresh runs so ticks cannot pile up, and it is started
		/// again afterwards. The refresh is skipped while a pairing scan is flagged as running. Any
		/// exception from the refresh is swallowed, so the timer keeps going.
		/// </summary>
		private void _refreshTimer_Tick(object sender, EventArgs e)
		{
            if (!BluetoothManager.Instance.RadioIsUp) return;

            lock (this)
            {
                if (_refreshTimer != null)
                {
                    _refreshTimer.Stop();
                }
            }
			if (!BluetoothManager.Instance.IsRunningScan())
			{
                Extensions.InvokeOnOtherThreadIfRequired(this, new MethodInvoker(delegate
				{
					try
					{
                        object o = m_pairedPensListBox.SelectedItem;
					    // Passing the selected name lets RefreshList select the same pen again
					    // after rebuilding the list; if nothing was selected, null is passed and
					    // the first entry is chosen.
					    RefreshList(o as string);
					}
					catch { }
                }));
			}
            lock (this)
            {
                if (_refreshTimer != null)
                {
                    _refreshTimer.Start();
				}
			}
		}

		/// <summary>
		/// Radio events may arrive off the UI thread, so the refresh and button update are
		/// marshalled before they touch any controls.
		/// </summary>
		private void RadioStatusChange()
		{
			Extensions.InvokeOnOtherThreadIfRequired(this, new MethodInvoker(delegate
			{
				RefreshList();
				addPenBtn.Enabled = BluetoothManager.Instance.RadioIsUp;
			}));
		}
		#endregion

		#region Localization Funcitons
		// A new language has been chosen.
		private void localizationManager_ChangeLanguage()
		{
			pairedPensLabel.Text = _localizationManager.GetString("ID_PENDEVICES_PAIRED_PENS");
			renameBtn.Text = _localizationManager.GetString("ID_PENDEVICES_BUTTONRENAME");
			removeBtn.Text = _localizationManager.GetString("ID_PENDEVICES_BUTTONREMOVE");
			addPenBtn.Text = _localizationManager.GetString("ID_PENDEVICES_ADD_PEN");
		}
		#endregion

		#region Parent handling (ISheetPage interface)

		public bool InitializeData(IPagesSheet pagesOwner )
		{
			this.pagesOwner = pagesOwner;			

			return true;
		}

		public string GetName()
		{
			// Returns a string-table key for the page title, not the display text.
			return "ID_PENDEVICES_TITLE";
		}

		public UserControl GetLayoutControl()
		{
			return this;
		}

		public bool VerifyData()
		{
			return true;
		}

		public bool ApplyData()
		{
			return true;
		}

		public bool IsModified()
		{
			return false;
		}

		public void Cancel()
		{
		}

		/// <summary>
		/// A notify event rebuilds the list. A destroy event detaches this page from the language
		/// manager and the singleton BluetoothManager, so their events no longer reach it. The
		/// method returns null in every case.
		/// </summary>
		public Object Notify( Object sender, SheetPageNotifyArgs args )
		{
			if (args != null)
			{
				switch (args.Event)
				{
					case SheetPageNotifyArgs.SheetPageEvent.SheetPageNotify:
						RefreshList();
						break;

					case SheetPageNotifyArgs.SheetPageEvent.SheetPageDestroy:
                        _localizationManager.ChangeLanguage -= new ChangeLanguageEvent(this.localizationManager_ChangeLanguage);
						BluetoothManager.Instance.RadioDown -= RadioStatusChange;
						BluetoothManager.Instance.RadioUp -= RadioStatusChange;
						break;
				}
			}

			return null;
		}

		public void ActivePage( IPagesSheet pageSheet )
		{
		}
		#endregion

		#region Event Functions

		private void addPenBtn_Click(object sender, System.EventArgs e)
		{
			
			// The scan flag is set after the dialog is shown, so further clicks do nothing while
			// it stays set; the tick handler also skips refreshing during that time.
			if(!BluetoothManager.Instance.IsRunningScan())
			{
				PairDeviceStart m_pairDeivceDlg;
				m_pairDeivceDlg = new PairDeviceStart(this);
				m_pairDeivceDlg.Show();

				BluetoothManager.Instance.SetRunningScan(true);
			}
		}


		private void removeBtn_Click(object sender, System.EventArgs e)
		{
			PenDirectorBTDevice btDevice;
			lock (m_pairedPensListBox)
			{
				int selectedIndex = m_pairedPensListBox.SelectedIndex;
				// This lookup relies on _devices and the list box items being in the same order.
				// With no selection or no devices, the method returns without prompting.
				if (selectedIndex >= 0 && _devices.Count > 0)
				    btDevice = _devices[selectedIndex];
				else
				    return;
			}

			DialogResult promptResult = MessageBox.Show(_localizationManager.GetString("IDC_REMOVE_PEN_ACTION"), 
				_localizationManager.GetString("IDS_REMOVE_PEN"), MessageBoxButtons.YesNo);
			if (promptResult == DialogResult.Yes)
			{
				// The list is rebuilt with no name, so the selection falls back to the first
				// remaining pen.
				BluetoothManager.Instance.RemoveDevice(ref btDevice);				
				this.RefreshList();
			}

		}
		#endregion

		#region General Functions

		/// <summary>
		/// Replaces _devices with a fresh query, then refills the list box in the same order. The
		/// entry whose Name equals name is selected, and the last one wins if names repeat. If no
		/// entry matches, the first entry is selected. For example, with pens A, B and C, the name
		/// "B" selects index 1, while "D" or null selects index 0.
		/// </summary>
		public void RefreshList(string name = null)
		{
			_devices = BluetoothManager.Instance.GetPairedDevices(new BluetoothService());
			
			lock (m_pairedPensListBox)
			{
				m_pairedPensListBox.Items.Clear();

				for (int i = 0; i < _devices.Count; ++i)
				{
					int index = m_pairedPensListBox.Items.Add(_devices[i].Name);
					if (name == _devices[i].Name)
						{	m_pairedPensListBox.SelectedIndex = index;}
				}

				// Rename and remove are only possible when at least one device is listed.
				renameBtn.Enabled = removeBtn.Enabled  = (_devices.Count > 0);
				if (_devices.Count > 0 && m_pairedPensListBox.SelectedItem == null)
				{
					m_pairedPensListBox.SelectedIndex = 0;
				}
				this.Refresh();

				if (m_pairedPensListBox.Items.Count == 0)
				{
					removeBtn.Enabled = false;
					renameBtn.Enabled = false;
				}
			}
		}

		private void renameBtn_Click(object sender, EventArgs e)
		{
			ShowRenameDialog();
		}

		/// <summary>
		/// A double-click opens the same rename dialog as the button, but only when the list has
		/// entries.
		/// </summary>
		private void m_pairedPensListBox_MouseDoubleClick(object sender, MouseEventArgs e)
		{
			if (m_pairedPensListBox.Items.Count > 0)
				this.ShowRenameDialog();
		}

		/// <summary>
		/// The selected device is passed to the dialog by ref, and the list is rebuilt only when
		/// the dialog returns OK.
		/// </summary>
		private void ShowRenameDialog()
		{
			PenDirectorBTDevice btDevice;
			lock (m_pairedPensListBox)
			{
				if (m_pairedPensListBox.SelectedIndex > -1)
					btDevice = _devices[m_pairedPensListBox.SelectedIndex];
				else
					return;
			}

			RenameDevice renameDevDialog = new RenameDevice(ref btDevice);
			DialogResult dialogResult = renameDevDialog.ShowDialog();
			if (DialogResult.OK == dialogResult)
				this.RefreshList();				
		}

		#endregion

		#region Data Members
		private Evmetix.LocalizationLibrary.LanguageManager _localizationManager;
		/// <summary>
		/// Index-aligned with m_pairedPensListBox items; the whole list is replaced on every
		/// refresh.
		/// </summary>
		private List<PenDirectorBTDevice> _devices;
		/// <summary>
		/// Set to null in Dispose, which tells the tick handler not to stop or restart it.
		/// </summary>
		private System.Windows.Forms.Timer _refreshTimer;
		private IPagesSheet pagesOwner;

		private System.ComponentModel.IContainer components;
		private System.Windows.Forms.ListBox m_pairedPensListBox;
		private System.Windows.Forms.Label pairedPensLabel;
		private System.Windows.Forms.Button renameBtn;
		private System.Windows.Forms.Button removeBtn;
		private System.Windows.Forms.Button addPenBtn;
		#endregion

		/// <summary>
		/// Fills the list when the control is first loaded.
		/// </summary>
		private void BluetoothTab_Load(object sender, EventArgs e)
		{
			this.RefreshList();
		}

		#region Component Designer generated code
		private void InitializeComponent()
		{
			this.m_pairedPensListBox = new System.Windows.Forms.ListBox();
			this.pairedPensLabel = new System.Windows.Forms.Label();
			this.renameBtn = new System.Windows.Forms.Button();
			this.removeBtn = new System.Windows.Forms.Button();
			this.addPenBtn = new System.Windows.Forms.Button();
			this.SuspendLayout();
			// 
			// m_pairedPensListBox
			// 
			this.m_pairedPensListBox.FormattingEnabled = true;
			this.m_pairedPensListBox.Location = new System.Drawing.Point(13, 37);
			this.m_pairedPensListBox.Name = "m_pairedPensListBox";
			this.m_pairedPensListBox.Size = new System.Drawing.Size(368, 264);
			this.m_pairedPensListBox.TabIndex = 0;
			this.m_pairedPensListBox.MouseDoubleClick += new System.Windows.Forms.MouseEventHandler(this.m_pairedPensListBox_MouseDoubleClick);
			// 
			// pairedPensLabel
			// 
			this.pairedPensLabel.AutoSize = true;
			this.pairedPensLabel.Location = new System.Drawing.Point(10, 21);
			this.pairedPensLabel.Name = "pairedPensLabel";
			this.pairedPensLabel.Size = new System.Drawing.Size(16, 13);
			this.pairedPensLabel.TabIndex = 1;
			this.pairedPensLabel.Text = "...";
			// 
			// renameBtn
			// 
			this.renameBtn.Location = new System.Drawing.Point(19, 319);
			this.renameBtn.Name = "renameBtn";
			this.renameBtn.Size = new System.Drawing.Size(75, 23);
			this.renameBtn.TabIndex = 1;
			this.renameBtn.Text = "...";
			this.renameBtn.UseVisualStyleBackColor = true;
			this.renameBtn.Click += new System.EventHandler(this.renameBtn_Click);
			// 
			// removeBtn
			// 
			this.removeBtn.Location = new System.Drawing.Point(100, 319);
			this.removeBtn.Name = "removeBtn";
			this.removeBtn.Size = new System.Drawing.Size(75, 23);
			this.removeBtn.TabIndex = 2;
			this.removeBtn.Text = "...";
			this.removeBtn.UseVisualStyleBackColor = true;
			this.removeBtn.Click += new System.EventHandler(this.removeBtn_Click);
			// 
			// addPenBtn
			// 
			this.addPenBtn.Location = new System.Drawing.Point(275, 319);
			this.addPenBtn.Name = "addPenBtn";
			this.addPenBtn.Size = new System.Drawing.Size(106, 23);
			this.addPenBtn.TabIndex = 3;
			this.addPenBtn.Text = "...";
			this.addPenBtn.UseVisualStyleBackColor = true;
			this.addPenBtn.Click += new System.EventHandler(this.addPenBtn_Click);
			// 
			// BluetoothTab
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.Controls.Add(this.addPenBtn);
			this.Controls.Add(this.removeBtn);
			this.Controls.Add(this.renameBtn);
			this.Controls.Add(this.pairedPensLabel);
			this.Controls.Add(this.m_pairedPensListBox);
			this.Name = "BluetoothTab";
			this.Size = new System.Drawing.Size(394, 500);
			this.Load += new System.EventHandler(this.BluetoothTab_Load);
			this.ResumeLayout(false);
			this.PerformLayout();
		}
		#endregion
	}
}
