// Stand-in: the members of Word's interop types that RenmeVex calls, and a "Word.Application"
// class for VB's CreateObject. Documents (.doc, .docx, .rtf) are turned into PDF by Debian's
// LibreOffice: `libreoffice --headless --convert-to pdf` (package libreoffice-writer). Not the maker's code.
using System;
using System.Diagnostics;
using System.IO;
using System.Runtime.InteropServices;

namespace Microsoft.Office.Interop.Word
{
    public enum WdPaperSize
    {
        wdPaperA4 = 7
    }

    public enum WdExportFormat
    {
        wdExportFormatPDF = 17
    }

    public interface Application
    {
        Documents Documents { get; }
    }

    [ComVisible(true)]
    [ProgId("Word.Application")]
    public class ApplicationClass : Application
    {
        readonly Documents _documents = new Documents();
        public Documents Documents { get { return _documents; } }
    }

    public class Documents
    {
        public Document Open(object FileName)
        {
            string path = Path.GetFullPath((string)FileName);
            if (!File.Exists(path)) throw new FileNotFoundException("Word stand-in: document not found", path);
            return new Document(path);
        }
    }

    public class PageSetup
    {
        /// <summary>
        /// PaperSize is only stored here and the LibreOffice conversion never reads it, whereas
        /// Word lays the document out on the paper size set.
        /// </summary>
        public WdPaperSize PaperSize { get; set; }
    }

    public class Document
    {
        readonly string _path;
        readonly PageSetup _pageSetup = new PageSetup();

        internal Document(string path) { _path = path; }

        public string FullName { get { return _path; } }
        public PageSetup PageSetup { get { return _pageSetup; } }

        /// <summary>Writes the document as PDF to OutputFileName through LibreOffice.</summary>
        public void ExportAsFixedFormat(string OutputFileName, WdExportFormat ExportFormat)
        {
            // Only PDF is accepted by this stub, while Word's ExportAsFixedFormat also writes XPS.
            if (ExportFormat != WdExportFormat.wdExportFormatPDF) throw new NotSupportedException("Word stand-in: only PDF export");
            string outDir = Path.Combine(Path.GetTempPath(), "wordstandin-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(outDir);
            try
            {
                var psi = new ProcessStartInfo("libreoffice",
                    "--headless --convert-to pdf --outdir \"" + outDir + "\" \"" + _path + "\"");
                psi.UseShellExecute = false;
                psi.RedirectStandardOutput = true;
                psi.RedirectStandardError = true;
                // A private profile so that a running LibreOffice does not take the job.
                psi.EnvironmentVariables["HOME"] = outDir;
                using (Process p = Process.Start(psi))
                {
                    p.StandardOutput.ReadToEnd();
                    string err = p.StandardError.ReadToEnd();
                    p.WaitForExit();
                    string produced = Path.Combine(outDir, Path.GetFileNameWithoutExtension(_path) + ".pdf");
                    if (!File.Exists(produced))
                        throw new IOException("Word stand-in: LibreOffice did not convert " + _path + " (exit " + p.ExitCode + ") " + err);
                    string target = Path.GetFullPath(OutputFileName);
                    if (File.Exists(target)) File.Delete(target);
                    File.Move(produced, target);
                }
            }
            finally
            {
                try { Directory.Delete(outDir, true); } catch { }
            }
        }

        /// <summary>
        /// Close does nothing in this stub, while in Word it closes the open document.
        /// </summary>
        public void Close() { }
    }
}
