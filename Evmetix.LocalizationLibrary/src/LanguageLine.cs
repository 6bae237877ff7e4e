using System;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;

namespace Evmetix.LocalizationLibrary
{
    /// <summary>
    /// One file line in the form: id, whitespace, quoted text.
    /// </summary>
    class LanguageLine
    {
        /// <summary>
        /// Index 0 is the id and index 1 the text. Both stay null until Parse succeeds.
        /// </summary>
        string[] _tokens = new string[arraySize];
        const int arraySize = 2;
        const string spaceDelimeter = " \t";
        string _rawString;
        int line;
        LanguageFileReader _reader;

        public LanguageLine(string line, int lineNumber, LanguageFileReader reader)
        {
            _reader = reader;

            // Trims only spaces and tabs; other whitespace stays.
            _rawString = line.Trim(spaceDelimeter.ToCharArray());
            this.line = lineNumber;
            // processes the line to get rid of comments
            GetRidOfComments();
        }

        public string getToken(int index)
        {
            // An index past 1 yields "" instead of throwing.
            if (index >= arraySize)
            {
                return "";
            }
            return _tokens[index];
        }

        public bool Valid
        {
            get { return VerifyLine(); }
        }

        public int Line
        {
            get { return line; }
        }

        public bool IsComment()
        {
            const char symbolHash = '#';
            const char symbolSlash = '/';
            // Lines starting with '#' are comments.
            return (_rawString.Length > 0 && _rawString[0] == symbolHash || _rawString.Length > 1 && _rawString[0] == symbolSlash && _rawString[1] == symbolSlash);
        }

        public bool IsEmpty()
        {
            return (_rawString.Length == 0);
        }

        /// <summary>
        /// Example: HELLO "Hi %s\n" gives the tokens "HELLO" and "Hi {0}" followed by a real
        /// newline.
        /// </summary>
        public bool Parse()
        {
            // don't parse comments
            if (IsComment()) { return true; }

            // process our line
            GetRidOfComments();
            if (VerifyLine() == false) { return false; }
            // A delimiter is guaranteed here because VerifyLine requires one after the id.
            int p = _rawString.IndexOfAny(spaceDelimeter.ToCharArray());

            // substring some substring from m_rawString and trim excessive symbols
            _tokens[0] = _rawString.Substring(0, p);
            string sLocalizedtext = _rawString.Substring(p, _rawString.Length - p);
            // Strips quotes only at the ends, so escaped inner quotes survive until the
            // replacement below.
            sLocalizedtext = sLocalizedtext.Trim(new Char[] { ' ', '\t' });
            if (sLocalizedtext.StartsWith("\"")) { sLocalizedtext = sLocalizedtext.Substring(1); }
            if (sLocalizedtext.EndsWith("\"")) { sLocalizedtext = sLocalizedtext.Substring(0, sLocalizedtext.Length - 1); }

            // convert standard mask \" (\n, \t etc) to standard charachters
            // Escapes are read left to right in one pass, so the text \\n ends up as a backslash and n.
            sLocalizedtext = Regex.Replace(sLocalizedtext, @"\\([\\""nrt])", m =>
                m.Groups[1].Value == "n" ? "\n" :
                m.Groups[1].Value == "r" ? "\r" :
                m.Groups[1].Value == "t" ? "\t" : m.Groups[1].Value);

            // Runs after unescaping, so an escaped "\%" is no longer preceded by a backslash at
            // this point.
            sLocalizedtext = ReplaceFormatSpecifiers(sLocalizedtext);

            // if it's a reference to an external file
            if (sLocalizedtext.Length > 0 && sLocalizedtext[0] == '@')
            {
                // construct full path to the file
                string sRefPath = Path.GetDirectoryName(_reader.FilePath) + '\\' + sLocalizedtext.Trim(new Char[] { '@' });
                // A leading '@' names a file in the same folder whose whole content becomes the
                // text.
                string text = _reader.ReadFile(sRefPath);

                // if file exists and reading is a success 
                if (text != null)
                {
                    sLocalizedtext = text;
                }
            }
            _tokens[1] = sLocalizedtext;
            return true;
        }

        /// <summary>
        /// Replaces each '%' and the character after it with a numbered placeholder from {0}.
        /// Example: "%s of %d" becomes "{0} of {1}". A '%' preceded by a backslash is skipped.
        /// </summary>
        private string ReplaceFormatSpecifiers(string str)
        {
            string result = str;
            int index = 0;
            int counter = 0;
            do
            {
                index = result.IndexOf("%", index);
                if (index == -1)
                {
                    break;
                }
                if (index == 0 || (index > 0 && result[index - 1] != '\\'))
                {
                    // Removes the '%' and the character after it, whatever it is.
                    result = result.Remove(index, Math.Min(2, result.Length - index));
                    result = result.Insert(index, "{" + counter + "}");
                    ++counter;
                    ++index;
                }
                else
                {
                    ++index;
                }
            } while (index != -1);
            return result;
        }

        // verifies if the line has correct format
        bool VerifyLine()
        {
            const char symbolMarker = '\"';
            const char symbolSlash = '\\';

            // A line starting with a quote has no id.
            if (_rawString.Length > 0 && _rawString[0] == '\"') { return false; }

            // try first section - command
            int i = 0;
            for (; i < _rawString.Length; i++)
            {
                if (IsDelimeter(_rawString[i]))
                {
                    ++i;
                    break;
                }
            }
            // Reject when nothing follows the first delimiter.
            if (_rawString.Length <= i) { return false; }
            // try 2nd section - text to output
            bool hasOpenAndClosedPair = false;

            // line must be in \"\", and that's what we look for.
            bool hasOpenMarker = false;
            for (; i < _rawString.Length; i++)
            {
                if (!IsDelimeter(_rawString[i]))
                {
                    // try to find open marker
                    if (!hasOpenMarker && _rawString[i] == symbolMarker && _rawString[i - 1] != symbolSlash)
                    {
                        hasOpenMarker = true;
                        continue;
                    }
                    // if we have, now look for the closed marker
                    else
                        if (hasOpenMarker && _rawString[i] == symbolMarker && _rawString[i - 1] != symbolSlash)
                        {
                            ++i;
                            hasOpenAndClosedPair = true;
                            hasOpenMarker = false;
                            continue;
                        }
                    // if we found something that wasn't a delimiter after close marker was found
                    else
                        if (hasOpenAndClosedPair)
                        {
                            // Anything other than whitespace after the closing quote makes the
                            // line invalid.
                            return false;
                        }
                }
            }
            // if only open marker was found 
            if (hasOpenMarker) { return false; }
            // if line doesn't have second section
            if (hasOpenAndClosedPair == false) { return false; }
            return true;
        }

        bool IsDelimeter(char symbol)
        {
            return spaceDelimeter.Contains(symbol);
        }

        // Gets rid of commnets in the line
        void GetRidOfComments()
        {
            // Cuts the line at the first "//" found outside quotes.
            bool insideQuotes = false;
            const char symbolMarker = '\"';
            const char symbolSlash = '/';
            for (int i = 0; i < _rawString.Length; i++)
            {
                // if we are outside of the "" then we might want to update the state
                if (insideQuotes == false && _rawString[i] == symbolMarker)
                {
                    insideQuotes = true;
                    continue;
                }
                else
                    // if we found closing - alse update the state
                    if (insideQuotes && _rawString[i] == symbolMarker && _rawString[i - 1] != '\\')
                    {
                        insideQuotes = false;
                        continue;
                    }
                    //  quit at the first occurance of the comments pattern
                    else
                        if (i != 0 && insideQuotes == false && _rawString[i] == symbolSlash && _rawString[i - 1] == symbolSlash)
                        {
                            _rawString = _rawString.Substring(0, i - 1);
                            return;
                        }
            }
        }
    }
}
