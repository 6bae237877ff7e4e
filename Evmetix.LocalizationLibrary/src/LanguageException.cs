/*
 * Defines the library's error types, all deriving from LanguageException so that callers can catch
 * a single base type. Each one builds its message from the file, folder or line it concerns.
 * LanguageFileReader turns IO failures, bad lines and duplicate ids into these types.
 * LanguageManager raises the folder errors and the duplicate-culture error while it builds its
 * language list.
 */
using System;

namespace Evmetix.LocalizationLibrary
{
    public class LanguageException : ApplicationException
    {
        public LanguageException(string errorMessage)
            : base(errorMessage)
        {
        }
    }

    public class FailedToReadLanguageFile : LanguageException
    {
        public FailedToReadLanguageFile(string filePath) : base("Problem when opening/reading file " + filePath) { }
    }

    public class InvalidLine : LanguageException
    {
        /// <summary>
        /// lineNumber counts every physical line, comments and blank lines included, so it matches
        /// the line as it appears in the file.
        /// </summary>
        public InvalidLine(string filePath, int lineNumber) : base("Line " + lineNumber.ToString() + " is invalid. File: " + filePath) { }
    }

    public class NotUniqueIdFound : LanguageException
    {
        private int lineNumber;
        public NotUniqueIdFound(string filePath, int lineNumber) : base("Line " + lineNumber.ToString() + " contains duplicate ID. File: " + filePath)
        {
            this.lineNumber = lineNumber;
        }
        public NotUniqueIdFound(int lineNumber) : base("Line " + lineNumber.ToString() + " contains duplicate ID.")
        {
            this.lineNumber = lineNumber;
        }

        /// <summary>
        /// LanguageFileReader reads this when it rebuilds the error with the file path, so the
        /// original line number is kept.
        /// </summary>
        public int LineNumber
        {
            get { return lineNumber; }
        }
    }

    public class LanguageFolderWasntFound : LanguageException
    {
        public LanguageFolderWasntFound(string folder) : base("Language folder wasn't found " + folder) { }
    }

    public class DuplicatedFileFound : LanguageException
    {

        /// <summary>
        /// Thrown by UpdateLanguageList when two files with the expected version carry the same
        /// culture code.
        /// </summary>
        public DuplicatedFileFound(string filename) : base(filename + " has the same cultute code as another language file.") { }
    }

    public class NoLanguageFileFound : LanguageException
    {
        public NoLanguageFileFound(string folderPath) : base("No language file can be found in folder: " + folderPath) { }
    }

    public class NoSuchLanguageFile : LanguageException
    {
        public NoSuchLanguageFile(string filePath) : base("File is not found: " + filePath) { }
    }

    public class WrongFileEncoding : LanguageException
    {
        public WrongFileEncoding(string filePath) : base("File has wrong encoding: " + filePath) { }
    }

    public class NoDefaultLanguageFile : LanguageException
    {
        public NoDefaultLanguageFile() : base("Default language wasn't found.") { }
    }
}
