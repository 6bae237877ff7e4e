using System;
using System.CodeDom.Compiler;
using System.Xml.Serialization;

namespace penDirectorLogic
{
	[Serializable]
	[GeneratedCode("xsd", "4.0.30319.33440")]
	[XmlType(Namespace = "http://vendor.example/pendirector")]
	public enum EventTypes
	{
		CLEAR_CERTIFICATE = 0,
		INSTALL_CERTIFICATE = 1,
		INSTALL_AUTHENTIFICATOR = 2,
	}

	[Serializable]
	[GeneratedCode("xsd", "4.0.30319.33440")]
	[XmlType(Namespace = "http://vendor.example/pendirector")]
	public enum PGCTypes
	{
		ENCRYPTED = 0,
		STANDARD = 1,
	}

	[Serializable]
	[GeneratedCode("xsd", "4.0.30319.33440")]
	[XmlType(Namespace = "http://vendor.example/pendirector")]
	public enum StatusType
	{
		SUCCESS = 0,
		FAILED = 1,
		[XmlEnum("N/A")]
		NA = 2,
		NODATA = 3,
		CANCELED = 4,
	}
}
