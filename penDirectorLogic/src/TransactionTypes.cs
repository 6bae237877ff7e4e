/*
 * Declares the transaction log entries as plain properties over backing fields, so XmlSerializer
 * can read and write them through their parameterless constructors. PenMeta is the shared header
 * (pen id, connection, status, time) that the keyloader, forwarder and shipment-mode entries carry
 * as Common, and those constructors create it up front so callers can set Common.Status at once.
 * Each class that implements ITransaction adds an id written as an XML attribute, guarded by an
 * idSpecified flag, plus a DeduceStatus hook. Only TransactionsForwarderTrans gives that hook a
 * body, which can turn a success into a failure from its Pgc results.
 */
namespace penDirectorLogic
{
    //
    // Transaction types of the transaction log, in the style of the xsd-generated classes in
    // penDirectorConfiguration.cs (XmlSerializer of Transactions writes and reads them).
    //

    /// <remarks/>
    [System.SerializableAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://www.pen-vendor.example/pendirector")]
    public class PenMeta {

        private string penIdField;

        private string connectionField;

        /// <summary>
        /// Being an enum, a new PenMeta holds the StatusType whose underlying value is 0 until
        /// someone assigns one.
        /// </summary>
        private StatusType statusField;

        /// <summary>
        /// Left at DateTime.MinValue unless set; it has no Specified partner, so XmlSerializer
        /// writes it either way.
        /// </summary>
        private System.DateTime timeStampField;

        /// <remarks/>
        public string PenId {
            get { return this.penIdField; }
            set { this.penIdField = value; }
        }

        /// <remarks/>
        public string Connection {
            get { return this.connectionField; }
            set { this.connectionField = value; }
        }

        /// <remarks/>
        public StatusType Status {
            get { return this.statusField; }
            set { this.statusField = value; }
        }

        /// <remarks/>
        public System.DateTime TimeStamp {
            get { return this.timeStampField; }
            set { this.timeStampField = value; }
        }
    }

    /// <remarks/>
    [System.SerializableAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true, Namespace="http://www.pen-vendor.example/pendirector")]
    public class PenDirectorTransactionTypePgc : pgc {
    }

    /// <remarks/>
    [System.SerializableAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true, Namespace="http://www.pen-vendor.example/pendirector")]
    public class PenDirectorTransactionTypeNotification {

        private StatusType statusField;

        private string pGCPageIncludeField;

        private string notSubscribedField;

        /// <remarks/>
        public StatusType Status {
            get { return this.statusField; }
            set { this.statusField = value; }
        }

        /// <remarks/>
        public string PGCPageInclude {
            get { return this.pGCPageIncludeField; }
            set { this.pGCPageIncludeField = value; }
        }

        /// <remarks/>
        public string NotSubscribed {
            get { return this.notSubscribedField; }
            set { this.notSubscribedField = value; }
        }
    }

    /// <remarks/>
    [System.SerializableAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true, Namespace="http://www.pen-vendor.example/pendirector")]
    public class TransactionsPenUpgraderTrans : PenUpgraderTransactionType, ITransaction {

        private int idField;

        /// <summary>
        /// XmlSerializer writes the id attribute only while this flag is true, and sets it to true
        /// when a read entry has the attribute. It starts false, so an entry whose idSpecified is
        /// never set is written without any id, even when id is not 0.
        /// </summary>
        private bool idFieldSpecified;

        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public int id {
            get { return this.idField; }
            set { this.idField = value; }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool idSpecified {
            // XmlIgnore keeps the flag itself out of the XML; it only switches id on or off.
            get { return this.idFieldSpecified; }
            set { this.idFieldSpecified = value; }
        }

        /// <summary>
        /// This parameterless constructor is what XmlSerializer calls to create the entry when
        /// reading; unlike the other entries' constructors, its body creates no PenMeta.
        /// </summary>
        public TransactionsPenUpgraderTrans() {
        }

        // The upgrade job sets Common.Status itself.
        public void DeduceStatus() {
        }
    }

    /// <remarks/>
    [System.SerializableAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true, Namespace="http://www.pen-vendor.example/pendirector")]
    public class TransactionsPenKeyloaderTrans : ITransaction {

        private PenMeta commonField;

        private EventTypes eventField;

        private int idField;

        private bool idFieldSpecified;

        public TransactionsPenKeyloaderTrans() {
            // Creating Common here lets a caller set Common.Status right after construction
            // without a null check. When XmlSerializer reads an entry that has a Common element,
            // it assigns the parsed PenMeta through the setter instead.
            this.commonField = new PenMeta();
        }

        /// <remarks/>
        public PenMeta Common {
            get { return this.commonField; }
            set { this.commonField = value; }
        }

        /// <remarks/>
        public EventTypes Event {
            get { return this.eventField; }
            set { this.eventField = value; }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public int id {
            get { return this.idField; }
            set { this.idField = value; }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool idSpecified {
            get { return this.idFieldSpecified; }
            set { this.idFieldSpecified = value; }
        }

        // The certificate jobs set Common.Status themselves.
        public void DeduceStatus() {
        }
    }

    /// <remarks/>
    [System.SerializableAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true, Namespace="http://www.pen-vendor.example/pendirector")]
    public class TransactionsForwarderTrans : ITransaction {

        private PenMeta commonField;

        /// <summary>
        /// Stays null until a Pgc is assigned; DeduceStatus then leaves the status alone.
        /// </summary>
        private pgc pgcField;

        private int idField;

        private bool idFieldSpecified;

        public TransactionsForwarderTrans() {
            // As in the keyloader entry, Common exists before any caller sets its fields.
            this.commonField = new PenMeta();
        }

        /// <remarks/>
        public PenMeta Common {
            get { return this.commonField; }
            set { this.commonField = value; }
        }

        /// <remarks/>
        public pgc Pgc {
            get { return this.pgcField; }
            set { this.pgcField = value; }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public int id {
            get { return this.idField; }
            set { this.idField = value; }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool idSpecified {
            get { return this.idFieldSpecified; }
            set { this.idFieldSpecified = value; }
        }

        /// <summary>
        /// This only ever downgrades: SUCCESS becomes FAILED when either PGCCreationStatus or
        /// PGCPostStatus is FAILED, and every other status, or a missing Pgc, is kept. For example,
        /// SUCCESS with creation SUCCESS and post FAILED ends as FAILED, while FAILED with both PGC
        /// results SUCCESS stays FAILED.
        /// </summary>
        public void DeduceStatus() {
            // The Pgc null test comes before the two reads, so an entry without a Pgc does not
            // throw.
            if (Common.Status == StatusType.SUCCESS && Pgc != null &&
                (Pgc.PGCCreationStatus == StatusType.FAILED || Pgc.PGCPostStatus == StatusType.FAILED))
                Common.Status = StatusType.FAILED;
        }
    }

    /// <remarks/>
    [System.SerializableAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://www.pen-vendor.example/pendirector")]
    public class ShipmentModeTransactionType {

        private PenMeta commonField;

        /// <summary>
        /// Firmware and battery level are kept as text exactly as given; nothing here parses or
        /// range-checks them.
        /// </summary>
        private string firmwareField;

        private string batteryLevelField;

        public ShipmentModeTransactionType() {
            // TransactionsShipmentModeTrans gets this through its implicit base constructor call,
            // so its Common exists from construction too.
            this.commonField = new PenMeta();
        }

        /// <remarks/>
        public PenMeta Common {
            get { return this.commonField; }
            set { this.commonField = value; }
        }

        /// <remarks/>
        public string Firmware {
            get { return this.firmwareField; }
            set { this.firmwareField = value; }
        }

        /// <remarks/>
        public string BatteryLevel {
            get { return this.batteryLevelField; }
            set { this.batteryLevelField = value; }
        }
    }

    /// <remarks/>
    [System.SerializableAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true, Namespace="http://www.pen-vendor.example/pendirector")]
    public class TransactionsShipmentModeTrans : ShipmentModeTransactionType, ITransaction {

        private int idField;

        /// <summary>
        /// Same rule as the other idSpecified flags: id is written only while this is true.
        /// </summary>
        private bool idFieldSpecified;

        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public int id {
            get { return this.idField; }
            set { this.idField = value; }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool idSpecified {
            get { return this.idFieldSpecified; }
            set { this.idFieldSpecified = value; }
        }

        // The shipment-mode switch sets Common.Status itself.
        public void DeduceStatus() {
        }
    }
}
