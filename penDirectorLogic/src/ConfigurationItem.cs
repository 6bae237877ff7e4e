using System;
using System.Collections.Generic;
using System.IO;
using System.Xml;
using Evmetix.LogInterface;

namespace penDirectorLogic
{
    /// <summary>
    /// This class should serves as a base for all cofiguration objects.
    /// There needs to exist methods for saving and initializing. Saving must update
    /// the proper structure so that when the serializer is run, the saved structure is the 
    /// presave XML structure.
    /// </summary>
    public abstract class ConfigurationItem
    {
        protected string _tagName;
        
        /// <summary>
        /// The bin directory does not belong to way configuration is saved,
        /// so are there a hack that stores this here.
        /// </summary>
        internal string _BinDirectoryName;

        /// <summary>
        /// All concrete subclasses need to be initializable from an XML node
        /// </summary>
        /// <param name="node">The node that we are initializing from</param>
        /// <returns>True if succesful, false if any inconsistency is found</returns>
        internal abstract bool Initialize(XmlNode node);

        /// <summary>
        /// This method should be overriden by all subclasses so that the class can be serialized 
        /// into an XML structure.
        /// </summary>
        /// <param name="node">The node that we will create a new child node under</param>
        internal abstract void SaveToXMLNode(XmlNode node);
        internal ConfigurationItem(string tagName)
        {
            _tagName = tagName;
        }

        internal ConfigurationItem()
        {
            _tagName = "";
        }

        internal string TagName
        {
            get
            {
                return _tagName;
            }
            set
            {
                _tagName = value;
            }
        }
    } // ConfigurationItem

    /// <summary>
    /// This class represents an XML attribute with attribute name="readonly".
    /// The read only attribute is used when we want to restrict a user from 
    /// changing common properties. This implies that it should only be valid 
    /// for administration configuration files.
    /// </summary>
    public class ConfigurationReadOnlyAttr : ConfigurationItem, ICloneable
    {
        private bool _readOnly;

        #region constructors
        public ConfigurationReadOnlyAttr()
            : base("readonly")
        {
            _readOnly = false;
        }

        //Copy constructor
        ConfigurationReadOnlyAttr(ConfigurationReadOnlyAttr attr)
            : base(attr._tagName)
        {
            _readOnly = attr._readOnly;
        }
        #endregion

        public bool ReadOnly
        {
            get { return _readOnly; }
            set { _readOnly = value; }
        }

        #region ConfigurationItem overrides
        internal override bool Initialize(XmlNode node)
        {
            XmlAttribute ro = node.Attributes[_tagName];
            if(ro != null)
            {
                // Only the text "1" means read-only; a missing attribute keeps the current value.
                _readOnly = ro.Value == "1";
            }
            return true;
        }

        /// <summary>
        /// Create a new XmlAttribute of the appropriate type, name it "readonly" and append it to the 
        /// node.Attributes
        /// </summary>
        /// <param name="node"></param>
        internal override void SaveToXMLNode(XmlNode node)
        {
            XmlAttribute ro = node.OwnerDocument.CreateAttribute(_tagName);
            ro.Value = _readOnly ? "1" : "0";
            // Appending writes a new attribute, so an attribute of the same name already on the
            // node is replaced.
            node.Attributes.Append(ro);
        }
        #endregion ConfigurationItem overrides

        public object Clone()
        {
            return new ConfigurationReadOnlyAttr(this);
        }

    } // ConfigurationReadOnlyAttr

    /// <summary>
    /// This represents an XML element like 
    /// &lt;anyTag anyAttribute="AnyValue"&gt; ValueOfElem &lt;/anyTag&gt;.
    /// </summary>
    public class ReadOnlyElement : ConfigurationItem, ICloneable
    {
        private ConfigurationReadOnlyAttr _readOnlyAttribute;
        private bool _empty = false;
        private string _value = "";

        #region constructors
        public ReadOnlyElement()
            : base()
        {
            _readOnlyAttribute = new ConfigurationReadOnlyAttr();
        }

        internal ReadOnlyElement(string tagName)
            : base(tagName)
        {
            _readOnlyAttribute = new ConfigurationReadOnlyAttr();
        }

        //Copy constructor
        internal ReadOnlyElement(ReadOnlyElement elem)
            : base(elem._tagName)
        {
            _value = elem._value;
            _readOnlyAttribute = (ConfigurationReadOnlyAttr)elem._readOnlyAttribute.Clone();
            _empty = elem._empty;
        }
        #endregion

        #region ConfigurationItem overrides
        internal override bool Initialize(XmlNode node)
        {
            _readOnlyAttribute.Initialize(node);
            // InnerText sets _value but not the empty flag, so an element read from XML stays as
            // it was.
            _value = node.InnerText;
            return true;
        }

        /// <summary>
        /// Save the state of the element to the node's InnerText and 
        /// its read only attribute to a child node of the type XmlAttribute
        /// </summary>
        /// <param name="node"></param>
        internal override void SaveToXMLNode(XmlNode node)
        {
            _readOnlyAttribute.SaveToXMLNode(node);
            node.InnerText = _value;
        }
        #endregion

        /// <summary>
        /// Empty properterty indicates that this element doesn't contain a 
        /// valid XML value and it will be serialized to a self-closing 
        /// XML element when serialized. E.g. "&lt;self-close /&gt;"
        /// </summary>
        public bool IsEmpty 
        { 
            get { return _empty; } 
            set { _empty = value; } 
        }
                
        public string StringValue 
        { 
            get { return _value; }
            set{
                // Every value setter clears IsEmpty, since the element now holds a value.
                _empty = false;
                _value = value;
            }
        }

        public override string ToString()
        {
            return StringValue;
        }

        public bool BoolValue
        {
            // Only "1" is true; any other text, including "true", is false.
            get { return _value == "1"; }
            set
            {
                _empty = false;
                _value = value ? "1" : "0";
            }
        }

        public int IntValue
        {
            get
            {
                int retValue = 0;
                try
                {
                    // Unparsable or empty text yields 0 instead of throwing.
                    retValue = Int32.Parse(_value);
                }
                catch (Exception)
                {
                }
                return retValue;
            }
            set
            {
                _empty = false;
                _value = value.ToString();
            }
        }

        public bool ReadOnly
        {
            get{
                return _readOnlyAttribute.ReadOnly;                
            }
        }

        public object Clone()
        {
            return new ReadOnlyElement(this);
        }
    } // class ReadOnlyElement

    /// <summary>
    /// Container class that is used to keep logically related values together.
    /// These reanges of values can be read only, and each value can contain the 
    /// value "readonly". For example  &lt;container readonly="0"&gt;
    /// </summary>
    public class ReadOnlyNodesContainer : ConfigurationItem, ICloneable
    {
        protected ConfigurationReadOnlyAttr _readOnlyAttribute;

        //List of values stored in this container
        protected List<ReadOnlyElement> _childList;

        protected ILogger _logger;

        #region constructors

        public ReadOnlyNodesContainer(string tagName, ILogger logger) : base(tagName)
        {
            _logger = logger;
            _childList = new List<ReadOnlyElement>();
            _readOnlyAttribute = new ConfigurationReadOnlyAttr();
        }

        //Copy constructor
        public ReadOnlyNodesContainer(ReadOnlyNodesContainer container)
            : base(container._tagName)
        {
            //Deep copy of the other list
            List<ReadOnlyElement> tempList = new List<ReadOnlyElement>();
            // Elements are cloned so changes to the copy do not affect the original; the logger is
            // not copied and stays null.
            foreach (ReadOnlyElement elem in container._childList)
            {
                tempList.Add((ReadOnlyElement)elem.Clone());
            }
            _readOnlyAttribute = (ConfigurationReadOnlyAttr)container._readOnlyAttribute.Clone();
            _childList = tempList;
        }

        #endregion

        #region ConfigurationItem Overrides

        /// <summary>
        /// This function will be called by all subclasses. For each XmlNode of the
        /// input node it will check if it is an XmlElement (a valid XML element), if this holds true
        /// it will be added to the child list.
        /// </summary>
        /// <param name="node">The node that this class will initialize itself from</param>
        /// <returns>true if the node could be succesfully be parsed</returns>
        internal override bool Initialize(XmlNode node)
        {
            _readOnlyAttribute.Initialize(node);
            foreach(XmlNode n in node.ChildNodes)
            {
                XmlElement e = n as XmlElement;
                // Only leaf elements become values; elements with child elements are skipped.
                if (e != null && !HasChildElements(e))
                {
                    ReadOnlyElement elem = new ReadOnlyElement(e.Name);
                    if (elem.Initialize(e))
                    {
                        _childList.Add(elem);
                    }
                }
            }
            return true;
        }

        /// <summary>
        /// This function will be called by all subclasses. A new XML element with the 
        /// name that is derived of the classes "TagName" community will be created and all elements in the 
        /// _childList will be serialized into the node object that is holding all the childs.
        /// </summary>
        /// <param name="node"></param>
        internal override void SaveToXMLNode(XmlNode node)
        {
            // Elements are written in list order, including elements created by GetElement.
            _readOnlyAttribute.SaveToXMLNode(node);
            foreach (ReadOnlyElement elem in _childList)
            {
                //Create a new XmlElement from the input XmlNode
                XmlElement child = node.OwnerDocument.CreateElement(elem.TagName);
                elem.SaveToXMLNode(child);
                node.AppendChild(child);
            }
        }
        #endregion ConfigurationItem Overrides

        /// <summary>
        /// Looks for the element with the input tagname amd returns it as
        /// an array of ReadOnlyElements.
        /// </summary>
        /// <param name="tagName"></param>
        /// <returns>An array of ReadOnlyElement objects</returns>
        protected ReadOnlyElement[] FindElements(string tagName)
        {
            List<ReadOnlyElement> retvalue = new List<ReadOnlyElement>();
            foreach (ReadOnlyElement elem in _childList)
            {
                if (elem.TagName == tagName)
                {
                    retvalue.Add(elem);
                }
            }
            return retvalue.ToArray();
        }

        /// <summary>
        /// Adds a new item to the child nodes if it isn't already present, if it is
        /// we replace the value with the new element.
        /// </summary>
        /// <param name="tagName"></param>
        /// <param name="elem"></param>
        protected void SetElement(string tagName, ReadOnlyElement elem)
        {
            ReadOnlyElement[] elems = this.FindElements(tagName);
            if (elems.Length != 0)
            {
                // Only the first element with the tag is replaced; later duplicates stay.
                int index = _childList.IndexOf(elems[0]);
                _childList[index] = elem;
                return;
            }
            _childList.Add(elem);
        }

        /// <summary>
        /// Returns a ReadOnlyElement object that can be used to retrieved the desired
        /// values. If no corresponding value is found in the child list will a new element be
        /// created for this purpose.
        /// </summary>
        /// <param name="tagName"></param>
        /// <returns></returns>
        protected ReadOnlyElement GetElement(string tagName)
        {
            ReadOnlyElement retValue = null;
            ReadOnlyElement[] elems = this.FindElements(tagName);
            if (elems.Length != 0)
            {
                retValue = elems[0];
            }
            else
            {
                // A missing tag is created and added, so reading a property also adds it to what
                // is saved.
                retValue = new ReadOnlyElement(tagName);
                retValue.IsEmpty = true;
                this._childList.Add(retValue);
            }
            return retValue;
        }

        /// <summary>
        /// Returns true if the xml node is possessing one or more xml 
        /// elements.
        /// </summary>
        /// <param name="node"></param>
        /// <returns></returns>
        protected bool HasChildElements(XmlNode node)
        {
            foreach (XmlNode xmlNode in node.ChildNodes)
                if (xmlNode is XmlElement)
                    return true;
            return false;
        }

        public bool ReadOnly
        {
            get
            {
                return _readOnlyAttribute.ReadOnly;
            }
        }

        public object Clone()
        {
            return new ReadOnlyNodesContainer(this);
        }

    } // ReadOnlyNodesContainer

    
    #region ITransferProperties Classes
    /// <summary>
    /// This class represents a configuration node of an XML structure.
    /// The configuration with type transferproperties keeps parameters
    /// regarding how the penData is uploaded to the service. 
    /// </summary>
    public class TransferProperties : ReadOnlyNodesContainer, ICloneable
    {

        //Tags
        internal const string cStoragePath = "StoragePath";
        internal const string cURL = "URL";
        internal const string cType = "Type";
        internal const string cStoreFile = "StoreFile";
        internal const string cTransferProperties = "TransferProperties";
        
        // Values of the cType element
        // NOTE: In the XML, "ADPPPost" stands for adppPost and "SimplePost" for simplePost.
        private const string cPenForwarderType = "ADPPPost"; 
        private const string cPenDispatcherType = "SimplePost";

        #region constructors
        internal TransferProperties(ILogger logger) : base(cTransferProperties, logger)
        {
        }

        //Copy constructor
        internal TransferProperties(TransferProperties trProp)
            : base(trProp)
        {

        }
        #endregion

        internal penDirectorPoster GetPoster()
        {
            penDirectorPoster retvalue = null;
            // No poster is made when the URL is empty; an invalid URL throws from the Uri
            // constructor.
            if (Url.StringValue != "")
            {
                retvalue = new WebPost(new Uri(Url.StringValue), _logger);
            }
            return retvalue;
        }

        public enum TransferType
        {
            simplePost = 0, // Legacy: simplePost = Pen Director
            adppPost = 1    // Legacy: adppPost = Pen Forwarder
        };

        public TransferType Type
        {
            get
            {
                // Only "ADPPPost" maps to adppPost; any other or missing value reads as
                // simplePost.
                TransferType retvalue = TransferType.simplePost;
                ReadOnlyElement elem = GetElement(cType);
                if(elem != null && elem.StringValue == cPenForwarderType)
                {
                    retvalue = TransferType.adppPost;
                }
                return retvalue;
            }

            set
            {
                ReadOnlyElement elem = GetElement(cType);
                if (elem != null)
                {
                    elem.StringValue = value == TransferType.simplePost ? cPenDispatcherType : cPenForwarderType;
                }
            }
        }

        internal override bool Initialize(XmlNode node)
        {
            bool retvalue = base.Initialize(node);
            ReadOnlyElement stor = this.StorageFolder;
            // Replaces the "\default\" marker with a folder under the user's documents, creating
            // it when it does not exist; creation errors are ignored.
            if(stor.StringValue == @"\default\")
            {
                //Microsoft bug: GetFolderPath() returns '\' instad of '\\', which results in error on 'new DirectoryInfo(...)'
                // According to Microsoft, only fix is to do a manual str.Replace("\\\\", "\\")
                stor.StringValue = (System.Environment.GetFolderPath(System.Environment.SpecialFolder.Personal) + @"\Evmetix\Anotopgc\").Replace("\\\\","\\");
                try
                {
                    DirectoryInfo info = new DirectoryInfo(stor.StringValue);
                    if (!info.Exists)
                        info.Create();
                }
                catch
                {
                }
            }
            return retvalue;
        }

        /// <summary>
        /// Since we don't have access to the enumeration values from COwebs, we need to
        /// present the type directly as an XmlElement
        /// </summary>
        public ReadOnlyElement RawType
        {
            get
            {
                return GetElement(cType);
            }
        }
        
        /// <summary>
        /// The storage folder path can either be direct or "smart". If the value is "\default\"
        /// the default setting will be chosen by determining the path to the executing
        /// file
        /// </summary>
        public ReadOnlyElement StorageFolder
        {
            get
            {
                return GetElement(cStoragePath);
            }
        }

        /// <summary>
        /// The URL element specifies the web service url that files will be uploaded
        /// to 
        /// </summary>
        public ReadOnlyElement Url
        {
            get
            {
                return GetElement(cURL);
            }
        }

        /// <summary>
        /// The soterfile property indicates whether or not the PGC files will be stored locally
        /// </summary>
        public ReadOnlyElement StoreFile
        {
            get
            {
                return GetElement(cStoreFile);
            }
        }

        public object Clone()
        {
            return new TransferProperties(this);
        }
    }

    /// <summary>
    /// This class holds the addresses that our notification client
    /// should subscribe too.
    /// </summary>
    public class SubscribedAdresses : ReadOnlyNodesContainer, ICloneable
    {

        //Tags
        internal const string cSubscribedAdresses = "SubscribedAdresses";
        internal const string cAddress = "Address";

        #region constructors
        internal SubscribedAdresses(ILogger logger) : base(cSubscribedAdresses, logger)
        {
        }

        //Copy constructor
        internal SubscribedAdresses(SubscribedAdresses subsAddr)
            : base(subsAddr)
        {
        }
        #endregion

        /// <summary>
        /// List representation of all the logically same addresses that we 
        /// subscribe to.
        /// </summary>
        public string[] StringAdresses
        {
            get
            {
                List<string> adrs = new List<string>();
                // Returns every child, not only Address elements, with text as stored and without
                // checking it.
                foreach(ReadOnlyElement elem in _childList)
                {
                    adrs.Add(elem.StringValue);
                }
                return adrs.ToArray();
            }
        }

        public ReadOnlyElement[] Addresses
        {
            set
            {
                _childList.Clear();
                foreach (ReadOnlyElement e in value)
                {
                    // The given elements are renamed to Address and are stored themselves, not
                    // copies.
                    e.TagName = cAddress;
                    _childList.Add(e);
                }
            }
            get
            {
                return FindElements(cAddress);
            }
        }

        public object Clone()
        {
            return new SubscribedAdresses(this);
        }

    }

    #endregion ITransferProperties Classes
}
