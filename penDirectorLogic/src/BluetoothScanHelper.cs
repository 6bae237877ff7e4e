/*
 * Runs a Bluetooth device scan on a background task and hands the result back on the caller's
 * synchronization context. ScanDevices starts the scan, and a continuation stores the list and
 * calls back. StopScanning cancels that continuation and stops the service.
 */
using System;
using System.Collections.Generic;
using System.Threading;
using System.Threading.Tasks;

namespace penDirectorLogic {
  public class BluetoothScanHelper {
    private Evmetix.Bluetooth.Pairing.BluetoothService _btService;
    private List<PenDirectorBTDevice> _devices = null;

    private Task<List<PenDirectorBTDevice>> _scanTask;
    /// <summary>
    /// Created once and never replaced, so after StopScanning the continuation of any later scan is
    /// skipped as well.
    /// </summary>
    private CancellationTokenSource _ctSrc;

    public BluetoothScanHelper() {
      _ctSrc = new CancellationTokenSource();

      _btService = new Evmetix.Bluetooth.Pairing.BluetoothService();
    }

    public List<PenDirectorBTDevice> ScannedDevices {
      get {
        return _devices;
      }
    }

    public bool RunningScanTask {
      get {
        // A task that is still waiting to start reports Running as false.
        return _scanTask != null && _scanTask.Status == TaskStatus.Running;
      }
    }

    public void ScanDevices(Action scanCompleted) {

      _scanTask = Task.Factory.StartNew<List<PenDirectorBTDevice>>(() => {
        return BluetoothManager.Instance.ScanDevices(_btService);
      });

      // FromCurrentSynchronizationContext needs a thread with a synchronization context and throws
      // without one. A cancelled token skips the continuation, so scanCompleted is not called.
      _scanTask.ContinueWith((res) => {
        _devices = res.Result;
        scanCompleted();
      }, _ctSrc.Token, TaskContinuationOptions.NotOnCanceled, TaskScheduler.FromCurrentSynchronizationContext());
    }

    public void StopScanning() {
      _ctSrc.Cancel();
      _btService.StopScanning();
    }
  }
}
