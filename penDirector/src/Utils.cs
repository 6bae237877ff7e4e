/*
 * Static UI helpers: they copy or merge log files to a path the user picks, append bold-titled
 * lines to a rich text box, and append base64 lines to a file. The dialog overloads report
 * failures through the application's message box, while the path-only merge lets exceptions reach
 * its caller.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using System.IO;

using penDirectorLogic;
using System.Xml;
using System.Xml.Serialization;
using System.Drawing;

namespace penDirector
{
    class Utils
    {
        /// <summary>
        /// Returns true only when the source path is non-empty, the user confirms the dialog and
        /// the copy succeeds; an existing target file is overwritten.
        /// </summary>
        public static bool SaveToFile(SaveFileDialog exportLogFileDlg, string sourceFilePath)
        {
            bool result = false;

            if (!string.IsNullOrEmpty(sourceFilePath))
            {
                if (exportLogFileDlg.ShowDialog() == DialogResult.OK)
                {
                    FileInfo sourceFileInfo = new FileInfo(sourceFilePath);
                    if (!sourceFileInfo.Exists)
                    {
                        MessageBox.Show("Could not save log.");
                    }
                    try
                    {
                        sourceFileInfo.CopyTo(exportLogFileDlg.FileName, true);
                        result = true;
                    }
                    catch (Exception ex)
                    {
                        MessageBox.Show(ex.Message, "Could not save log.");
                    }
                }
            }
            return result;
        }

        /// <summary>
        /// Nothing happens for an empty sourceDir or a cancelled dialog; merge errors are shown
        /// instead of thrown.
        /// </summary>
        public static void ExportTransactionLog(SaveFileDialog exportLogFileDlg, string sourceDir)
        {
            if (!string.IsNullOrEmpty(sourceDir))
            {
                if (exportLogFileDlg.ShowDialog() == DialogResult.OK)
                {
                    try
                    {
                        ExportTransactionLog(exportLogFileDlg.FileName, sourceDir);
                    }
                    catch (Exception ex)
                    {
                        MessageBox.Show(ex.Message, "Could not save log.");
                    }
                }
            }
        }

        /// <summary>
        /// Every file in sourceDir, sorted by full path, must deserialize as Transactions; their
        /// Items are concatenated in that order into one document.
        /// </summary>
        public static void ExportTransactionLog(string destinationFile, string sourceDir)
        {
            var files = Directory.EnumerateFiles(sourceDir).OrderBy(file => file);

            XmlSerializer xsTransactions = new XmlSerializer(typeof(Transactions));

            Transactions tranasctions = new Transactions();
                        
            List<object> allTranasctionItems = new List<object>();

            XmlReaderSettings readerSettings = new XmlReaderSettings();
            // Input files may not carry a DTD, and external resources are never resolved while
            // reading.
            readerSettings.DtdProcessing = DtdProcessing.Prohibit;
            readerSettings.XmlResolver = null;

            foreach (string filePath in files)
            {
                Transactions currentTransactions;
                using (Stream fileStream = new FileInfo(filePath).OpenRead())
                using (XmlReader reader = XmlReader.Create(fileStream, readerSettings))
                {
                    currentTransactions = xsTransactions.Deserialize(reader) as Transactions;
                }
              
                // A file with null Items adds nothing; if no file has items, an empty array is
                // written.
                if(currentTransactions.Items != null)
                    allTranasctionItems.AddRange(currentTransactions.Items);
            }

            tranasctions.Items = allTranasctionItems.ToArray();
            // FileMode.Create replaces any existing destination file.
            using (FileStream outputStream = new FileStream(destinationFile, FileMode.Create))
            {
                xsTransactions.Serialize(outputStream, tranasctions);
            }
        }

        /// <summary>
        /// Writes "title: value" with a bold title, then restores the earlier selection font so the
        /// value and later text are not bold.
        /// </summary>
        public static void AddLineIfValueNotNullOrEmpty(RichTextBox detailedInfo, string value, string title)
        {
            if (!string.IsNullOrEmpty(value))
            {
                Font defFont = detailedInfo.SelectionFont;
                Font boldFont = new Font(defFont, FontStyle.Bold);
                detailedInfo.SelectionFont = boldFont;
                detailedInfo.AppendText(title + ": ");
                detailedInfo.SelectionFont = defFont;
                detailedInfo.AppendText(value + Environment.NewLine);
            }
        }

        /// <summary>
        /// Appends the bytes as one base64 line, creating the file if absent; every error, a null
        /// array included, is swallowed silently.
        /// </summary>
        public static void AddByteArrayToFile(string pathToFile, byte[] array)
        {
            try
            {
                StreamWriter writer = new StreamWriter(pathToFile, true);
                writer.WriteLine(Convert.ToBase64String(array));
                writer.Close();
            }
            catch (Exception)
            { }
        }

    }

}
