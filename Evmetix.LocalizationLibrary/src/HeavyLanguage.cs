/*
 * Collects a language file's header data: LanguageFileReader feeds it each parsed line, and lines
 * whose first token is LOCALE_DESCRIPTION or FILE_VERSION set the culture code and version.
 * LanguageManager keeps one of these per culture code. It attaches a LanguageDictionary only while
 * the language is selected, and hands callers the lightweight Language objects made by
 * ProduceLightLanguage.
 */
namespace Evmetix.LocalizationLibrary
{
    class HeavyLanguage : ILineAnalyser
    {
        // culture code
        int _cultureCode = 0;
        // version of the file
        string fileVersion;
        // dictionary is here while reading language. 
        LanguageDictionary dictionary;

        // token we are looking for
        const string cultureCodeC = "LOCALE_DESCRIPTION";
        const string fileVersionC = "FILE_VERSION";

        // tokens matched
        int tokensMatched = 0;
        string filePath;

        public HeavyLanguage(string path)
        {
            filePath = path;
        }

        public string FilePath
        {
            get { return filePath; }
        }

        public int CultureCode
        {
            get { return _cultureCode; }
        }

        public Language ProduceLightLanguage()
        {
            return new Language(_cultureCode, this);
        }

        public string Version
        {
            get { return fileVersion; }
        }

        // analysis
        public bool ProcessLine(LanguageLine line)
        {
            // look for the token we are interest in and catch it
            if (line.getToken(0) == cultureCodeC)
            {
                try
                {
                    // A non-numeric value leaves the code unchanged (0 if it was never set), but
                    // the line still counts toward tokensMatched below.
                    _cultureCode = int.Parse(line.getToken(1));
                }
                catch
                {
                }
                ++tokensMatched;
            }
            else if (line.getToken(0) == fileVersionC)
            {
                fileVersion = line.getToken(1);
                ++tokensMatched;
            }

            // Lines with any other first token are ignored, and the result is always true.
            return true;
        }

        public bool HaveAllTheInfo()
        {
            return tokensMatched >= 3;
        }

        public LanguageDictionary LanguageDictionary
        {
            get
            {
                return dictionary;
            }
            set
            {
                dictionary = value;
            }
        }
    }
}
