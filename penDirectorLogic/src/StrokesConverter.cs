/*
 * Turns pen data of type STF into PGC11 data and passes every other input through unchanged.
 * StrokesConverter hands the STF stream to InkConverter along with the current PenBrand. It then
 * checks that the converted bytes parse into at least one raw page before wrapping them in
 * Pgc11StrokeData, which keeps the page addresses of the input. An empty stream, a conversion
 * without pages, or any exception returns the original object, so each input always maps to
 * exactly one IPenData.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Evmetix.LogInterface;
using Evmetix.Live.InkConverter;
using System.IO;
using Evmetix.Live.PenAccess.Client;
using Evmetix.nApdApi;
using Evmetix.Live.PenAccess.Common;

namespace penDirectorLogic
{
    /// <summary>
    /// Wraps converted PGC11 bytes as IPenData; GetAsStream hands out the same MemoryStream on
    /// every call, so readers share its position.
    /// </summary>
    internal class Pgc11StrokeData : IPenData
    {
        private MemoryStream _pgc11Stream;
        private Evmetix.Live.PenAccess.Client.PageAddress[] _addresses;

        public Pgc11StrokeData(byte[] data, Evmetix.Live.PenAccess.Client.PageAddress[] addresses)
        {
            _pgc11Stream = new MemoryStream(data);
            _addresses = addresses;
        }
        #region IPenData Members

        public PenDataType GetDataType()
        {
            return PenDataType.PGC11;
        }

        public Stream GetAsStream()
        {
            return _pgc11Stream;
        }

        public long GetDataSize()
        {
            return _pgc11Stream.Length;
        }

        public string SaveToFile(string filePath)
        {
            throw new Exception("Method not supported!!!");
        }

        public Evmetix.Live.PenAccess.Client.PageAddress[] GetPageAddresses()
        {
            return _addresses;
        }

        #endregion

        #region IDisposable Members

        public void Dispose()
        {
        }

        #endregion
    }
    /// <summary>
    /// Class used for converting tuscany strokes into pgc11 strokes
    /// </summary>
    internal class StrokesConverter
    {
        private ILogger _logger;
        private string _penBrand;
        public StrokesConverter(ILogger logger)
        {
            _logger = logger;
        }

        public string PenBrand
        {
          get { return _penBrand; }
          set { _penBrand = value; }
        }

        /// <summary>
        /// Returns a new wrapper only when the input is STF, its stream is non-empty and the result
        /// holds at least one page; in every other case, exceptions included, the same input object
        /// is returned.
        /// </summary>
        public IPenData ConvertToPgc11(IPenData data)
        {
            byte[] asRaw = null;
            try
            {
                if (data.GetDataType() != PenDataType.STF)
                {
                    return data;
                }

                Stream dataStream = data.GetAsStream();

                if (dataStream.Length > 0)
                {
                    // convert from stf to pgc11 for notebook
                    using (MemoryStream pgc11 = InkConverter.ConvertStfToPgc11(dataStream, ConversionOptions.StfToPgc11and2to1, PenBrand))
                    {
                        // The bytes are copied out before the using block disposes the converter's
                        // stream; this copy backs both the page check and the returned wrapper.
                        asRaw = pgc11.ToArray();
                        PenData converted = new PenData(asRaw);
                        // Parsing the bytes with PenData acts as a validity check: a conversion
                        // that yields no pages falls through to returning the original data.
                        Pages pages = converted.RawPages;
                        if (pages != null && pages.Count > 0)
                        {
                            return new Pgc11StrokeData(asRaw, data.GetPageAddresses());
                        }
                    }
                }
            }
            catch (Exception e)
            {
                // The logger may be null, in which case failures are swallowed silently.
                if (_logger != null)
                {
                    _logger.error("StrokesConverter.ConvertToPgc11 failed", e);
                }
            }
            return data;

        }

        /// <summary>
        /// Converts element by element in array order, so the list has the same length and order as
        /// the input, with unconverted items kept as they were.
        /// </summary>
        public List<IPenData> ConvertToPgc11(IPenData[] dataArray)
        {
            List<IPenData> convertedStrokes = new List<IPenData>();

            foreach (IPenData data in dataArray)
            {
                convertedStrokes.Add(ConvertToPgc11(data));
            }

            return convertedStrokes;
        }
       
    }
}
