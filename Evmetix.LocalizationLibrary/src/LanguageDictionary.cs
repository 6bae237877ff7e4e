/*
 * Holds the id-to-text pairs of one language file; HaveAllTheInfo is always false, so
 * LanguageFileReader feeds it every line up to the end of the file.
 */
using System.Collections.Generic;

namespace Evmetix.LocalizationLibrary
{
    class LanguageDictionary : ILineAnalyser
    {
        Dictionary<string, string> dictionary;

        public LanguageDictionary()
        {
            dictionary = new Dictionary<string, string>();
        }

        public bool ProcessLine(LanguageLine line)
        {
            string key = line.getToken(0);
            // Only the line number is known here; LanguageFileReader rethrows the error with the
            // file path added.
            if (dictionary.ContainsKey(key)) { throw new NotUniqueIdFound(line.Line); }
            dictionary.Add(key, line.getToken(1));
            return true;
        }

        public bool HaveAllTheInfo()
        {
            return false;
        }


        public string GetString(string id)
        {
            // A missing id throws KeyNotFoundException, which LanguageManager.GetString catches.
            return dictionary[id];
        }
    }
}
