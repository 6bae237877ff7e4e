using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Text;
using System.Windows.Forms;

namespace FormTestApp
{
    /// <summary>
    /// Shows the pages that Program rendered to fondo\PagNN.png and captures a signature drawn
    /// on the pad (the mouse stands in for the tablet). Aceptar writes it to wacom.txt in the
    /// working directory, where the caller reads it; closing otherwise leaves no wacom.txt.
    /// </summary>
    public partial class TestForm : Form
    {
        private readonly List<string> paginas;
        private int paginaActual;
        private readonly List<List<int[]>> trazos = new List<List<int[]>>();
        private List<int[]> trazo;
        private readonly Stopwatch reloj = new Stopwatch();

        public TestForm()
        {
            InitializeComponent();
            // Only the pages written by this run: a longer document rendered before leaves older ones.
            DateTime inicio = Process.GetCurrentProcess().StartTime;
            paginas = Directory.Exists("fondo")
                ? Directory.GetFiles("fondo", "Pag*.png").Where(f => File.GetLastWriteTime(f) >= inicio).OrderBy(f => f).ToList()
                : new List<string>();
            MostrarPagina(0);
        }

        private void MostrarPagina(int indice)
        {
            paginaActual = indice;
            Image anterior = picPagina.Image;
            picPagina.Image = paginas.Count == 0 ? null : Image.FromStream(new MemoryStream(File.ReadAllBytes(paginas[indice])));
            anterior?.Dispose();
            lblPagina.Text = paginas.Count == 0 ? "Sin páginas" : "Página " + (indice + 1) + " de " + paginas.Count;
            btnAnterior.Enabled = indice > 0;
            btnSiguiente.Enabled = indice < paginas.Count - 1;
        }

        private void btnAnterior_Click(object sender, EventArgs e) => MostrarPagina(paginaActual - 1);

        private void btnSiguiente_Click(object sender, EventArgs e) => MostrarPagina(paginaActual + 1);

        private void pnlFirma_MouseDown(object sender, MouseEventArgs e)
        {
            if (e.Button != MouseButtons.Left) return;
            reloj.Start();
            trazo = new List<int[]> { new[] { (int)reloj.ElapsedMilliseconds, e.X, e.Y } };
            trazos.Add(trazo);
            btnAceptar.Enabled = true;
        }

        private void pnlFirma_MouseMove(object sender, MouseEventArgs e)
        {
            if (trazo == null) return;
            trazo.Add(new[] { (int)reloj.ElapsedMilliseconds, e.X, e.Y });
            pnlFirma.Invalidate();
        }

        private void pnlFirma_MouseUp(object sender, MouseEventArgs e)
        {
            trazo = null;
            pnlFirma.Invalidate();
        }

        private void pnlFirma_Paint(object sender, PaintEventArgs e)
        {
            e.Graphics.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias;
            using (Pen pluma = new Pen(Color.Navy, 2))
                foreach (List<int[]> t in trazos.Where(t => t.Count > 1))
                    e.Graphics.DrawLines(pluma, t.Select(p => new Point(p[1], p[2])).ToArray());
        }

        private void btnBorrar_Click(object sender, EventArgs e)
        {
            trazos.Clear();
            reloj.Reset();
            btnAceptar.Enabled = false;
            pnlFirma.Invalidate();
        }

        /// <summary>
        /// wacom.txt: "SIGNATURE 1", "AREA width height" (the pad in pixels), then per stroke
        /// "STROKE count" and one "ms x y" line per point (ms from the first touch), CRLF-ended.
        /// </summary>
        private void btnAceptar_Click(object sender, EventArgs e)
        {
            StringBuilder firma = new StringBuilder("SIGNATURE 1\r\n");
            firma.Append("AREA " + pnlFirma.Width + " " + pnlFirma.Height + "\r\n");
            foreach (List<int[]> t in trazos)
            {
                firma.Append("STROKE " + t.Count + "\r\n");
                foreach (int[] p in t) firma.Append(p[0] + " " + p[1] + " " + p[2] + "\r\n");
            }
            File.WriteAllText("wacom.txt", firma.ToString(), Encoding.ASCII);
            Close();
        }

        private void btnCancelar_Click(object sender, EventArgs e) => Close();
    }
}
