/*
 * Wraps a Bluetooth pairing library behind one shared instance that scans, lists, pairs and
 * removes devices and keeps user-chosen device names in an ObexNames store. Subscribing to RadioUp
 * or RadioDown starts a background thread that polls the adapter every three seconds and raises
 * the matching event when the enabled state flips. Removing the last handler of both events
 * signals that thread to exit. Pairing and naming work on _currentDevice, which callers must set
 * before calling PairDevice or SaveDeviceName.
 */
using System;
using System.Collections.Generic;
using System.Threading;
using Evmetix.LogInterface;
using Evmetix.Bluetooth.Pairing;
using CommonLogging;

namespace penDirectorLogic
{

    
    public class BluetoothManager
    {
        /// <summary>
        /// Created on first read of Instance; the constructor is private, so that property is the
        /// only way to get an object.
        /// </summary>
        private static BluetoothManager _instance;	
        private Evmetix.LogInterface.ILogger _log;
        private ObexNames _obexNames;
        private object eventLock = new object();
        /// <summary>
        /// Target of PairDevice and SaveDeviceName; both dereference it without a null check.
        /// </summary>
        public PenDirectorBTDevice _currentDevice;
        private Thread _thread;
        /// <summary>
        /// Auto-reset handle that the polling thread waits on; setting it ends the loop.
        /// </summary>
        private EventWaitHandle _exitThreadWH;
        /// <summary>
        /// Last known adapter state, used by the polling loop to detect transitions; seeded in
        /// StartRadioChecking and updated by the two callbacks.
        /// </summary>
        private bool _radioUp = false;
        private bool _isScanRunning = false;

        private BluetoothManager()
        {
            _log = CommonLogging.FileLoggerImpl.Instance;
            _obexNames = new ObexNames(); 
        }        

        ~BluetoothManager()
        {
        }

        private void StartRadioChecking()
        {
            BluetoothService bsTemp = new BluetoothService();

            // Created before the thread starts so the loop never waits on an unassigned handle.
            _exitThreadWH = new EventWaitHandle(false, EventResetMode.AutoReset);
            // Seeding the current state means the first poll raises an event only if the state
            // actually changed after subscription.
            _radioUp = bsTemp.IsBTEnaled();

            _thread = new Thread(Thread_ChekBtState);
            _thread.IsBackground = true;
            _thread.Name = "CheckBluetooth";
            _thread.Start();
        }

        private void StopRadioChecking()
        {
            _exitThreadWH.Set(); //signal the thread to end
            // Clearing the reference lets the next subscription start a fresh thread.
            _thread = null;
        }

        private void Thread_ChekBtState()
        {
            while(true)
            {
                try
                {
                    // Doubles as the three-second poll delay and the exit check: a signal returns
                    // true at once and breaks the loop.
                    if (_exitThreadWH.WaitOne(3000, false))
                        break;

                    BluetoothService bsTemp = new BluetoothService();

                    bool radioState = bsTemp.IsBTEnaled();

                    if (radioState != _radioUp)
                    {
                        if (radioState)
                            RadioUpCallback();
                        else
                            RadioDownCallback();
                    }
                }
                catch
                {
                }
            }
        }

        private bool GetBtState()
        {
            BluetoothService bsTemp = new BluetoothService();

            return bsTemp.IsBTEnaled();
        }

        public static BluetoothManager Instance
        {
            // No locking here; two threads reading this at once on first use could each construct
            // an object.
            get
            {
                if(_instance == null)
                {
                    _instance = new BluetoothManager();
                }
                return _instance;
            }
        }

        /// <summary>
        /// Reads bytes 5 down to 0, so the array must hold at least six bytes and is printed in
        /// reverse order, e.g. {0x01,0x02,0x03,0x04,0x05,0x06} gives "06:05:04:03:02:01".
        /// </summary>
        public static string ConvertByteAddressToHexString(byte[] address)
        {
            string sAddress = "";
            for (int i = 5; i >= 0; i--)
            {
                sAddress += address[i].ToString("X2");
                if (i > 0)
                {
                    sAddress += ":";
                }
            }
            return sAddress;
        }    
        
        public event RadioDownDelegate RadioDown
        {
            add
            {
                lock (eventLock)
                {
                    _RadioDown += value;
                    // The first handler of either event starts polling; later ones reuse the
                    // running thread.
                    if (_thread == null)
                        StartRadioChecking();                    
                }
            }


            remove
            {
                lock (eventLock)
                {
                    _RadioDown -= value;

                    // Polling stops only once both events have no handlers left.
                    if (_RadioDown == null && _RadioUp == null)
                        StopRadioChecking();
                }
            }
        }

        public event RadioUpDelegate RadioUp
        {
            add
            {
                lock (eventLock)
                {
                    _RadioUp += value;
                    if (_thread == null)
                        StartRadioChecking();
                }
            }


            remove
            {
                lock (eventLock)
                {
                    _RadioUp -= value;

                    if (_RadioDown == null && _RadioUp == null)
                        StopRadioChecking();
                }
            }
        }

        private event RadioDownDelegate _RadioDown;
        private event RadioUpDelegate _RadioUp;

        public bool RadioIsUp
        {
            get
            {
                // Queries the adapter on every read rather than returning the cached _radioUp.
                return GetBtState();
            }
        }

        private void RadioDownCallback()
        {
            try
            {
                // State is updated before handlers run so the loop will not fire again for the
                // same transition.
                _radioUp = false;
                if (_RadioDown != null)
                    _RadioDown();
            }
            catch (Exception)
            {
            }
        }

        private void RadioUpCallback()
        {
            try
            {
                _radioUp = true;
                if (_RadioUp != null)
                    _RadioUp();
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Returns an empty or partial list instead of throwing when the library fails; the error
        /// is only logged.
        /// </summary>
        public List<PenDirectorBTDevice> ScanDevices(BluetoothService btService)
        {            
            List<PenDirectorBTDevice> deviceList = new List<PenDirectorBTDevice>();
            try
            {
                List<Evmetix.Bluetooth.Pairing.BluetoothDevice> devicesFound = btService.ScanDevices(BTPairingModuleSearchType.BTPMST_IN_RANGE);

                foreach (Evmetix.Bluetooth.Pairing.BluetoothDevice bt in devicesFound)
                {
                    PenDirectorBTDevice device = new PenDirectorBTDevice();
                    device.BTDevice = bt;
                    device.Name = bt.Name;
                    device.Address = bt.Address;
                    deviceList.Add(device);
                }                
            }
            catch (Exception ex)
            {
                _log.error(string.Format("Failed to scan devices: {0}", ex.Message));                                  
            }  
            return deviceList; 
        }

        public List<PenDirectorBTDevice> GetPairedDevices(BluetoothService btService)
        {
            List<PenDirectorBTDevice> deviceList = new List<PenDirectorBTDevice>();
            // Called outside the try, so a failure while reading stored names propagates to the
            // caller.
            _obexNames.ReadNames();
            try
            {
                List<Evmetix.Bluetooth.Pairing.BluetoothDevice> devicesPaired = btService.GetPairedDevices(BTPairingModuleSearchType.BTPMST_IN_RANGE);

                foreach (Evmetix.Bluetooth.Pairing.BluetoothDevice bt in devicesPaired)
                {                    
                    PenDirectorBTDevice device = new PenDirectorBTDevice();
                    device.BTDevice = bt;
                    device.Name = bt.Name;                 
                    device.Address = bt.Address;
                    PenDirectorBTDevice newDevice = new PenDirectorBTDevice();
                    // A stored name, when one exists for this device, replaces the name the
                    // library reported.
                    if (_obexNames.FindDevice(device, ref newDevice))
                        device.Name = newDevice.Name;
                    deviceList.Add(device);
                }
            }

            catch (Exception ex)
            {
                _log.error(string.Format("Failed to get paired devices: {0}", ex.Message));
            }
            return deviceList;
        }

        /// <summary>
        /// Returns an empty string when the local device has no name; otherwise a single line of
        /// labelled fields.
        /// </summary>
        public string GetLocalDeviceInfo(LocalDeviceInfo pDevice)
        {
            string info = "";

            if (pDevice.name != "")
            {
                info = info + "Name:" + pDevice.name + "  ";
                // BitConverter.ToString keeps array order with hyphens, e.g. "01-02-03-04-05-06",
                // unlike the reversed colon form of ConvertByteAddressToHexString.
                info = info + "Address:" + BitConverter.ToString(pDevice.address) + " ";
                info = info + "LMP Subversion:" + pDevice.lmpVersion.ToString() + "  ";
                string manufacturer;
                // Codes 0 to 15 map to fixed names; any other value becomes "Unknown
                // manufacturer".
                switch (pDevice.manufacturer)
                {
                    case 0: manufacturer = "ERICSSON"; break;
                    case 1: manufacturer = "NOKIA"; break;
                    case 2: manufacturer = "INTEL"; break;
                    case 3: manufacturer = "IBM"; break;
                    case 4: manufacturer = "TOSHIBA"; break;
                    case 5: manufacturer = "3COM"; break;
                    case 6: manufacturer = "MICROSOFT"; break;
                    case 7: manufacturer = "LUCENT"; break;
                    case 8: manufacturer = "MOTOROLA"; break;
                    case 9: manufacturer = "INFINEON"; break;
                    case 10: manufacturer = "CSR"; break;
                    case 11: manufacturer = "SILICON_WAVE"; break;
                    case 12: manufacturer = "DIGIANSWER"; break;
                    case 13: manufacturer = "TEXAS_INSTRUMENTS"; break;
                    case 14: manufacturer = "PARTHUS"; break;
                    case 15: manufacturer = "BROADCOM"; break;                    
                    default: manufacturer = "Unknown manufacturer"; break;
                }

                info = info + "Manufacturer: ";
                info = info + manufacturer + "  ";
            }
            return info;
        }

        /// <summary>
        /// Returns 0 on success and 1 on failure, logging the reason.
        /// </summary>
        public int PairDevice(string pPassKey)
        {
            int ret = 0;
            try
            {
                _currentDevice.BTDevice.Pair(pPassKey);
            }
            catch (EvmetixBTPairingExceptions ex)
            {
                // This one library error code is not treated as a failure, so the method still
                // returns 0 for it.
                if (ex.ErrorCode != EvmetixBTPairingLibraryError.EVMETIX_BT_LIBRARY_UNEXPECTED_BATTRANS_RESULT_WAIFORPAIR)
                {
                    ret = 1;
                    _log.error(string.Format("Failed to pair device: {0}", ex.Message));
                }
                
            }
            catch (Exception ex)
            {
                ret = 1;
                _log.error(string.Format("Failed to pair device: {0}", ex.Message));                
            }
            return ret;
        }

        public int PairDevice()
        {
            // An empty passkey is passed through to the library unchanged.
            return PairDevice("");
        }

        public void SaveDeviceName(string pDevicename)
        {
            // Unchanged names are skipped; a changed one is added to the store but, unlike
            // RenameDevice, SaveNames is not called here.
            if (_currentDevice.Name != pDevicename)
            {
                _currentDevice.Name = pDevicename;
                _obexNames.AddName(ref _currentDevice);
            }
        }

        public void RenameDevice(ref PenDirectorBTDevice device)
        {
            _obexNames.AddName(ref device);
            SaveNames();
        }

        public int RemoveDevice(ref PenDirectorBTDevice device)
        {
            int ret = 0;
            try
            {
                // The stored name is removed only after the library removal succeeds, since an
                // exception skips the next line.
                device.BTDevice.Remove();
                _obexNames.RemoveName(device);
            }
            catch (Exception ex)
            {
                ret = 1;
                _log.error(string.Format("Failed to remove device: {0}", ex.Message));                
            }
            return ret;
        }

        public void SaveNames()
        {
            _obexNames.SaveNames();
        }

        public void SetRunningScan(bool pIsRunning)
        {
            // Plain flag for callers to share scan status; this class does not read it elsewhere.
            _isScanRunning = pIsRunning;
        }

        public bool IsRunningScan()
        {
            return _isScanRunning;
        }
    }
}
