/*
 * Hands a pen's page data and any binary attachments to the PC SDK notification API and records
 * which pages subscribers handled. FilterData keeps the bytes and, once, the pen serial and page
 * addresses. Execute copies the binaries to a temporary folder, calls the notifier and removes the
 * copies. It then fills the notification report that UpdateReport attaches to the transaction.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.IO;
using nPCSDKNotificationAPI;
using Evmetix.LogInterface;
using Evmetix.nPGCAdapter;

namespace penDirectorLogic
{
  internal class NotificationTaskBase : penDirectorTask
  {
    protected PenDirectorTransactionTypeNotification _transactionReport;
    protected EvmetixPCSDKNotification _notifier;
    protected string _penSerial;
    protected string[] _pageAddressList;

    public NotificationTaskBase(ILogger logger) : base(logger)
    {
      _transactionReport = new PenDirectorTransactionTypeNotification();
      _notifier = new EvmetixPCSDKNotification();
    }
    public override bool FilterData(byte[] penData)
    {
      _dataToHandle = penData;

      // Strip out the penSerial, so we dont need to parse the pgc repeatedly.
      if (_penSerial == null || _pageAddressList == null)
      {
        // Parsed only while the serial or the page list is unset, so later calls keep the serial
        // and pages of the first data seen.
        PenDataWrapper data = new PenDataWrapper(_dataToHandle);
        _penSerial = data.GetPenSerial();
        _pageAddressList = data.PagesToExtract();
      }
      return true;
    }
    public override void Execute()
    {
      _transactionReport.Status = StatusType.SUCCESS;

      // Add binary extractions to the dictionary mapping, doesnt matter which pageaddresses they are coupled with, thus we just put
      // the first one.
      Dictionary<string, string[]> binaryLinkageMapping = new Dictionary<string, string[]>();
      
      string temporaryDataFileDirectory = Path.GetTempPath() + Guid.NewGuid();
      List<string> copiedfilesToSend = new List<string>();
      foreach (Evmetix.Live.PenAccess.Client.IPenData datafile in _binarydataToHandle)
      {
        string filepath = datafile.SaveToFile(temporaryDataFileDirectory);
        copiedfilesToSend.Add(filepath);
        // Keyed by the binary's first page address; two binaries sharing that address leave only
        // the later file in the map.
        binaryLinkageMapping[datafile.GetPageAddresses()[0].ToString()] = new string[1]{filepath};
      }

      int errorCode = 0;

      if (_dataToHandle == null)
      {
        // Milliseconds since 1970-01-01, counted from local time: 10,000 ticks make one
        // millisecond.
        long timestamp = (DateTime.Now.Ticks - new DateTime(1970, 1, 1).Ticks) / 10000L;

        // With no page data, a placeholder PGC buffer built from the serial and timestamp is sent
        // in its place, along with the binary mapping.
        byte[] nonpgcbuff = (new Pgc(_penSerial, 0, timestamp, "Dummy")).GetPGCBuffer();
        errorCode = _notifier.notificationUploadPagesAndNotifySubscribers(_penSerial, _pageAddressList, nonpgcbuff, nonpgcbuff.Length, binaryLinkageMapping);
      }
      else
      {
        errorCode = _notifier.notificationUploadPagesAndNotifySubscribers(_penSerial, _pageAddressList, _dataToHandle, _dataToHandle.Length, binaryLinkageMapping);  
      }
      // Runs before the error check, so the temporary copies are removed whether or not the call
      // succeeded.
      penDirectorTask.CleanCopiedFiles(copiedfilesToSend, temporaryDataFileDirectory);

      if (errorCode != 0)
      {
        _logger.error(String.Format("Failed to notify pc sdk subscribers, error = {0}, pen serial {1}", errorCode, _penSerial));
        _transactionReport.Status = StatusType.FAILED;
        return;
      }

      string[] handled = _notifier.notificationGetAllHandledPagesList();
      _handledPageAddressList.AddRange(handled);
      
      // No handled pages turns a successful call into NA rather than SUCCESS.
      if (_handledPageAddressList.Count == 0)
      {
        _transactionReport.Status = StatusType.NA;
      }

      //calculate not subscribed
      PageAddressesList fromPGC = new PageAddressesList(_pageAddressList);
      PageAddressesList handledAddresses = new PageAddressesList(_handledPageAddressList.ToArray());
      StringBuilder adds = new StringBuilder();
      StringBuilder notSubs = new StringBuilder();
      foreach (PageAddress padd in fromPGC)
      {
        adds.Append(padd.ToString() + "; ");
        // Each page from the data goes into PGCPageInclude; those not among the handled addresses
        // also go into NotSubscribed, each followed by "; ".
        if (!handledAddresses.IncludesAddress(padd))
        {
          notSubs.Append(padd.ToString() + "; ");
        }
      }
      _transactionReport.PGCPageInclude = adds.ToString();
      _transactionReport.NotSubscribed = notSubs.ToString();
    }
    /// <summary>
    /// Throws InvalidCastException unless the report is a TransactionsPenDirectorTrans.
    /// </summary>
    public override void UpdateReport(ITransaction transactionReport)
    {
      ((TransactionsPenDirectorTrans)transactionReport).Notification = _transactionReport;
    }
    public override byte[] ObtainData(object objectToObtainDataFrom)
    {
      // No checksum validation is done for notifications.
      return null;
    }
    public override void Complete()
    {
    }
  }
}
