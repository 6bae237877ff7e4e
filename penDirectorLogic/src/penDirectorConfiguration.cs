using System;
using System.Xml;
using System.Collections.Generic;

using Evmetix.LogInterface;


namespace penDirectorLogic
{
	/// <summary>
	/// Represents PenDirector configuration
	/// Can be used as a parameter to create PenDirectorJob object
	/// </summary>
    public class penDirectorConfiguration : ReadOnlyNodesContainer, System.ICloneable
    {
        internal const string EncryptedConfiguartionName = "Synched Encrypted Data";
        internal const string BluetoothConfiguartionName = "Bluetooth Obex Push (DP-201)";
        internal const string BinaryConfiguartionName = "Binary";
        internal const string cApplication = "Application";
        internal const string cName = "name";
        
        #region Constructors
        /// <summary>
        /// The constructor.
        /// </summary>
        /// <param name="logger">Evmetix.LogInterface.ILogger, can be null</param>
        public penDirectorConfiguration(Evmetix.LogInterface.ILogger logger):
            base(cApplication, logger)
        {
            _logger = logger;
            _transferProperties = new TransferProperties(logger);
            _subscribedAdresses = new SubscribedAdresses(logger);
        }

        internal penDirectorConfiguration(penDirectorConfiguration conf):
            base(conf)
        {
            _name = conf._name;
            _transferProperties = (TransferProperties)conf._transferProperties.Clone();
            _subscribedAdresses = (SubscribedAdresses)conf._subscribedAdresses.Clone();
        }
        #endregion
		#region Public and internal properties
		/// <summary>
		/// Defines data to process (encrypt, maybe store and send somewhere)
		/// </summary>
		public TransferProperties TransferData { get { return _transferProperties; } }
		/// <summary>
		/// Defines data used to find pen with which we are going to work
		/// </summary>
		public SubscribedAdresses SubscribedAdressesData { get { return _subscribedAdresses; } }

		/// <summary>
		/// Defines configuration name for further convinience
		/// </summary>
        public string Name { get { return _name; } set { _name = value; } }
		#endregion

        internal override bool Initialize(System.Xml.XmlNode node)
        {
            //work with base object Initiaize function
            base.Initialize(node);//in this case do not analyse return value, because root element doesn't have nodes

            XmlAttribute attr = node.Attributes[cName];
            _name = attr.Value;

            foreach (XmlElement xnode in node.ChildNodes)
            {
                if (xnode.Name == _transferProperties.TagName)
                {
                    _transferProperties.Initialize(xnode);
                }
                if (xnode.Name == _subscribedAdresses.TagName)
                {
                    _subscribedAdresses.Initialize(xnode);
                }
            }
            return true;
        }

        internal override void SaveToXMLNode(XmlNode node)
        {
            //work with base object SaveToXMLNode function
            base.SaveToXMLNode(node);
            
            XmlAttribute attr = node.OwnerDocument.CreateAttribute(cName);
            attr.Value = _name;
            node.Attributes.Append(attr);

            XmlElement transferElement = node.OwnerDocument.CreateElement(_transferProperties.TagName);
            _transferProperties.SaveToXMLNode(transferElement);
            node.AppendChild(transferElement);

            XmlElement subscrElement = node.OwnerDocument.CreateElement(_subscribedAdresses.TagName);
            _subscribedAdresses.SaveToXMLNode(subscrElement);
            node.AppendChild(subscrElement);
        }

        /// <summary>
        /// Let you know name of configuration if somebdy asked for string representaion
        /// </summary>
        /// <returns>Returns text representation of configuration</returns>
        public override string ToString()
        {
            return _name;
        }

        /// <summary>
        /// Making new file name accoriding to the base name of configuration, current date and type of file
        /// </summary>
        /// <param name="fileType">extention of the file</param>
        /// <returns>complete file name including directory</returns>
        internal string MakeUpFilePath(string fileType)
        {
            DateTime now = DateTime.Now;
            
            string storageFolder = _transferProperties.StorageFolder.StringValue.Trim();
            //this is for MakeUpBINDirectory function, because I'm going to add to
            //file path pgc directory and .bin directory and file extention is added at 
            //the end of the fuction, so it also calculated there
            if (storageFolder.Length > 0 && storageFolder[storageFolder.Length-1] == '\\')
                storageFolder = storageFolder.Remove(storageFolder.Length-1, 1);

            string result = string.Format("{0}\\{1}_{2:D2}_{3:D2}_{4:D4}_{5:D2}.{6:D2}.{7:D2}.{8:D3}.{9}"
                , storageFolder, _name, now.Day, now.Month, now.Year
                , now.Hour, now.Minute, now.Second, now.Millisecond, fileType);

            _BinDirectoryName = result + ".bin";
            return result;
        }

        /// <summary>
        /// Checks if this configuration is built-in binary configuration
        /// </summary>
        /// <returns>Returns true if we are using built-in binary configuration</returns>
        public bool IsSpecialBinaryConf()
        {
            return Name == BinaryConfiguartionName;
        }

        /// <summary>
        /// Checks if this configuration is built-in synched encrypted data configuration
        /// </summary>
        /// <returns>Returns true if we are using built-in synched encrypted data configuration</returns>
        public bool IsSpecialEncryptedConf()
        {
            return Name == EncryptedConfiguartionName;
        }

        /// <summary>
        /// Checks if this configuration is built-in bluetooth configuration
        /// </summary>
        /// <returns>Returns true if we are using built-in bluetooth configuration</returns>
        public bool IsSpecialBluetoothConf()
        {
            return Name == BluetoothConfiguartionName;
        }
        
        #region ICloneable Members

        public object Clone()
        {
            return new penDirectorConfiguration(this);
        }

        #endregion
        #region status support
        private object lockStatus = new object();//it had to be here because other wise this lock will not work

        /// <summary>
        /// Sets or retrieves transfer (in general) configuration status
        /// </summary>
        public TransferStatus Status
        { 
            get 
            {
                lock(lockStatus)
                { 
                    return _status; 
                }
            }
            set 
            {
                lock(lockStatus)
                {
                    _status = value;
                }
                //notify subscribers
                if (StatusChaged != null)
                {
                    StatusChaged(_name);
                }
            }
        }

        /// <summary>
        /// Occurs when there is a chenage in the status of job.
        /// </summary>
        public event StatusHandler StatusChaged;
        
        /// <summary>
        /// For configuration name xml serializer
        /// </summary>
        private string _name;
        private TransferStatus _status;
        #endregion

        #region My private fields
        /// <summary>
        /// For transfer settings
        /// </summary>
        private TransferProperties _transferProperties;
        /// <summary>
        /// For defining name of subscribed address
        /// </summary>
        private SubscribedAdresses _subscribedAdresses;
        #endregion

    }

    public class JobStateInfo
    {
        public JobStateEnum CurrentState;
        public string StateParam;

        public JobStateInfo(JobStateEnum state
            , string param)
        {
            CurrentState = state;
            StateParam = param;
        }
    }

    #region job base

    /// <summary>
    /// This is the basic class which allow you to create tasks in the future to run
    /// </summary>
    public abstract class penDirectorJob: System.IComparable
    {
        internal penDirectorJob(IJobVisual visualisator)
        {
            _visualisator = visualisator;
            _jobThreadEvent = new System.Threading.EventWaitHandle(false,
                System.Threading.EventResetMode.AutoReset);
        }

        /// <summary>
        /// That is the place where we are going to do our stuff. 
        /// This function is called when next then PenDirector is ready to run
        /// </summary>
        internal abstract void DoWork();
        internal abstract void Finish(TransactionManager transactionLog);

        /// <summary>
        /// The main function to prepare task to work before we are going to add task to queue
        /// </summary>
        /// <param name="logger">Logger for the job</param>
        /// <returns>Returns true if everything is ok and job can be added to the queue</returns>
        internal virtual bool Prepare(ILogger logger)
        {
            _logger = logger;
            return true;
        }

        internal virtual ITransaction GetReport()
        {
            return _jobTransaction;
        }

        #region My protected fields
        protected ITransaction _jobTransaction;
        protected ILogger _logger;
        protected IJobVisual _visualisator;
        internal System.Threading.EventWaitHandle _jobThreadEvent;
        #endregion
        #region IComparable members
        internal abstract string GetName();

        public abstract int CompareTo(object obj);

        #endregion
    }
    #endregion

    internal abstract class penDirectorPoster
    {
        public penDirectorPoster(ILogger logger)
        { _logger = logger; }

        /// <summary>
        /// Posts one or multiple files to the specfied address
        /// </summary>
        /// <param name="dataToPost">data of PGC file</param>
        /// <param name="binaryfiles">binary files which has to be sent to it</param>
        /// <returns>Returns true if everything finished ok</returns>
        public abstract bool PostData(byte[] dataToPost, string[] binaryfiles);

        internal bool Encrypted
        {
            get { return _encrypted; }
            set { _encrypted = value; }
        }

        protected bool _encrypted;
        protected ILogger _logger;
    }

    #region WebPost object

    /// <summary>
	/// WebPost is a class to perform encrypted or unencrypted posts of binary data.
	/// </summary>
    internal class WebPost: penDirectorPoster
    {
 
        private static readonly System.Text.Encoding encoding = System.Text.Encoding.UTF8;

        protected System.Uri _url;
        
        #region constructor
        internal WebPost(System.Uri url, ILogger logger)
            :base(logger)
        {
            _url = url;
        }
        #endregion
        #region private functions
        private bool PostSingleFile(byte[] dataToPost)
        {
            if (dataToPost == null)
                return false;

            bool result = true;

            try
            {
                System.Net.HttpWebRequest request = (System.Net.HttpWebRequest)System.Net.HttpWebRequest.Create(_url);
                request.Method = "POST";
                request.UserAgent = "PenDirector 1.0";
                System.Net.ServicePointManager.Expect100Continue = false;
                request.ContentType = "application/octet-stream";
                request.ContentLength = dataToPost.Length;

                //fill request body with data
                using (System.IO.Stream stream = request.GetRequestStream())
                {
                    //write(binary) the transaction to stream
                    stream.Write(dataToPost, 0, dataToPost.Length);
                    stream.Close();
                }
                //get server response
                using (System.Net.WebResponse responce = request.GetResponse())
                {
                    //we are not going to do anything with the resposoe
                    responce.Close();
                }
            }
            catch (System.Net.WebException ex)
            {
                result = false;//failed
                if (_logger != null)
                {
                    _logger.error(String.Format("Exception during http post to url {0}", _url.AbsoluteUri), ex);
                }
            }
            return result;
        }

        private byte[] BuildFormData(FileParameter[] files, string boundary)
        {
            System.IO.Stream formDataStream = new System.IO.MemoryStream();
            bool needsCLRF = false;
            int counter = 0;//counts files, to make a unique name

            foreach (FileParameter file in files)
            {
                // Add just a line feed and carriage ret, to make things readable
                if (needsCLRF)
                    formDataStream.Write(encoding.GetBytes("\r\n"), 0, encoding.GetByteCount("\r\n"));
                needsCLRF = true;//for the next iteration this value becomes true

                string header = string.Format(
                    "--{0}\r\nContent-Disposition: form-data; name=\"{1}\"; filename=\"{2}\";\r\nContent-Type: {3}\r\n\r\n", 
                    boundary, 
                    string.Format("File{0}", counter), 
                    file.FileName,
                    "application/octet-stream");
                counter++;

                formDataStream.Write(encoding.GetBytes(header), 0, encoding.GetByteCount(header));
                formDataStream.Write(file.File, 0, file.File.Length);
            }
            // Add the end of the request. Start with a newline
            string footer = "\r\n--" + boundary + "--\r\n";
            formDataStream.Write(encoding.GetBytes(footer), 0, encoding.GetByteCount(footer));

            // Dump the Stream into a byte[]
            formDataStream.Position = 0;
            byte[] body = new byte[formDataStream.Length];
            formDataStream.Read(body, 0, body.Length);
            formDataStream.Close();

            return body;
        }
        
        private bool PostMultipleFiles(byte[] dataToPost, string[] binaryfiles)
        {
            bool result = true;//success
            try
            {
                List<FileParameter> files = new List<FileParameter>();
                if (dataToPost != null)
                {
                    FileParameter file = new FileParameter(dataToPost, "new.pgc", System.Net.Mime.MediaTypeNames.Application.Octet);
                    files.Add(file);
                }

                foreach (string fileName in binaryfiles)
                {
                    System.IO.FileStream stream = new System.IO.FileStream(fileName, System.IO.FileMode.Open,
                        System.IO.FileAccess.Read);
                    byte[] data = new byte[stream.Length];
                    stream.Read(data, 0, data.Length);
                    stream.Close();

                    FileParameter file = new FileParameter(data, System.IO.Path.GetFileName(fileName),
                        System.Net.Mime.MediaTypeNames.Application.Octet);
                    files.Add(file);
                }

                System.Net.HttpWebRequest request = (System.Net.HttpWebRequest)System.Net.HttpWebRequest.Create(_url);
                request.Method = "POST";
                request.UserAgent = "PenDirector 1.0";

                string boundary = string.Format("----------{0:N}", Guid.NewGuid());
                string contentType = "multipart/form-data; boundary=" + boundary;
                request.ContentType = contentType;

                byte[] body = BuildFormData(files.ToArray(), boundary);

                request.ContentLength = body.Length;

                //fill request body with data
                using (System.IO.Stream stream = request.GetRequestStream())
                {
                    stream.Write(body, 0, body.Length);
                    stream.Close();
                }
                //get server response
                using (System.Net.WebResponse responce = request.GetResponse())
                {
                    //we are not going to do anything with the resposoe
                    responce.Close();
                }
            }
            catch (System.Net.WebException ex)
            {
                result = false;
                if (_logger != null)
                {
                    _logger.error(String.Format("Exception during http post to url {0}", _url.AbsoluteUri), ex);
                }
            }
            return result;
        }
        #endregion

        #region implementing abstract function
        public override bool PostData(byte[] dataToPost, string[] binaryfiles)
        {
            //if there is no binary files we are gonna post just one file - old syntax or simply unencrypted PGC file
            if (binaryfiles == null || binaryfiles.Length == 0)
                return PostSingleFile(dataToPost);
            //else
            return PostMultipleFiles(dataToPost, binaryfiles);
        }
        #endregion
    }

    public class FileParameter
    {
        public byte[] File { get; set; }
        public string FileName { get; set; }
        public string ContentType { get; set; }
        public FileParameter(byte[] file) : this(file, null) { }
        public FileParameter(byte[] file, string filename) : this(file, filename, null) { }
        public FileParameter(byte[] file, string filename, string contenttype)
        {
            File = file;
            FileName = filename;
            ContentType = contenttype;
        }
    }
    #endregion

    #region PenDirector transaction types defined as XSD
    //
    // Based on xsd version: penDirector_v1.0.0.xsd
    //

    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://www.pen-vendor.example/pendirector")]
    public class PenDirectorTransactionType {
        
        private PenMeta commonField;

        private PenDirectorTransactionTypeNotification notificationField;
        
        private PenDirectorTransactionTypePgc[] pgcField;

        internal PenDirectorTransactionType() {
            this.commonField = new PenMeta();
        }

        internal void AddPGCReport(PenDirectorTransactionTypePgc fileReport)
        {
            if(this.pgcField == null)
                this.pgcField = new PenDirectorTransactionTypePgc[0];

            System.Array.Resize<PenDirectorTransactionTypePgc>(
                ref this.pgcField, this.pgcField.Length + 1);
            this.pgcField[this.pgcField.Length - 1] = fileReport;
        }

        internal void AddBinaryReport(PenDirectorTransactionTypePgc pgcReport, string[] BinaryFiles,
            string ConfigurationName)
        {
            if (BinaryFiles == null || BinaryFiles.Length == 0)
                return;

            int offset = 0;

            if (this.pgcField == null)
                this.pgcField = new PenDirectorTransactionTypePgc[BinaryFiles.Length];
            else
            {
                offset = this.pgcField.Length;
                System.Array.Resize<PenDirectorTransactionTypePgc>(
                    ref this.pgcField, this.pgcField.Length + BinaryFiles.Length);
            }

            for (int i = 0; i < BinaryFiles.Length; i ++)
            {
                PenDirectorTransactionTypePgc report = new PenDirectorTransactionTypePgc();
                this.pgcField[i + offset] = report;

                report.FileName = BinaryFiles[i];
                report.PGCCreationStatus = pgcReport.PGCCreationStatus;
                report.PGCPostStatus = pgcReport.PGCPostStatus;
                report.Type = PGCTypes.STANDARD;
                report.ConfigurationName = ConfigurationName;
            }
        }
        
        /// <remarks/>
        public PenMeta Common {
            get {
                return this.commonField;
            }
            set {
                this.commonField = value;
            }
        }
        
        /// <remarks/>
        public PenDirectorTransactionTypeNotification Notification
        {
            get
            {
                return this.notificationField;
            }
            set
            {
                this.notificationField = value;
            }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute("Pgc")]
        public PenDirectorTransactionTypePgc[] Pgc {
            get {
                return this.pgcField;
            }
            set {
                this.pgcField = value;
            }
        }
    }

    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true, Namespace="http://www.pen-vendor.example/pendirector")]
    [System.Xml.Serialization.XmlRootAttribute(Namespace="http://www.pen-vendor.example/pendirector", IsNullable=false)]
    public class Transactions {
        
        private object[] itemsField;
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute("ForwarderTrans", typeof(TransactionsForwarderTrans))]
        [System.Xml.Serialization.XmlElementAttribute("PenDirectorTrans", typeof(TransactionsPenDirectorTrans))]
        [System.Xml.Serialization.XmlElementAttribute("PenKeyloaderTrans", typeof(TransactionsPenKeyloaderTrans))]
        [System.Xml.Serialization.XmlElementAttribute("PenUpgraderTrans", typeof(TransactionsPenUpgraderTrans))]
        [System.Xml.Serialization.XmlElementAttribute("RepostTrans", typeof(RepostTransactionType))]
        [System.Xml.Serialization.XmlElementAttribute("ShipmentModeTrans", typeof(TransactionsShipmentModeTrans))]
        public object[] Items {
            get {
                return this.itemsField;
            }
            set {
                this.itemsField = value;
            }
        }
    }

    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://www.pen-vendor.example/pendirector")]
    public class PenUpgraderTransactionType {
        
        private PenMeta commonField;
        
        private string beforeVersionField;
        
        private string afterVersionField;
        
        private string penModelField;

        internal PenUpgraderTransactionType() {
            this.commonField = new PenMeta();
        }

        /// <remarks/>
        public PenMeta Common {
            get {
                return this.commonField;
            }
            set {
                this.commonField = value;
            }
        }
        
        /// <remarks/>
        public string BeforeVersion {
            get {
                return this.beforeVersionField;
            }
            set {
                this.beforeVersionField = value;
            }
        }
        
        /// <remarks/>
        public string AfterVersion {
            get {
                return this.afterVersionField;
            }
            set {
                this.afterVersionField = value;
            }
        }
        
        /// <remarks/>
        public string PenModel {
            get {
                return this.penModelField;
            }
            set {
                this.penModelField = value;
            }
        }

        
    }

    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true, Namespace="http://www.pen-vendor.example/pendirector")]
    public class TransactionsPenDirectorTrans : PenDirectorTransactionType, ITransaction
    {
        
        private int idField;
        
        private bool idFieldSpecified;

        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public int id
        {
            get {
                return this.idField;
            }
            set {
                this.idField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool idSpecified
        {
            get {
                return this.idFieldSpecified;
            }
            set {
                this.idFieldSpecified = value;
            }
        }

        internal TransactionsPenDirectorTrans()
        {
            // this is a default constructor, wich is needed for this class to work 
            // well with XmlSerialization            
        }

        public void DeduceStatus()
        {
            if (Common.Status !=  StatusType.SUCCESS)
                return;
            
            if (Pgc != null)
            {
                foreach (PenDirectorTransactionTypePgc pgc in Pgc)
                {
                    if (pgc.PGCCreationStatus == StatusType.FAILED ||
                        pgc.PGCPostStatus == StatusType.FAILED)
                    {
                        Common.Status = StatusType.FAILED;
                        return;
                    }
                }
            }

            if (Notification != null && 
                    Notification.Status == StatusType.FAILED)
                Common.Status = StatusType.FAILED;
        }
    }
    #endregion
    
    #region Custom PenDirector and Repost transaction types
    //
    // This classes must not be in xsd
    //
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://www.pen-vendor.example/pendirector")]
    public class pgc{
        
        private string configurationNameField;
        
        private string fileNameField;
        
        private StatusType pGCCreationStatusField;
        
        private StatusType pGCPostStatusField;

        private PGCTypes typeField;
        
        private string pageAddressesField;

        /// <remarks/>
        public string ConfigurationName {
            get {
                return this.configurationNameField;
            }
            set {
                this.configurationNameField = value;
            }
        }
        
        /// <remarks/>
        public string FileName {
            get {
                return this.fileNameField;
            }
            set {
                this.fileNameField = value;
            }
        }
        
        /// <remarks/>
        public StatusType PGCCreationStatus {
            get {
                return this.pGCCreationStatusField;
            }
            set {
                this.pGCCreationStatusField = value;
            }
        }
        
        /// <remarks/>
        public StatusType PGCPostStatus {
            get {
                return this.pGCPostStatusField;
            }
            set {
                this.pGCPostStatusField = value;
            }
        }

        /// <remarks/>
        public PGCTypes Type
        {
            get
            {
                return this.typeField;
            }
            set
            {
                this.typeField = value;
            }
        }
        
        /// <remarks/>
        public string PageAddresses {
            get {
                return this.pageAddressesField;
            }
            set {
                this.pageAddressesField = value;
            }
        }
    }

    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://www.pen-vendor.example/pendirector")]
    public class RepostTransactionType : ITransaction
    {
        private PenMeta commonField;
        
        private pgc pgcField;
        
        private int idField;
        
        private bool idFieldSpecified;
        /// <remarks/>
        public PenMeta Common
        {
            get
            {
                return this.commonField;
            }
            set
            {
                this.commonField = value;
            }
        }
        
        /// <remarks/>
        public pgc Pgc
        {
            get
            {
                return this.pgcField;
            }
            set
            {
                this.pgcField = value;
            }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public int id
        {
            get
            {
                return this.idField;
            }
            set
            {
                this.idField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool idSpecified
        {
            get
            {
                return this.idFieldSpecified;
            }
            set
            {
                this.idFieldSpecified = value;
            }
        }

        public void DeduceStatus()
        {
            if (Common.Status != StatusType.SUCCESS)
                return;
            
            if (Pgc != null)
            {
                if (Pgc.PGCCreationStatus == StatusType.FAILED ||
                    Pgc.PGCPostStatus == StatusType.FAILED)
                {
                    Common.Status = StatusType.FAILED;
                    return;
                }
            }
        }

        public RepostTransactionType() {
        }
    }
    #endregion

    #region private classes
    class EventSeed {
        public EventSeed(System.Delegate delegateToCall, object arg
            , ILogger logger)
        {
            _delegateToCall = delegateToCall;
            _argument = arg;
            _logger = logger;
            _thread = new System.Threading.Thread(new System.Threading.ThreadStart(ThreadFunction));
            _thread.Name = "EventSeed";
        }

        public void Notify()
        {
            _thread.Start();
        }

        private void ThreadFunction()
        {
            try
            {
                _delegateToCall.DynamicInvoke(new object[] {_argument});
            }
            catch (Exception ex)
            {
                if (_logger != null)
                    _logger.error("Failed to notify subscriber", ex);
            }
        }

        private System.Delegate _delegateToCall;
        private object _argument;
        private System.Threading.Thread _thread;
        private ILogger _logger;
    }
#endregion
}
