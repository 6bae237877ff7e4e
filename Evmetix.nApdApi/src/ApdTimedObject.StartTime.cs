using System;

namespace Evmetix.nApdApi
{
	/// <summary>
	/// Defines a common interface for all time medaed objects
	/// </summary>
	public partial interface ApdTimedObject
	{
		/// <summary>
		/// The estimated start time of the corresponding object
		/// </summary>
		DateTime StartTime
		{
			// The start time is an estimate, so ordering by it may not match actual writing order.
			get;
		}
	}
}
