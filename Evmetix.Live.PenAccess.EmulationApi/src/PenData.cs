using System;
using System.Linq;
using Evmetix.Live.PenAccess.Common;

namespace Evmetix.Live.PenAccess.EmulationApi
{
    /// <summary>
    /// Differnet data types that can be transfered to / from pens by Level 0 API function.
    /// </summary>
    internal class InternalPenData
    {
        /// <summary>
        /// The type of data the pen data represents.
        /// </summary>
        public PenDataType Type;

        /// <summary>
        /// The data buffer if type is not set to "Strokes".
        /// If type is "Strokes" this should not be used.
        /// </summary>
        public Byte[] Data;

        /// <summary>
        /// The path to the file if type is set to "Strokes".
        /// If type is set to anything other than "Strokes" this should not be used.
        /// </summary>
        public String FilePath;

        /// <summary>
        /// An array of page addresses identifying what pages you want to load. Default behavior is to load all pages.
        /// </summary>
        public String[] PageAddresses;
    }

    /// <summary>
    /// This is the public wrapper for data sent to or from an emulated pen. Each constructor fills
    /// either Data or FilePath and leaves the other null.
    /// </summary>
    public class PenData
    {
        public PenData(PenDataType type, Byte[] data)
        {
            // The buffer reference is stored as given, so later changes to the caller's array are
            // seen through this object.
            _data.Type    = type;
            _data.Data    = data;
        }        

        /// <summary>
        /// This form is for file-backed data such as strokes. FilePath is stored without being
        /// checked.
        /// </summary>
        public PenData(PenDataType type, String filePath)
        {
            _data.Type     = type;
            _data.FilePath = filePath;
        }

        internal InternalPenData Data { get { return _data; } }

        /// <summary>
        /// The inner object is created with the wrapper and never replaced. The Data property
        /// always returns this same instance.
        /// </summary>
        private InternalPenData _data = new InternalPenData();
    }
}
