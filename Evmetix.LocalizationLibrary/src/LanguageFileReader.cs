/*
 * Reads a language file line by line and feeds each parsed line to an ILineAnalyser. ReadLanguage
 * pairs it with a HeavyLanguage for the header data, and ReadDictionary with a LanguageDictionary
 * for the strings. Comment and empty lines are skipped; any other line must parse, or InvalidLine
 * is thrown. File errors become library exceptions. Each LanguageLine receives this reader so it
 * can load text from files named after @, relative to FilePath, through ReadFile.
 */
using System.IO;

namespace Evmetix.LocalizationLibrary
{
    class LanguageFileReader
    {
        public LanguageFileReader(string filename)
        {
            _fileName = filename;
        }

        public HeavyLanguage ReadLanguage()
        {
            HeavyLanguage language = new HeavyLanguage(_fileName);
            ReadAndFeedLines(language);
            return language;
        }

        public LanguageDictionary ReadDictionary()
        {
            LanguageDictionary dictionary = new LanguageDictionary();
            ReadAndFeedLines(dictionary);
            return dictionary;
        }
       
        void ReadAndFeedLines(ILineAnalyser lineAnalyser)
        {
            StreamReader streamReader = null;
            try
            {

                streamReader = new StreamReader(_fileName);

                // do it until we read all data from the file
                // wait until we hace all the informaiton we need to use this file
                // Evmetix.Pen.Language analyser connstantly need to know culture code and the norsion of the file, so we stop reading a file
                // when we got all the data we need. 
                int lineNumber = 1;
                while (!lineAnalyser.HaveAllTheInfo() && !streamReader.EndOfStream)
                {
                    string lineString = streamReader.ReadLine();
                    if (lineString == null) { break; }
                    LanguageLine line = new LanguageLine(lineString, lineNumber, this);
                    if(line.IsComment() || line.IsEmpty())
                    {
                        // Skipped lines still advance the counter, so reported numbers match the
                        // physical lines of the file.
                        ++lineNumber;
                    }
                    else
                    {
                        // Parse fails unless the line is a key followed by whitespace and one
                        // closed quoted text; the whole read is then aborted.
                        if (line.Parse() == false) { throw new InvalidLine(_fileName, lineNumber); }
                        try
                        {
                            lineAnalyser.ProcessLine(line);
                        }
                        catch (NotUniqueIdFound ex)
                        {
                            // LanguageDictionary knows only the line number, so the error is
                            // rebuilt here with the file path.
                            throw new NotUniqueIdFound(_fileName, ex.LineNumber);
                        }
                        ++lineNumber;
                    }
                }
            }
            catch (FileNotFoundException)
            {
                // FileNotFoundException derives from IOException, so this catch has to come before
                // the general one.
                throw new NoSuchLanguageFile(_fileName);
            }
            catch (IOException)
            {
                // Every other IO error, a missing directory included, becomes
                // FailedToReadLanguageFile.
                throw new FailedToReadLanguageFile(_fileName);
            }
            finally
            {
                if (streamReader != null) { streamReader.Close(); }
            }
        }

        public string ReadFile(string filePath)
        {
            StreamReader streamReader = null;
            try
            {
                streamReader = new StreamReader(filePath);
                return streamReader.ReadToEnd();
            }
            catch (IOException)
            {
            }
            finally
            {
                if (streamReader != null) { streamReader.Close(); }
            }
            // Reached after an IOException; on null, LanguageLine keeps the @ reference text as it
            // is.
            return null;
        }

        public string FilePath
        {
            get { return _fileName; }
        }

        string _fileName;
    }
}
