using System;
using System.Windows.Forms;
using System.IO;
using System.Diagnostics;

namespace FormTestApp
{
    static class Program
    {
        /// <summary>
        /// The main entry point for the application.
        /// </summary>
        [STAThread]
        static void Main(string[] args)
        {
            if (File.Exists("wacom.txt"))
            {
                File.Delete("wacom.txt");
            }

            if (args.Length != 0)
            {
                convertirPDFaPNG(args[0].ToString());
            }
            else
            {
                convertirPDFaPNG("202032171757506.pdf");
            }

            
            Application.EnableVisualStyles();
            Application.SetCompatibleTextRenderingDefault(false);
            Application.Run(new TestForm());
        }

        private static void convertirPDFaPNG(string nombrePDF)
        {
            string rutaDestino, args;

            string pathGS = Application.StartupPath + "\\";
            // %02d is filled by Ghostscript with the page number, so page 3 becomes
            // fondo\Pag03.png. The fondo folder is relative to the working directory.
            // Path.Combine gives the platform's separator: Mono's argument parsing drops a bare backslash.
            rutaDestino = Path.Combine("fondo", "Pag%02d.png");
            // Double quotes are stripped because the name is wrapped in quotes on the Ghostscript
            // command line; a quote inside it would end the argument early. A null name becomes an
            // empty argument.
            string nombreSeguro = (nombrePDF ?? string.Empty).Replace("\"", string.Empty);
            args = "-dNOPAUSE -sDEVICE=png16m" + " -r300" + " -o" + rutaDestino + " \"" + nombreSeguro + "\"";
            try
            {
                using (Process p = new Process())
                {
                    p.StartInfo.FileName = pathGS + @"..\gswin32c\gswin32c.exe";
                    p.StartInfo.Arguments =args;
                    p.StartInfo.CreateNoWindow = true;
                    p.StartInfo.WindowStyle = ProcessWindowStyle.Hidden;
                    p.Start();
                    // Waits so that every page image exists before the form opens.
                    p.WaitForExit();                    
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message);
                // The error is shown and then rethrown, so the form never opens when the
                // conversion cannot start.
                throw ex;
            }
        }
    }
}
