/*
 * Scans a folder for .dat language files and keeps one HeavyLanguage per culture code, but only
 * for files whose FILE_VERSION equals the expected version. It then serves strings from the
 * selected language. The public Initialize must run first: it stores the version and logger, then
 * scans the folder. Selecting a language reads that language's whole dictionary from disk, drops
 * the previous dictionary and raises ChangeLanguage. Callers only ever receive Language objects.
 */
using System;
using System.IO;
using System.Collections.Generic;
using Evmetix.LogInterface;

namespace Evmetix.LocalizationLibrary
{
    public delegate void ChangeLanguageEvent();

    public class LanguageManager
    {
        public event ChangeLanguageEvent ChangeLanguage;

        Dictionary<int, HeavyLanguage> _languageList;
        HeavyLanguage _currentLanguage = null;
        ILogger _logger = null;
        string _expectedVersion;
        string _languageFolder;

        const int defaultLanguage = 1033;

        public LanguageManager()
        {
            _languageList = new Dictionary<int, HeavyLanguage>();
        }

        void Initialize(string langugeFolder)
        {
            _languageFolder = langugeFolder;
            UpdateLanguageList();
        }

        /// <summary>
        /// Returns true only when the set of culture codes changed. Example: the old list holds
        /// codes 10 and 20, and the folder now yields only 10. No code is new, but the counts 1 and
        /// 2 differ, so the list is replaced. When the codes are the same, the existing
        /// HeavyLanguage objects and their dictionaries stay in place.
        /// </summary>
        public bool UpdateLanguageList()
        {
            bool newFilesFound = false;
            try
            {
                Dictionary<int, HeavyLanguage> newList = new Dictionary<int, HeavyLanguage>();
                // produce language list
                DirectoryInfo dirInfo = new DirectoryInfo(_languageFolder);
                FileInfo[] files = dirInfo.GetFiles("*.dat");

                if (files.Length == 0)
                {
                    throw new NoLanguageFileFound(_languageFolder);
                }

                foreach (FileInfo f in files)
                {
                    LanguageFileReader reader = new LanguageFileReader(f.FullName);

                    // An InvalidLine or file error here aborts the scan and leaves _languageList
                    // as it was.
                    HeavyLanguage language = reader.ReadLanguage();
                    // add the language to the list only if it does have the version we expect
                    if (this._expectedVersion.Equals(language.Version))
                    {
                        if (_languageList.ContainsKey(language.CultureCode) == false)
                        {
                            newFilesFound = true;
                        }
                        if (newList.ContainsKey(language.CultureCode))
                        {
                            throw new DuplicatedFileFound(f.FullName);
                        }
                        newList.Add(language.CultureCode, language);
                    }
                }
                if (newFilesFound == false) { newFilesFound = newList.Count != _languageList.Count; }
                if (newFilesFound)
                {
                    _languageList = newList;
                }
            }
            catch (DirectoryNotFoundException)
            {
                // DirectoryInfo.GetFiles throws DirectoryNotFoundException when the folder does
                // not exist.
                throw new LanguageFolderWasntFound(_languageFolder);
            }
            return newFilesFound;
        }


        public void Initialize(string langugeFolder, ILogger logger, string expectedVersion)
        {
            // Must be set before the scan, because UpdateLanguageList calls Equals on it.
            this._expectedVersion = expectedVersion;
            this._logger = logger;
            Initialize(langugeFolder);
        }

        public string GetString(string id)
        {
            // Stays empty when no language is selected or the id is missing; only a missing id is
            // logged, and only when a logger was given.
            string result = "";
            try
            {
                if (_currentLanguage != null)
                {
                    result = _currentLanguage.LanguageDictionary.GetString(id);
                }
            }
            catch (KeyNotFoundException)
            {
                if (_logger != null)
                {
                    _logger.error(string.Format("Word for id {0} wasn't found, file {1}", id, _currentLanguage.FilePath));
                }
            }
            return result;
        }
        public Language GetCurrentLanguage()
        {
            Language language = null;
            if (_currentLanguage != null)
            {
                // A new Language is made on each call, so compare the results by CultureCode
                // rather than by reference.
                language = _currentLanguage.ProduceLightLanguage();
            }
            return language;
        }

        // Returns - list of languages available
        public Language[] GetLanguagesAvailable()
        {
            List<Language> result = new List<Language>();
            foreach (HeavyLanguage heavyLanguage in _languageList.Values)
            {
                result.Add(heavyLanguage.ProduceLightLanguage());
            }
            return result.ToArray();
        }

        // Parameters: anguage culture code
        public void SelectLanguage(int cultureCode)
        {
            // verify if we don't duplicate efforts
            if (_currentLanguage != null && cultureCode == _currentLanguage.CultureCode)
            {
                // Re-selecting the current code does nothing: there is no file read and no event.
                return;
            }
            // Unknown codes are ignored silently, leaving the current language as it is.
            if (_languageList.ContainsKey(cultureCode))
            {
                HeavyLanguage newLanguage = _languageList[cultureCode];
                LanguageFileReader reader = new LanguageFileReader(newLanguage.FilePath);
                // Store the dictionary.
                // The old one will be garbage collected since it's not referenced any more
                // If dictionary is read sucsesfully
                newLanguage.LanguageDictionary = reader.ReadDictionary();
                if (newLanguage.LanguageDictionary != null)
                {
                    // Only the selected language holds a dictionary, so the old one is detached
                    // before switching.
                    if (_currentLanguage != null)
                        _currentLanguage.LanguageDictionary = null;
                    _currentLanguage = newLanguage;
                    // Raised after the switch, so handlers that call GetString already get the new
                    // texts.
                    if (ChangeLanguage != null) { ChangeLanguage(); }
                }
            }
        }

        // Selects language by Culture Code
        public void SelectLanguage(Language language)
        {
            SelectLanguage(language.CultureCode);
        }

        // Selects default language
        public void SelectDefaultLanguage()
        {
            // Has no effect when no loaded file carries the defaultLanguage code.
            SelectLanguage(defaultLanguage);
        }

        /// <summary>
        /// Turns a numeric culture code or a culture name into its English name. The input is
        /// returned unchanged when the lookup throws. A numeric input of -1 is looked up as a name,
        /// since -1 marks "not numeric".
        /// </summary>
        string ConvertLanguageIdToString(string sLanguage)
        {
            string result = sLanguage;
            int cultureCode = -1;
            // if It's nummeric then it doesn't have a string
            try
            {
                cultureCode = int.Parse(sLanguage);
            }
            catch
            {
            }

            try
            {
                System.Globalization.CultureInfo cultureInfo;
                if (cultureCode != -1)
                {
                    cultureInfo = System.Globalization.CultureInfo.GetCultureInfo(cultureCode);
                }
                else
                {
                    cultureInfo = System.Globalization.CultureInfo.GetCultureInfo(sLanguage);
                }
                result = cultureInfo.EnglishName;
            }
            catch
            {
                return result;
            }

            return result;
        }
    }
}
