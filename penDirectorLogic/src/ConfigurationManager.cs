using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml;
using System.IO;
using Evmetix.LogInterface;
using Evmetix.Live.PenAccess.Client;

namespace penDirectorLogic
{
  /// <summary>
  /// Loads, changes and saves the penDirector configurations.
  /// </summary>
  public class ConfigurationManager
  {
    /// <summary>
    /// Created lazily on first access to Instance, with no lock, and then kept for the life of the
    /// process.
    /// </summary>
    private static ConfigurationManager instance;
    private ILogger _logger;
    /// <summary>
    /// The path starts with a backslash because it is appended directly to a special folder path.
    /// It is used under both the per-user and the all-users application data folders.
    /// </summary>
    private string _ConfFileRelPath = @"\Inkvendor\penDirector\penDirectorConf.xml";
    private string _ConfigurationPath;    
    private List<penDirectorConfiguration> _Configurations;
    private List<penDirectorConfiguration> _ModifiedConfigurations;

    /// <summary>
    /// flag is true if configuration is changed and should be saved
    ///  or false if configuration is loaded from file, so equals to configuration stored in memory
    /// </summary>
    private bool _Modified;

    private ConfigurationManager()
    {
      // Save always writes to this per-user path. Load falls back to the all-users copy only while
      // the per-user file does not exist.
      _ConfigurationPath = Environment.GetFolderPath(System.Environment.SpecialFolder.LocalApplicationData) + _ConfFileRelPath;
      _ModifiedConfigurations = new List<penDirectorConfiguration>();
      _Configurations = new List<penDirectorConfiguration>();
    }

    /// <summary>
    /// Gets ConfigurationManager singleton instance
    /// </summary>
    public static ConfigurationManager Instance
    {
      get
      {
        if (instance == null)
        {
          instance = new ConfigurationManager();
        }
        return instance;
      }
    }

    /// <summary>
    /// Initializes the configuration manager with logger
    /// </summary>
    /// <param name="logger">Logger to log into</param>
    public void Initialize(ILogger logger)
    {
      _logger = logger;
      instance.Load();
    }

    /// <summary>
    /// Create a job that will do the synchronization of the given pen.
    /// </summary>
    internal usbSynchronizationJob CreateSynchronizationJob(IPen pen, IJobVisual visualisator)
    {
      // Initialize all synchronize tasks for pen data and attach them to single job
      List<penDirectorTask> tasks = new List<penDirectorTask>();
      // Jobs are built from the saved Configurations list, so unsaved edits in
      // ModifiedConfigurations do not affect them. Bluetooth special configurations get no task.
      // Encrypted ones get the encrypted task type.
      foreach (penDirectorConfiguration conf in _Configurations)
      {
        // we create tasks for all conf files except dp201 bluetooth syncronization
        if (!conf.IsSpecialBluetoothConf())
        {
          penDirectorTask task = null;
          if (conf.IsSpecialEncryptedConf())
          {
            task = new EncryptedPenDataConfigurationTask(conf, _logger);
          }
          else
          {
            task = new PenDataConfigurationTask(conf, _logger);
          }
          tasks.Add(task);
        }
      }

      // Create a job that will do the synchronization with specified tasks
      return new usbSynchronizationJob(pen, tasks, visualisator);
    }

    /// <summary>
    /// Create a job that will do the stroke synchronization of the given pen.
    /// </summary>
    internal InteractiveStrokesJob CreateInteractiveStrokesSynchronizationJob(InteractivePgc interactivePGC, IJobVisual visualisator)
    {
      // Initialize all synchronize tasks for pen data and attach them to single job
      List<penDirectorTask> tasks = new List<penDirectorTask>();
      // Interactive stroke jobs skip both Bluetooth and encrypted configurations.
      foreach (penDirectorConfiguration conf in _Configurations)
      {
        // we create tasks for all conf files except dp201 bluetooth syncronization and encrypted
        if (!conf.IsSpecialBluetoothConf() && !conf.IsSpecialEncryptedConf())
        {
          tasks.Add(new InteractiveStrokesTask(conf, _logger));          
        }
      }

      // Create a job that will do the synchronization with specified tasks
      return new InteractiveStrokesJob(visualisator, _logger, interactivePGC, tasks);
    }

    /// <summary>
    /// If loading fails, the error is logged and the lists keep whatever they held before.
    /// _Modified is left unchanged in that case.
    /// </summary>
    private void Load()
    {
      XmlDocument doc = new XmlDocument();
      string configFilePath = "";
      try
      {
        if (!File.Exists(_ConfigurationPath))
        {
          configFilePath = Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData) + _ConfFileRelPath;
        }
        else
        {
          configFilePath = _ConfigurationPath;
        }

        doc.Load(configFilePath);
        _ModifiedConfigurations.Clear();
        // Every "Application" element anywhere in the document becomes one configuration, whatever
        // the root element is. Filtered entries go into neither list, so the next Save drops them
        // from the file.
        foreach (XmlNode node in doc.GetElementsByTagName(penDirectorConfiguration.cApplication))
        {
          penDirectorConfiguration configuration = new penDirectorConfiguration(_logger);
          configuration.Initialize(node);
          if (!FilterOut(configuration))
          {
            // The same object goes into both lists. Editing a configuration object in place
            // therefore shows in both.
            _Configurations.Add(configuration);
            _ModifiedConfigurations.Add(configuration);
          }
        }
        _Modified = false;
      }
      catch (Exception ex)
      {
        if (_logger != null)
        {
          _logger.error(String.Format("Failed to load configuration file {0}", configFilePath), ex);
        }
      }
    }

    /// <summary>
    /// Deletes the configuration from the list. So the list of configurations can be saved after changes.
    /// </summary>
    /// <param name="conf"></param>
    public void DeleteConfiguration(penDirectorConfiguration conf)
    {
      // If conf is not in the list, nothing is removed, but the state is still marked modified.
      _ModifiedConfigurations.Remove(conf);
      _Modified = true;
    }

    /// <summary>
    /// Changes the existing configuration.
    /// </summary>
    /// <param name="oldName">Name of the configuration</param>
    /// <param name="conf">Configuration itself</param>
    public void ChangeConfiguration(string oldName, penDirectorConfiguration conf)
    {
      //if this is new configuration, add it to the end of list
       if ((oldName == null) || oldName.Length==0)
       {
         _ModifiedConfigurations.Add(conf);
         _Modified = true;
         return;
       }

      //find the place of old configuration ind the list and replace it with new one
       int ind = _ModifiedConfigurations.FindIndex(delegate(penDirectorConfiguration searchconf)
       { return searchconf.Name == oldName; });
      if (ind != -1)
      {
        _ModifiedConfigurations.RemoveAt(ind);
        _ModifiedConfigurations.Insert(ind, conf);
      }
      _Modified = true;
    }

    /// <summary>
    /// Save configuration list into configuration file
    /// </summary>
    public void Save()
    {
      // When nothing changed, the file is not rewritten.
      if (!_Modified)
        return;

      try
      {
        XmlDocument doc = new XmlDocument();

        // Define the xml declaration
        XmlDeclaration xmldecl = doc.CreateXmlDeclaration("1.0", "UTF-8", null);

        //Append the xml declaration to the created XmlDocument object
        doc.AppendChild(xmldecl);

        //Appending the root element
        XmlNode root = doc.CreateElement("penDispatcherConfiguration");
        doc.AppendChild(root);

        //Saving all the configurations

        foreach (penDirectorConfiguration conf in _ModifiedConfigurations)
        {
          // Load only reads back elements named "Application", so a configuration whose TagName
          // differs is written but not reloaded.
          XmlElement node = root.OwnerDocument.CreateElement(conf.TagName);
          conf.SaveToXMLNode(node);
          root.AppendChild(node);
        }
        // If this write throws, Configurations and _Modified stay as they were, so the changes
        // remain pending.
        doc.Save(_ConfigurationPath);

        // The saved list replaces the active one only after the file was written successfully.
        _Configurations.Clear();
        foreach (penDirectorConfiguration conf in _ModifiedConfigurations)
        {
          _Configurations.Add(conf);
        }
        _Modified = false;
      }
      catch (Exception ex)
      {
        if (_logger != null)
        {
          _logger.error(String.Format("Failed to save configuration file {0}", _ConfigurationPath), ex);
        }
      }
    }

    /// <summary>
    /// Matched by exact name, so any variation in spelling or case keeps the entry.
    /// </summary>
    private bool FilterOut(penDirectorConfiguration conf)
    {
      if (conf.Name == penDirectorConfiguration.BluetoothConfiguartionName)
      {
        return true;
      }
      return false;
    }

    /// <summary>
    /// Property which return list of configuration read from configuration file
    /// </summary>
    public List<penDirectorConfiguration> Configurations
    {
      get
      {
        // Returns the live list, not a copy.
        return _Configurations;
      }
    }

    /// <summary>
    /// Property which return list of configuration  which is
    ///  equal to Configurations list or changed after its change
    /// </summary>
    public List<penDirectorConfiguration> ModifiedConfigurations
    {
      get
      {
        return _ModifiedConfigurations;
      }
    }

    /// <summary>
    /// Cancel all modifications. Sets the modified configuration list equal to the loaded configuration list.
    /// </summary>
    public void CancelModified()
    {
      // This copies references only. Changes made to the configuration objects themselves are not
      // undone.
      _ModifiedConfigurations = new List<penDirectorConfiguration>(_Configurations);
      _Modified = false;
    }

    public bool Modified
    {
      get
      {
        return _Modified;
      }
    }
  }
}
