/*
 * Base for the units of work a job runs on pen data: FilterData decides whether a task takes the
 * data and stores it, Execute acts on it, and UpdateReport writes the results into the
 * transaction.
 */
using System.IO;
using System.Collections.Generic;
using Evmetix.LogInterface;
using System;

namespace penDirectorLogic
{
  internal abstract class penDirectorTask
  {
    protected List<Evmetix.Live.PenAccess.Client.IPenData> _binarydataToHandle = new List<Evmetix.Live.PenAccess.Client.IPenData>();
    protected byte[] _dataToHandle;
    protected ILogger _logger;
    protected List<string> _handledPageAddressList;
    /// <summary>
    /// Returns the live list, so callers see and can change the task's own entries.
    /// </summary>
    public List<string> HandledAddresses
    {
      get
      {
        return _handledPageAddressList;
      }
    }

    public string PenSerial
    {
      get;
      set;
    }

    public penDirectorTask(ILogger logger)
    {
      _logger = logger;
      _handledPageAddressList = new List<string>();
    }

    /// <summary>
    /// Tasks refuse arrays of binary pen data unless a subclass overrides this.
    /// </summary>
    public virtual bool FilterData(Evmetix.Live.PenAccess.Client.IPenData[] penDataArray)
    {
      return false;
    }
    public virtual bool FilterData(byte[] penData)
    {
      _dataToHandle = penData;
      return true;
    }
    public abstract byte[] ObtainData(object objectToObtainDataFrom);
    public abstract void Execute();
    public abstract void Complete();
    public abstract void UpdateReport(ITransaction transactionReport);

    /// <summary>
    /// Cleans up the files automatically copied to temporary location when posting. 
    /// </summary>
    /// <param name="copiedfiles">Copied files</param>
    internal static void CleanCopiedFiles(List<string> copiedfiles, string directory)
    {
      foreach (string file in copiedfiles)
      {
        try
        {
          File.Delete(file);
        }
        catch (Exception)
        {
        }
      }

      // If Directory exists, delete directory
      try
      {
        if (Directory.Exists(directory))
        {
          // Directory.Delete without recursion only removes an empty folder; if any file could not
          // be deleted above, the folder stays and the error is ignored.
          Directory.Delete(directory);
        }
      }
      catch (Exception)
      {
      }
    }
  }
}
