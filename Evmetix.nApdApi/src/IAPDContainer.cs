namespace Evmetix.nApdApi
{
	/// <summary>
	/// Defines a common interface for all containers holding logical entities
	/// </summary>
	public interface IAPDContainer<T> {
		/// <summary>
		/// Get the item on position n in the container
		/// </summary>
		/// <param name="index">The position of interest</param>
		/// <returns> The item or a Null item</returns>
		T GetItem(uint index);
		/// <summary>
		/// Gets the number of items in Container
		/// </summary>
		uint Count
		{
			// Count is unsigned, so an empty container reports 0 and valid indexes for GetItem run
			// from 0 to Count minus 1.
			get;
		}
	}
}
