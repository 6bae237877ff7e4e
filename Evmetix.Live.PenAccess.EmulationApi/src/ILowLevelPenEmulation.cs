using System.IO;

namespace Evmetix.Live.PenAccess.EmulationApi
{
    /// <summary>
    /// Interface exposing access to a pen's internal memory, for specific features that don't require
    /// higher level API's. You should only need to use this Low Level Interface if the core functionality is not sufficient.
    /// </summary>
    public interface ILowLevelPenEmulation
    {
        /// <summary>
        /// Gets the object with identifier requested.
        /// </summary>
        /// <param name="id">The id of the object to retrieve.</param>        
        System.IO.Stream Get(string id);

        /// <summary>
        /// Sets the object with identifier requested.
        /// </summary>
        /// <param name="id">The id of the object to set.</param>
        /// <param name="data">The data of the object.</param>        
        void Set(string id, Stream data);

        /// <summary>
        /// Removes object with given path 
        /// </summary>
        /// <param name="id">The id of the object to remove.</param>
        void Remove(string id);
    }
}
