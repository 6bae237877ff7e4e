using System;
using System.IO;
using System.Collections.Generic;
using System.Xml;
using Evmetix.LogInterface;
using System.Linq;

namespace MelnoRel
{
	/// <summary>
	/// The Property class is used to successfully register the property specified in the properties lists.
	/// This enables the save file to contain only those properties specific to the particular solution being used.
	/// Class also implements automatic conversion between int and string and automatically sets the current value 
	/// as either admin or user settings. 
	/// </summary>
    public class Property
    {
        protected PropertyProvider _propertyProvider;
        protected readonly string _propertyName;
        protected readonly string _defaultValue;
        protected string _value;
        internal List<Property> _dependedOnProperties;
        bool _initialized;

        /// <summary>
        /// Initializes a new instance of the <see cref="Property"/> class.
        /// </summary>
        /// <param name="name">The Name of the Property.</param>
        /// <param name="defaultValue">The default value.</param>
        /// <param name="propertyProvider">The property provider.</param>
        public Property(string name, string defaultValue, PropertyProvider propertyProvider)
        {   
            _propertyProvider = propertyProvider;
            _propertyName = name;
            _defaultValue = defaultValue;
            _initialized = false;
            _dependedOnProperties = new List<Property>();
        }
        /// <summary>
        /// Define the usage of the int operator for the Property class.
        /// </summary>
        /// <param name="a">Converting to int.</param>
        /// <returns>The value to the property object converted to an int.</returns>
        public static implicit operator int(Property a)
        {
            int rValue = 0;
            try
            {
                // The text "None" is read as 0 without logging; any other non-numeric text is
                // logged and gives 0. Only FormatException is caught, so a null value or a number
                // outside the int range is not handled here.
                if (a._value != "None")
                    rValue = int.Parse(a._value);
                else
                    rValue = int.Parse("0");
            }
            catch (FormatException)
            {
                if (a._propertyProvider.Logger != null)
                    a._propertyProvider.Logger.error(string.Format("Failed to convert property {0} to int, value = {1}",
                        a._propertyName, a._value));
            }
            return rValue;
        }

        /// <summary>
        /// Define the usage of the string operator for the Property class.
        /// </summary>
        /// <param name="a">Converting to string.</param>
        /// <returns>The value to the property object converted to a string.</returns>
        public static implicit operator string(Property a)
        {
            return a._value;
        }
        /// <summary>
        /// Define the usage of the bool operator for the Property class.
        /// </summary>
        /// <param name="a">Converting to a boolean value.</param>
        /// <returns>The value to the property object converted to a boolean value.</returns>
        public static implicit operator bool(Property a)
        {
            int rValue = 0;
            try
            {
                // Unlike the int conversion, "None" has no special case here, so it is logged as a
                // failure and reads as false.
                rValue = int.Parse(a._value);
            }
            catch (FormatException)
            {
                if (a._propertyProvider.Logger != null)
                    a._propertyProvider.Logger.error(string.Format("Failed to convert property {0} to bool, value = {1}",
                        a._propertyName, a._value));
            }

            // Only positive numbers count as true: "1" and "5" give true, while "0", "-1" and
            // unparsable text give false. This matches the "1"/"0" written by SetProperty(string,
            // bool).
            return (rValue > 0);
        }

        /// <summary>
        /// Determines the type of value (admin or user) and how the value
        /// should be handled.
        /// </summary>
        /// <param name="adminSource">The admin source.</param>
        /// <param name="userSource">The user source.</param>
        /// <returns>True if the value was successfully read, otherwise false.</returns>
        internal virtual bool ReadValue(PropertySource adminSource, PropertySource userSource)
        {
            bool found = false;

            // With no user source, _value keeps whatever it held before, yet the property is still
            // marked initialized and true is returned.
            if (userSource != null)
            {
                // On a miss the out parameter still overwrites _value. If there is no admin
                // source, the value stays as the user source left it (XmlPropertySource leaves
                // ""), not the default.
                if (userSource.GetElementValue(_propertyName, out _value))
                    found = true;

                // if user values not found, check in the admin values
                if (!found && adminSource != null && !adminSource.GetElementValue(_propertyName, out _value))
                    _value = _defaultValue;
            }

            _initialized = true;
            return true;
        }
        
        
        /// <summary>
        /// Writes the value to the specified admin or user PropertySource object.
        /// </summary>
        /// <param name="adminSource">The admin property source.</param>
        /// <param name="userSource">The user property source.</param>
        /// <returns>True if successfully written to either admin
        /// or user source, false if property is not to be written to any source. </returns>
        internal virtual bool WriteValue(PropertySource adminSource, PropertySource userSource)
        {
            // A plain Property is only ever written to the user source, even when its value came
            // from the admin file.
            if (userSource != null)
                userSource.SetElementValue(_propertyName, _value);
            else
                return false;
            
            return true;
        }


        /// <summary>
        /// Makes this property depend on the specified property.
        /// </summary>
        public void DependOn(Property prp)
        {
            // A property is added at most once. Dependencies are not checked for cycles.
            if (!_dependedOnProperties.Contains(prp))
                _dependedOnProperties.Add(prp);
        }

        /// <summary>
        /// True when every depended-on property converts to true; with no dependencies it is always
        /// true. Each check goes through the bool conversion, so unparsable values log an error and
        /// count as disabled.
        /// </summary>
        public bool Enabled
        {
            get
            {
                // The values are read as they stand. GetProperty loads them first, but a
                // dependency never fetched that way still holds its uninitialized value.
                foreach (Property prp in _dependedOnProperties)
                {
                    if (!(bool)prp)
                        return false;
                }

                return true;
            }
        }

		/// <summary>
		/// Gets the name of the Property.
		/// </summary>
        public string Name
        {
            get { return _propertyName; }
        }
		
		/// <summary>
		/// Gets or sets the value of the Property.
		/// </summary>
        public string Value
        {
            get { return _value; }
            // Setting the value here does not write it to a source or mark the provider modified;
            // SetProperty does both.
            internal set { _value = value; }
        }

        /// <summary>
        /// Gets a value indicates whether the property is initialized or not.
        /// </summary>
        internal bool Initialized
        {
            get { return _initialized; }
        }

        /// <summary>
        /// gets the list of dependent properties.
        /// </summary>
        internal List<Property> DependedOnProperties
        {
            get { return _dependedOnProperties; }
        }
    }

    /// <summary>
	/// The AdminProperty class implements a Property used by the administrator in contrary to normal users.
	/// </summary>
	public class AdminProperty : Property
	{
		/// <summary>
		/// Initializes a new instance of the <see cref="AdminProperty"/> class.
		/// </summary>
		/// <param name="name">The Name of the property</param>
		/// <param name="defaultValue">The default value</param>
		/// <param name="provider">The property provider containing administrator and user property managers</param>
		public AdminProperty(string name, string defaultValue, PropertyProvider provider) : base(name, defaultValue, provider)
        {
        }

        internal override bool ReadValue(PropertySource adminSource, PropertySource userSource)
        {
            // A missing element falls back to _defaultValue. Initialized is never set by this
            // override, so GetProperty reads it again on each call.
            if (adminSource != null)
            {
                if (!adminSource.GetElementValue(_propertyName, out _value))
                    _value = _defaultValue;
            }
            else
                return false;

            return true;
        }

        internal override bool WriteValue(PropertySource adminSource, PropertySource userSource)
        {
            // Admin properties are written only to the admin source; the user source is ignored.
            if (adminSource != null)
                adminSource.SetElementValue(_propertyName, _value);
            else
                return false;

            return true;
        }
    }

    /// <summary>
    /// The PropertySource class is an abstract class used as basis for all Property sources.
    /// </summary>
    public abstract class PropertySource
    {
        /// <summary> 
        /// Saves the property source.
        /// </summary>
        /// <returns>true if saved successfully. </returns>
        public abstract bool Save();
        /// <summary>
        /// Loads the property source.
        /// </summary>
        public abstract bool Load();

        /// <summary>
        /// Retrieves the specified value.
        /// </summary>
        /// <param name="elementName">The specifies which value to retrieve.</param>
        /// <param name="elementValue">The values to retrieve.</param>
        /// <returns>true if successful  </returns>
        public abstract bool GetElementValue(string elementName, out string elementValue);
        /// <summary>
        /// Sets the value of the specified element.
        /// </summary>
        /// <param name="elementName">The element who is to get a new value.</param>
        /// <param name="elementNewValue">The  new value.</param>
        public abstract void SetElementValue(string elementName, string elementNewValue);
    }

    /// <summary>
    /// The PropertyFactory class is an abstract class used as an initializer factory for all Property source types.
    /// </summary>
    public abstract class PropertyFactory
    {
        protected PropertyProvider _providerToInitialize;
        public abstract PropertySource CreateAdminPropertiesSource();
        public abstract PropertySource CreateUserPropertiesSource();
        public abstract void InitializeDefaultProperties(Dictionary<string, Property> properties);
        public abstract void Save();

        public PropertyFactory(PropertyProvider provider)
        {
            _providerToInitialize = provider;
        }
    }

    /// <summary>
    /// The PropertyProvider class manages all the program's available properties, 
    /// adds new properties, loads and save property sources, and retrieves and set property values.
    /// </summary>
    public class PropertyProvider
    {
        bool _modified;
        private PropertyFactory _propertyFactory;
        private PropertySource _userSettings;
        private PropertySource _adminSettings;
        private ILogger _logger;
        private Dictionary<string, Property> _properties;

        public PropertyProvider ()
        {
        }

        /// <summary>
        /// Initializes this instance.
        /// </summary>
        public void Initialize(PropertyFactory initializer, ILogger logger)
        {
            // Must run before any other member is used, since _properties and both sources are
            // created only here.
            _modified = false;
            _logger = logger;
            _propertyFactory = initializer;
            _properties = new Dictionary<string, Property>();

            _adminSettings = _propertyFactory.CreateAdminPropertiesSource();
            _userSettings = _propertyFactory.CreateUserPropertiesSource();

            // A failed load is logged but not fatal; reads then fall back to defaults for what is
            // missing.
            if (!_adminSettings.Load() && _logger != null)
                _logger.error(string.Format("Failed to load admin properties. Default will be used...", new object[0]));

            if (!_userSettings.Load() && _logger != null)
                _logger.error(string.Format("Failed to load user properties. Default will be used...", new object[0]));

            // Properties are registered after both sources are loaded. Their values are read
            // lazily in GetProperty, not here.
            _propertyFactory.InitializeDefaultProperties(_properties);
        }

        /// <summary>
        /// Gets the value of the specified property.
        /// </summary>
        /// <param name="propertyName">Name of the property.</param>
        /// <returns>The value of the property.</returns>
        public Property GetProperty(string propertyName)
        {
            Property val = null;

            // Returns null for a name that was never registered through AddProperty or the
            // factory.
            if (_properties.Keys.Contains(propertyName))
                val = _properties[propertyName];

            // Values are read from the sources only on first access. After that, the cached value
            // is returned even if the source changes.
            if(val != null && !val.Initialized)
            {
                val.ReadValue(_adminSettings, _userSettings);

                // Depended-on properties are loaded along with this one, so that Enabled sees
                // their stored values rather than uninitialized ones.
                foreach (Property prp in val.DependedOnProperties)
                {
                    if(!prp.Initialized)
                        prp.ReadValue(_adminSettings, _userSettings);
                }
            }

            return val;
        }

        /// <summary>
        /// Sets the property.
        /// </summary>
        /// <param name="propertyName">Name of the property.</param>
        /// <param name="value">The value.</param>
        public void SetProperty(string propertyName, string value)
        {
            Property prop = null;
            
            if (_properties.Keys.Contains(propertyName))
                prop = _properties[propertyName];

            // Assigning an unchanged value neither writes to the source nor marks the provider
            // modified, so nothing is saved.
            if (prop != null && prop.Value != value)
            {
                _modified = true;
                prop.Value = value;
                // This updates the in-memory XML only; nothing reaches disk until SaveProperties.
                prop.WriteValue(_adminSettings, _userSettings);
            }
        }

        /// <summary>
        /// Sets the property.
        /// </summary>
        /// <param name="propertyName">Name of the property.</param>
        /// <param name="value">The property value.</param>
        public void SetProperty(string propertyName, int value)
        {
            SetProperty(propertyName, value.ToString());
        }

        /// <summary>
        /// Sets the property.
        /// </summary>
        /// <param name="propertyName">Name of the property.</param>
        /// <param name="value">The property value.</param>
        public void SetProperty(string propertyName, bool value)
        {
            // Stores "1" or "0", which the bool conversion reads back as true or false.
            SetProperty(propertyName, (value)?"1":"0");
        }

        /// <summary>
        /// Adds a new property.
        /// </summary>
        /// <param name="newProp">A reference to the new property.</param>
        /// <returns>A reference to the new property.</returns>
        public Property AddProperty(Property newProp)
        {
            // Dictionary.Add throws ArgumentException when a property with the same name is
            // already registered.
            _properties.Add(newProp.Name, newProp);
            return newProp;
        }

        /// <summary>
        /// Saves the sourth file for all properties.
        /// </summary>
        public void SaveProperties()
        {
            if (_modified)
            {
                // The flag is cleared before saving, and the factory's Save returns nothing to
                // check, so a save that fails is not retried by a later call unless another value
                // changes.
                _modified = false;
                _propertyFactory.Save();
            }
        }

        public ILogger Logger
        {
            get { return _logger; }
        }
    }


    /// <summary>
    /// The XmlPropertySource class implements a PropertySource for a specifik xml file.
    /// </summary>    
    public class XmlPropertySource : PropertySource
    {
        private XmlDocument _document;
        private FileInfo _filePath;
        private ILogger _logger;


        /// <summary>
        /// Initializes a new instance of the <see cref="XmlPropertySource"/> class.
        /// </summary>
        /// <param name="xmlFile">The xml file.</param>
        public XmlPropertySource(FileInfo xmlFile, ILogger logger)
        {
            _document = new XmlDocument();
            // With no resolver, external resources such as DTDs or entities referenced by the file
            // are not fetched while loading.
            _document.XmlResolver = null;
            _filePath = xmlFile;
            _logger = logger;
        }

        /// <summary>
        /// Gets the element value.
        /// </summary>
        /// <param name="elementName">Name of the element.</param>
        /// <param name="elementValue">The element value.</param>
        public override bool GetElementValue(string elementName, out string elementValue)
        {
            // The out parameter must be assigned on every path, so a miss yields "" together with
            // false.
            elementValue = "";

            // The tag is matched anywhere in the document, and only the first match is used. Names
            // must therefore be unique across the file.
            XmlNodeList nodeList = _document.GetElementsByTagName(elementName);

            if (nodeList.Count == 0)
                return false;

            if (nodeList[0].NodeType == XmlNodeType.Element)
                elementValue = nodeList[0].InnerText;
            else
                return false;

            return true;
        }

        /// <summary>
        /// Sets the element value.
        /// </summary>
        /// <param name="elementName">Name of the element.</param>
        /// <param name="elementNewValue">The element new value.</param>
        public override void SetElementValue(string elementName, string elementNewValue)
        {
            XmlNodeList nodeList = _document.GetElementsByTagName(elementName);

            if (nodeList.Count == 0)
            {
                // A new element is placed under the first node of the document, normally the
                // Properties root. With an empty document the element is created but never
                // attached, so the value is lost on save.
                XmlElement element = _document.CreateElement(elementName);

                if (_document.FirstChild != null)
                    _document.FirstChild.AppendChild(element);

                element.InnerText = elementNewValue;
                return;
            }

            if (nodeList[0].NodeType == XmlNodeType.Element)
                nodeList[0].InnerText = elementNewValue;
        }

        /// <summary>
        /// Loads this instance.
        /// </summary>
        public override bool Load()
        {
            try
            {
                // The path is taken from FileInfo.ToString, which gives the path as it was passed
                // in to the FileInfo.
                _document.Load(_filePath.ToString());
            }
            catch (FileNotFoundException)
            {
				// A missing file is not an error. It starts an empty Properties root, so that
				// later writes have a parent and Save creates the file. Load still returns true.
				_document.AppendChild(_document.CreateElement("Properties"));
            }
            catch (DirectoryNotFoundException)
            {
				// A missing folder is handled like a missing file. Save will still fail later
				// unless the folder exists by then.
				_document.AppendChild(_document.CreateElement("Properties"));
			}
            catch (Exception x)
            {
                if (_logger != null)
                    _logger.error(string.Format("Failed to to load xml file {0}.", _filePath), x);

                // Any other failure, such as malformed XML, leaves the document as it was and
                // returns false, which the provider logs before falling back to defaults.
                return false;
            }
            return true;
        }

        /// <summary>
        /// Saves this instance.
        /// </summary>
        public override bool Save()
        {
            try
            {
                _document.Save(_filePath.ToString());
            }
            catch (Exception x)
            {
                if (_logger != null)
                    _logger.error(string.Format("Failed to save xml file {0}.", _filePath), x);
                
                // Failures are reported only through the return value and the log; no exception
                // escapes.
                return false;
            }
            return true;
        }

        /// <summary>
        /// Gets the path of this xml file.
        /// </summary>
        public FileInfo Path
        {
            get { return _filePath; }
        }
    }
}
