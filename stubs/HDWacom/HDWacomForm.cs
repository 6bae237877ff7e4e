// Stand-in: HDWacom.HDWacomForm(String), the signature-capture form RenmeVex creates by
// reflection. The constructor shows the request text and a pad signed with the mouse (no tablet
// here); "Aceptar" writes the strokes to firmaWacom.txt beside the program before the constructor
// returns; "Cancelar" writes nothing. firmaWacom.txt: "FIRMA 1", "SIZE <w> <h>", then per stroke
// "STROKE <n>" and n lines "<ms since the stroke's start> <x> <y>". Not the maker's code.
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Text;
using System.Windows.Forms;

namespace HDWacom
{
    public class HDWacomForm : Form
    {
        readonly List<List<int[]>> _strokes = new List<List<int[]>>();
        readonly Stopwatch _clock = new Stopwatch();
        readonly Panel _pad = new Panel();
        List<int[]> _current;

        public HDWacomForm(string request)
        {
            Text = "Firma";
            ClientSize = new Size(520, 330);
            StartPosition = FormStartPosition.CenterScreen;
            var label = new Label { Text = request ?? "", Location = new Point(10, 8), Size = new Size(500, 40) };
            _pad.Location = new Point(10, 52);
            _pad.Size = new Size(500, 230);
            _pad.BackColor = Color.White;
            _pad.BorderStyle = BorderStyle.FixedSingle;
            _pad.MouseDown += (s, e) => { _current = new List<int[]>(); _strokes.Add(_current); _clock.Restart(); Add(e); };
            _pad.MouseMove += (s, e) => { if (_current != null) Add(e); };
            _pad.MouseUp += (s, e) => { if (_current != null) Add(e); _current = null; };
            _pad.Paint += PaintPad;
            var ok = new Button { Text = "Aceptar", Location = new Point(270, 292), Size = new Size(75, 28) };
            var clear = new Button { Text = "Borrar", Location = new Point(350, 292), Size = new Size(75, 28) };
            var cancel = new Button { Text = "Cancelar", Location = new Point(430, 292), Size = new Size(75, 28) };
            ok.Click += (s, e) => { if (_strokes.Count > 0) { Save(); DialogResult = DialogResult.OK; } };
            clear.Click += (s, e) => { _strokes.Clear(); _pad.Invalidate(); };
            cancel.Click += (s, e) => DialogResult = DialogResult.Cancel;
            AcceptButton = ok;
            CancelButton = cancel;
            Controls.AddRange(new Control[] { label, _pad, ok, clear, cancel });
            ShowDialog();
        }

        void Add(MouseEventArgs e)
        {
            _current.Add(new[] { (int)_clock.ElapsedMilliseconds, e.X, e.Y });
            _pad.Invalidate();
        }

        void PaintPad(object sender, PaintEventArgs e)
        {
            foreach (List<int[]> stroke in _strokes)
                for (int i = 1; i < stroke.Count; i++)
                    e.Graphics.DrawLine(Pens.Black, stroke[i - 1][1], stroke[i - 1][2], stroke[i][1], stroke[i][2]);
        }

        void Save()
        {
            var sb = new StringBuilder();
            sb.Append("FIRMA 1\r\nSIZE ").Append(_pad.Width).Append(' ').Append(_pad.Height).Append("\r\n");
            foreach (List<int[]> stroke in _strokes)
            {
                sb.Append("STROKE ").Append(stroke.Count).Append("\r\n");
                foreach (int[] p in stroke) sb.Append(p[0]).Append(' ').Append(p[1]).Append(' ').Append(p[2]).Append("\r\n");
            }
            File.WriteAllText(Path.Combine(Application.StartupPath, "firmaWacom.txt"), sb.ToString());
        }
    }
}
