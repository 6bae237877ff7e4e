/*
 * Public, read-only view of a loaded language: its culture code and the native name that
 * CultureInfo gives for it.
 */
using System;
using System.Globalization;

namespace Evmetix.LocalizationLibrary
{
    public class Language : IComparable
    {
        HeavyLanguage _owner;
        int _cultureCode;

        internal Language(int cultureCode, HeavyLanguage owner)
        {
            _cultureCode = cultureCode;
            _owner = owner;
        }

        public string NativeLanguge
        {
            get
            {
                // GetCultureInfo throws for codes CultureInfo does not recognise, and ToString
                // inherits that.
                return CultureInfo.GetCultureInfo(_cultureCode).NativeName;
            }
        }

        public int CultureCode
        {
            get { return _cultureCode; }
        }

        /// <summary>
        /// Reports equality only: 0 when obj is a Language with the same culture code, and -1 for
        /// null, other types or any other code.
        /// </summary>
        public int CompareTo(object obj)
        {
            Language item = obj as Language;
            if (item == null || item._cultureCode != _cultureCode)
            {
                return -1;
            }
            else
                return 0;
        }

        public override string ToString()
        {
            return this.NativeLanguge;
        }
    }
}
