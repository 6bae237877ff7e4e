using System;

namespace Evmetix.nApdApi
{
	/// <summary>
	/// Defines a common interface for all Container of Attribute. The interface 
	/// defines a read only behaviour wher it is possible to read the attributes defined  
	/// in a APD document.
	/// </summary>
	public interface ApdAttributeContianer
	{
		/// <summary>
		/// Attributes defined in the APD Document
		/// </summary>
		string[] Attributes
		{
			// This is read-only; implementers only expose the attribute names.
			get;
		}

		/// <summary>
		/// Checks if a speific Attribute is defined
		/// </summary>
		/// <param name="attributeName"> The attribut name </param>
		/// <returns> True if the attribute exist False it does not </returns>
		bool HasAttribute(string attributeName);
	
		/// <summary>
		///  Gets the attribute value of the speicified attribute
		/// </summary>
		/// <param name="attributeName">The Attribute of interes </param>
		/// <returns>The value of the Attribute or an empty string</returns>
		string GetAttributeValue(string attributeName);

	}
}
