/*
 * Keeps stroke data per pen in memory and mirrors it to a storage folder. LocalStrokes wraps one
 * pen's data in a PenDataWrapper, merges each new batch into it under a lock, and can write it to
 * a file named after the pen serial. LocalStrokesManager holds one LocalStrokes per serial.
 * ReadFromDisk fills that map from files in the folder through the factory, which reads the bytes
 * and builds the object. SaveToDisk deletes those files and writes each entry again.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.IO;

using Evmetix.LogInterface;

namespace penDirectorLogic
{
  /// <summary>
  /// This is where strokes are saved (and stored when wanted)
  /// </summary>
  public class LocalStrokes
  {
    protected PenDataWrapper _strokeData;
    protected ILogger _logger;
    protected string _penSerial;
    /// <summary>
    /// Guards _strokeData in AddStrokes, Reset and StoreToDisk; the RawData, StrokeSize and
    /// HasStrokes getters read it without taking the lock.
    /// </summary>
    protected object _internalSynchObject = new object(); // This should have been done on the data just to be exact - but keep it simple.

    protected static string isExt = ".isf";

    /// <summary>
    /// Starts with no data, so HasStrokes is false and RawData is null until AddStrokes is called.
    /// </summary>
    public LocalStrokes(ILogger logger, string penSerial)
    {
      _logger = logger;
      _penSerial = penSerial;
    }

    /// <summary>
    /// Here the serial is taken from the parsed data rather than passed in.
    /// </summary>
    public LocalStrokes(ILogger logger, byte[] strokeData)
    {
      _logger = logger;
      _strokeData = new PenDataWrapper(strokeData);
      _penSerial = _strokeData.GetPenSerial();
    }

    public void AddStrokes(byte[] strokeData)
    {
      // Add the strokes to the datastructure.
      try
      {
        // Parsed before the lock is taken; if parsing throws, the error is logged and the existing
        // data stays as it was.
        PenDataWrapper newstrokeData = new PenDataWrapper(strokeData);
        lock (_internalSynchObject)
        {
          // The first batch becomes the data as is; each later batch is merged into it.
          if (_strokeData == null)
          {
            _strokeData = newstrokeData;
          }
          else
          {
            _strokeData.Merge(newstrokeData);
          }
        }
      }
      catch (Exception e)
      {
        if (_logger != null)
        {
          _logger.error("LocalStrokes.AddStrokes - Failed.", e);
        }
      }
    }

    /// <summary>
    /// Resets the data object.
    /// </summary>
    public virtual void Reset()
    {
      lock (_internalSynchObject)
      {
        _strokeData = null;
      }
    }

    public virtual void StoreToDisk(string storageFolder)
    {
      try
      {
        lock (_internalSynchObject)
        {
          if (_strokeData != null)
          {
            // The path is built by plain concatenation with no separator added, so storageFolder
            // must end with one: folder "strokes\" and serial "A1" give "strokes\A1.isf".
            string filepath = storageFolder + _strokeData.GetPenSerial() + LocalStrokes.isExt;

            // Make sure the directory exists.
            if (!Directory.Exists(storageFolder))
            {
              // A creation error falls to the catch below and is logged; nothing is written when
              // _strokeData is null.
              Directory.CreateDirectory(storageFolder);
            }

            // Write data om disk.
            if (Directory.Exists(storageFolder))
            {
              File.WriteAllBytes(filepath, _strokeData.RawData);
            }
          }
        }
      }
      catch (Exception e)
      {
        if (_logger != null)
        {
          _logger.error(String.Format("LocalStrokes.StoreToDisk - Failed, folder: {0}", storageFolder), e);
        }
      }
    }

    public virtual byte[] RawData
    {
      get
      {
        if (_strokeData == null)
        {
          return null;
        }
        else
        {
          return _strokeData.RawData;
        }
      }
    }

    public virtual int StrokeSize
    {
      get
      {
        if (_strokeData == null || _strokeData.RawData == null)
        {
          return 0;
        }
        else
        {
          return _strokeData.RawData.Length;
        }
      }
    }
    
    public virtual bool HasStrokes
    {
      get
      {
        return (StrokeSize != 0);
      }
    }

    public string PenSerial
    {
      get
      {
        return _penSerial;
      }
    }
  }

  public class LocalStrokesFactory
  {
    protected ILogger _logger;
    protected LocalStrokesManager _manager;

    public LocalStrokesFactory(ILogger logger)
    {
      _logger = logger;
    }

    /// <summary>
    /// Returns null when the file is missing or reading fails; a read error is logged, not thrown.
    /// </summary>
    public byte[] GetDataFromFile(string filePath)
    {
      byte[] strokeData = null;
      try
      {
        FileInfo info = new FileInfo(filePath);
        if (info.Exists)
        {
          strokeData = System.IO.File.ReadAllBytes(filePath);
        }
      }
      catch (Exception ex)
      {
        if (_logger != null)
        {
          _logger.error(String.Format("LocalStrokesFactory.GetDataFromFile failed, file path {0}", filePath), ex);
        }
      }
      return strokeData;
    }

    /// <summary>
    /// Virtual, so a derived factory can change what ReadFromDisk builds from the bytes.
    /// </summary>
    public virtual LocalStrokes Create(byte[] data)
    {
      return new LocalStrokes(_logger, data);
    }


    public LocalStrokesManager Manager
    {
      get
      {
        return _manager;
      }
      set
      {
        _manager = value;
      }
    }
  }


  public class LocalStrokesManager
  {
    protected readonly string _storageFolder;
    protected Dictionary<string, LocalStrokes> _localStrokes;
    protected ILogger _logger;
    protected LocalStrokesFactory _factory;

    public LocalStrokesManager(ILogger logger, string storageFolder, LocalStrokesFactory factory)
    {
      _logger = logger;
      _storageFolder = storageFolder;
      _factory = factory;
      _localStrokes = new Dictionary<string, LocalStrokes>();
    }

    public LocalStrokes CreateLocalStrokes(string penSerial)
    {
      // The indexer replaces any entry already held for this serial, and the value of the
      // assignment, the new object, is returned.
      return _localStrokes[penSerial] = new LocalStrokes(_logger, penSerial);
    }


    /// <summary>
    /// Returns null, not an exception, for an unknown serial.
    /// </summary>
    public LocalStrokes GetLocalStrokes(string penSerial)
    {
      if (_localStrokes.ContainsKey(penSerial))
      {
        return _localStrokes[penSerial];
      }
      else
      {
        return null;
      }
    }

    public void ReadFromDisk()
    {
      try
      {
        if (Directory.Exists(_storageFolder))
        {
          // Scans only the top folder for files with the InteractivePgc extension; a missing
          // folder leaves the map unchanged.
          string[] isffiles = Directory.GetFiles(_storageFolder, "*" + InteractivePgc.Ext);
          string penSerial = "";
          foreach (string f in isffiles)
          {            
            // Each file is handled in its own try, so one unreadable or unparsable file is logged
            // and the rest still load.
            try
            {
              byte[] strokeData = null;
              LocalStrokes localStroke = null;

              // Read File
              strokeData = _factory.GetDataFromFile(f);

              // Parse to localstroke
              localStroke = _factory.Create(strokeData);

              if (localStroke != null)
              {
                penSerial = localStroke.PenSerial;

                // Make sure the stroke and pen are as we expect.
                if (!_localStrokes.Keys.Contains(penSerial))
                {
                  // When two files give the same serial, the one read first stays and later ones
                  // are dropped; entries already in the map are never replaced.
                  _localStrokes.Add(penSerial, localStroke);
                }
              }
            }
            catch (Exception ex)
            {
              if (_logger != null)
              {
                _logger.error(String.Format("LocalStrokesManager.ReadFromDisk failed to read file {0}", f), ex);
              }
            }
          }
        }
      }
      catch (Exception ex)
      {
        if (_logger != null)
        {
          _logger.error("LocalStrokesManager.ReadFromDisk failed", ex);
        }
      }
    }

    public void SaveToDisk()
    {
      try
      {
        // Delete all isf files - to make sure we dont read the same data twice.
        if (Directory.Exists(_storageFolder))
        {
          // Every matching file is deleted first, so a pen whose entry now has no strokes ends
          // with no file at all; delete failures are ignored.
          string[] isffiles = Directory.GetFiles(_storageFolder, "*" + InteractivePgc.Ext);
          foreach (string f in isffiles)
          {
            try
            {
              File.Delete(f);
            }
            catch
            {
            }
          }
        }

        // Write new ones.
        foreach (LocalStrokes localStrokes in _localStrokes.Values)
        {
          // StoreToDisk catches and logs its own errors, so one failing pen does not stop the
          // others.
          localStrokes.StoreToDisk(_storageFolder);
        }
      }
      catch (Exception ex)
      {
        if (_logger != null)
        {
          _logger.error("LocalStrokesManager.SaveToDisk failed", ex);
        }
      }
    }
  }
}
