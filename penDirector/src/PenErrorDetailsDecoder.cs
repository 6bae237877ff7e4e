/*
 * Maps a pen error to display text, but the code is ignored and every value yields the localized
 * ID_ERROR_PEN string.
 */
using Evmetix.Live.PenAccess.Common;
using static penDirector.penDirectorApp;

namespace penDirector
{
    internal class PenErrorDetailsDecoder
    {
        public static string DecodeError(PEN_ERROR error)
        {
            return LocalizationManager.GetString("ID_ERROR_PEN");
        }
    }
}
