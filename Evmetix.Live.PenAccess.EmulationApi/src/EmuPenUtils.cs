using System;
using System.Collections.Generic;
using System.Linq;
using Evmetix.Live.PenAccess.Common;
using Evmetix.Live.Common;

namespace Evmetix.Live.PenAccess.EmulationApi
{
    /// <summary>
    /// This class provide help methods for various part in the emulator.
    /// </summary>
    internal static class EmuPenUtils
    {
        /// <summary>
        /// This maps emulated product ids to pen models, with the decimal form noted beside each
        /// hex key. Every pen model appears once, so a reverse lookup by model finds exactly one
        /// key. For example, UltimateLargeMem maps to 0x0709, which is 1801.
        /// </summary>
        private static readonly Dictionary<UInt16, PenType> _types = new Dictionary<UInt16, PenType>
        {
            { 0x0700, PenType.UltimateSmallMem },  //1792
            { 0x0710, PenType.Uchida },            //1808
            { 0x0711, PenType.UchidaTouch },       //1809
            { 0x0712, PenType.UchidaSlate },       //1810
            { 0x0704, PenType.Standard },          //1796
            { 0x0706, PenType.UltimateSmallMemEx },//1798
            { 0x0709, PenType.UltimateLargeMem },  //1801
            { 0x0715, PenType.MikaS },             //1813
            { 0x0714, PenType.SonyHero },          //1812
            { 0x0708, PenType.OpenPen },           //1800
            { 0x0707, PenType.Cipher },            //1799
        };

        /// <summary>
        /// Converts a PenType to a pid used by the his pen type.
        /// 
        /// Not precise since many PenTypes use same pid (or PenType do not exists as pens).
        /// </summary>
        /// <param name="penType"></param>
        /// <returns></returns>
        public static UInt16 PenTypeToPid(PenType penType)
        {
            // For a pen type not in the table, FirstOrDefault returns a default KeyValuePair, so
            // the pid is 0. UltimateLargeMem gives 0x0709.
            return _types.FirstOrDefault(x => x.Value == penType).Key;
        }

        /// <summary>
        /// Converts a pid to a pentype.
        /// 
        /// Not precise since many PenTypes use same pid.</summary>
        /// <param name="pid">The pid to translate</param>
        /// <returns>The PenType associated with given pid.</returns>
        public static PenType PidToPenType(UInt16 pid)
        {
            // An unknown pid falls back to UltimateSmallMem rather than failing. So
            // PidToPenType(PenTypeToPid(t)) returns t only for the mapped types.
            return (_types.ContainsKey(pid)) ? _types[pid] : PenType.UltimateSmallMem;
        }

        /// <summary>
        /// Gets the vendor id used by all emulated pens.
        /// </summary>
        public static UInt16 VendorID { get { return 0x1E61; } }
    }
}
