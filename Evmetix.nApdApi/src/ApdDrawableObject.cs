using System.Drawing;

namespace Evmetix.nApdApi
{
	/// <summary>
	/// Defines a common interface for all drawable objects.
	/// </summary>
	public interface ApdDrawableObject
	{
		/// <summary>
		///  The size estimated drawn size of the object
		/// </summary>
		Rectangle Bounds
		{
			// The rectangle is an estimate of the drawn area, not an exact hit box.
			get;
		}
	}
}
