using System;
using Evmetix.Live.PenAccess.Client;
using System.Collections.Generic;
using System.Text;
using System.IO;
using Evmetix.LogInterface;
using Evmetix.nPGCAdapter;
using Evmetix.GenericStreamer;
using System.Linq;

namespace penDirectorLogic
{
  /// <summary>
  /// Represents a penDirector task: read some data from document and load it to application.
  /// </summary>
  internal abstract class ConfigurationTask : penDirectorTask
  {
    protected bool _encrypted;
    protected PenDirectorTransactionTypePgc _transactionReport;
    protected penDirectorConfiguration _configuration;
    protected List<string> _CopiedFiles;

    /// <summary>
    /// file type that accesses data in file name, see FilePathForPoster
    /// </summary>
    protected string _fileType = "";

    /// <summary>
    /// Both statuses start as NA and stay NA when the task has nothing to handle.
    /// </summary>
    public ConfigurationTask(penDirectorConfiguration conf, ILogger logger)
      : base(logger)
    {
      _configuration = conf;
      _encrypted = false;
      _transactionReport = new PenDirectorTransactionTypePgc();
      _transactionReport.PGCCreationStatus = StatusType.NA;
      _transactionReport.PGCPostStatus = StatusType.NA;
      _transactionReport.ConfigurationName = _configuration.Name;
      _transactionReport.Type = PGCTypes.STANDARD;
      _CopiedFiles = new List<string>();
    }

    /// <summary>
    /// Gets the name of the configuration this task is about.
    /// </summary>
    public string ConfigurationName
    {
      get
      {
        return _configuration.Name;
      }
    }

    public override bool FilterData(IPenData[] penData)
    {
      // This method is only called from derived class if the array contains 
      // more than one item i.e. audio data augmented to the original binary. 
      return true;
    }

    /// <summary>
    /// Returns false when the configuration has no subscribed addresses, when no page matches, or
    /// when extraction yields nothing. An exception marks creation FAILED and is rethrown.
    /// </summary>
    public override bool FilterData(byte[] penData)
    {
      try
      {
        PenDataWrapper data = new PenDataWrapper(penData);
        string[] subscribedAddresses = _configuration.SubscribedAdressesData.StringAdresses;
        if (subscribedAddresses == null || subscribedAddresses.Length == 0)
        {
          return false;
        }

        PageAddressesList handled = new PageAddressesList(data.PagesToExtract());
        bool found = false;
        foreach (string s in subscribedAddresses)
        {
          PageAddress pa = new PageAddress(s);
          // A page matching several subscribed addresses is added once per match, so the list can
          // hold repeats.
          foreach (PageAddress pahandled in handled)
          {
            if (pahandled.IslogicallyEqual(pa))
            {
              found = true;
              _handledPageAddressList.Add(pahandled.ToString());
            }
          }
        }
        if (!found)
        {
          return false;
        }

        // Matched addresses are already recorded even if this extraction turns out empty.
        _dataToHandle = data.Extract(subscribedAddresses);
        if (_dataToHandle == null || _dataToHandle.Length == 0)
        {
          return false;
        }
      }
      catch (Exception ex)
      {
        _logger.error("Failed to extract data", ex);
        _transactionReport.PGCCreationStatus = StatusType.FAILED;
        throw;
      }
      return true;
    }

    public virtual bool Encrypted
    {
      set
      {
        _encrypted = value;
      }
      get
      {
        return _encrypted;
      }
    }

    /// <summary>
    /// Executes this task i.e. writes data to file and posts it to application if needed
    /// </summary>
    public override void Execute()
    {
      // With neither PGC data nor binary data, nothing is stored, posted or reported.
      if (_dataToHandle == null && _binarydataToHandle.Count == 0)
        return;

      _transactionReport.Type = _encrypted ? PGCTypes.ENCRYPTED : PGCTypes.STANDARD;

      //if posting type is adppPost (and no other posting telegram) and store file is specified,
      //  save pgc to file before posting
      if (_configuration.TransferData.Type == TransferProperties.TransferType.adppPost
        && _configuration.TransferData.StoreFile.BoolValue)
      {
        // For adppPost with StoreFile set, the file is stored before posting is attempted.
        SaveToFile();
      }

      // Posting runs for every transfer type. Without a poster, the post status ends as NA.
      PostFile();

      //if posting type is post (and no other posting telegram) and a poster was used,
      //  save pgc to file if needed
      if (_configuration.TransferData.Type == TransferProperties.TransferType.simplePost
        && _transactionReport.PGCPostStatus != StatusType.NA)
      {
        // If posting did not fail, or the global sync settings are set in a way 
        // that storing to files is desired in case of failed post.
        if (_transactionReport.PGCPostStatus != StatusType.FAILED
            || (bool)penDirectorSettings.Instance.GetProperty("StoreToPcIfPostFailed"))
        {
          SaveToFile();
        }
      }

      // Builds "A; B; " with a trailing separator after every page.
      StringBuilder adds = new StringBuilder();
      foreach (string page in _handledPageAddressList)
      {
        adds.Append(page + "; ");
      }
      _transactionReport.PageAddresses = adds.ToString();
    }

    /// <summary>
    /// Implement the posting for file configuration.
    /// </summary>
    private void PostFile()
    {      
      penDirectorPoster poster=null;

      List<string> copiedfilesToPost = new List<string>();
      // A fresh GUID directory per post keeps copies from different tasks apart. GetTempPath
      // already ends with a separator.
      string temporaryDataFileDirectory = Path.GetTempPath() + Guid.NewGuid();
      try
      {

        foreach (IPenData datafile in _binarydataToHandle)
        {
          copiedfilesToPost.Add(datafile.SaveToFile(temporaryDataFileDirectory));
        }

        // Reset before looking up the poster so that a missing poster reports NA.
        _transactionReport.PGCPostStatus = StatusType.NA;
        poster = _configuration.TransferData.GetPoster();

        if (poster != null)
        {
          poster.Encrypted = _encrypted;

          if (poster.PostData(_dataToHandle, copiedfilesToPost.ToArray()))
          {
            _transactionReport.PGCPostStatus = StatusType.SUCCESS;

            foreach (string file in copiedfilesToPost)
            {
              // Only file names are kept here, since the temporary copies are deleted below.
              _CopiedFiles.Add(Path.GetFileName(file));
            }
          }
          else
          {
            _transactionReport.PGCPostStatus = StatusType.FAILED;
          }
        }
      }
      catch (Exception ex)
      {
        _transactionReport.PGCPostStatus = StatusType.FAILED;
        _logger.error("Failed to post file", ex);
      }
      // Runs whether posting succeeded, failed or threw.
      penDirectorTask.CleanCopiedFiles(copiedfilesToPost, temporaryDataFileDirectory);
    }

    private void SaveToFile()
    {
      // Try to create the directory.
      try
      {
        DirectoryInfo di = new DirectoryInfo(_configuration.TransferData.StorageFolder.StringValue);
        if (!di.Exists)
        {
          // A failure here is ignored. The file write below then fails and reports it.
          di.Create();
        }
      }
      catch { }

      string _FilePath = _configuration.MakeUpFilePath(_fileType);
      // Binary files are saved only if the PGC write did not fail.
      if (!SavePgcToFile(_FilePath))
      {
        return;
      }

      if (_binarydataToHandle != null && _binarydataToHandle.Count > 0)
      {
        SaveBinaryToFile();
      }
    }

    private bool SavePgcToFile(string filePath)
    {
      try
      {
        // With no PGC data this returns true without writing anything, and the status stays
        // untouched.
        if (_dataToHandle != null)
        {
          File.WriteAllBytes(filePath, _dataToHandle);
          _transactionReport.PGCCreationStatus = StatusType.SUCCESS;
          _transactionReport.FileName = filePath;

        }
      }
      catch (Exception ex)
      {
        // Cleared so a failed write does not report pages as handled.
        _handledPageAddressList.Clear();
        _transactionReport.PGCCreationStatus = StatusType.FAILED;
        _logger.error(String.Format("Failed to save file {0}", filePath), ex);
        return false;
      }
      return true;
    }

    private void SaveBinaryToFile()
    {
      // Try to create the directory, if not already done above.
      try
      {
        if (_configuration._BinDirectoryName == null)
        {
          _configuration.MakeUpFilePath(_fileType);
        }
        DirectoryInfo di = new DirectoryInfo(_configuration._BinDirectoryName);
        if (!di.Exists)
        {
          di.Create();
        }
      }
      catch { }

      // Save binary data.
      try
      {
        foreach (IPenData datafile in _binarydataToHandle)
        {
          _CopiedFiles.Add(datafile.SaveToFile(_configuration._BinDirectoryName));
        }
        _transactionReport.PGCCreationStatus = StatusType.SUCCESS;
      }
      catch (Exception ex)
      {
        _logger.error("Failed to copy binary files", ex);

        _handledPageAddressList.Clear();
        // On failure, the PGC file written just before is removed so no partial result stays on
        // disk.
        _transactionReport.PGCCreationStatus = StatusType.FAILED;
        //Clean up incomplete PGC file.
        try
        {
          if (!String.IsNullOrEmpty(_transactionReport.FileName) && File.Exists(_transactionReport.FileName))
          {
            File.Delete(_transactionReport.FileName);
          }
        }
        catch (Exception )
        {
          // If the file can't be deleted then we aren't in a completed failed state but still a failed state as there is an incomples pgc file on the disk.
        }
        penDirectorTask.CleanCopiedFiles(_CopiedFiles, _configuration._BinDirectoryName);
      }
    }
  }
}
