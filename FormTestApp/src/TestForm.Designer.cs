namespace FormTestApp
{
    partial class TestForm
    {
        private System.ComponentModel.IContainer components = null;

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                components?.Dispose();
                picPagina.Image?.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.picPagina = new System.Windows.Forms.PictureBox();
            this.pnlInferior = new System.Windows.Forms.Panel();
            this.pnlFirma = new System.Windows.Forms.Panel();
            this.pnlBotones = new System.Windows.Forms.FlowLayoutPanel();
            this.btnAnterior = new System.Windows.Forms.Button();
            this.lblPagina = new System.Windows.Forms.Label();
            this.btnSiguiente = new System.Windows.Forms.Button();
            this.btnBorrar = new System.Windows.Forms.Button();
            this.btnAceptar = new System.Windows.Forms.Button();
            this.btnCancelar = new System.Windows.Forms.Button();
            // picPagina
            this.picPagina.Dock = System.Windows.Forms.DockStyle.Fill;
            this.picPagina.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom;
            this.picPagina.BackColor = System.Drawing.Color.Gray;
            this.picPagina.Name = "picPagina";
            // pnlFirma: the signature pad
            this.pnlFirma.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pnlFirma.BackColor = System.Drawing.Color.White;
            this.pnlFirma.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.pnlFirma.Cursor = System.Windows.Forms.Cursors.Cross;
            this.pnlFirma.Name = "pnlFirma";
            this.pnlFirma.MouseDown += new System.Windows.Forms.MouseEventHandler(this.pnlFirma_MouseDown);
            this.pnlFirma.MouseMove += new System.Windows.Forms.MouseEventHandler(this.pnlFirma_MouseMove);
            this.pnlFirma.MouseUp += new System.Windows.Forms.MouseEventHandler(this.pnlFirma_MouseUp);
            this.pnlFirma.Paint += new System.Windows.Forms.PaintEventHandler(this.pnlFirma_Paint);
            // pnlBotones
            this.pnlBotones.Dock = System.Windows.Forms.DockStyle.Right;
            this.pnlBotones.FlowDirection = System.Windows.Forms.FlowDirection.TopDown;
            this.pnlBotones.Width = 220;
            this.pnlBotones.Controls.AddRange(new System.Windows.Forms.Control[] { this.btnAnterior, this.lblPagina, this.btnSiguiente, this.btnBorrar, this.btnAceptar, this.btnCancelar });
            this.btnAnterior.Text = "< Anterior";
            this.btnAnterior.Name = "btnAnterior";
            this.btnAnterior.Width = 200;
            this.btnAnterior.Click += new System.EventHandler(this.btnAnterior_Click);
            this.lblPagina.Name = "lblPagina";
            this.lblPagina.AutoSize = true;
            this.btnSiguiente.Text = "Siguiente >";
            this.btnSiguiente.Name = "btnSiguiente";
            this.btnSiguiente.Width = 200;
            this.btnSiguiente.Click += new System.EventHandler(this.btnSiguiente_Click);
            this.btnBorrar.Text = "Borrar firma";
            this.btnBorrar.Name = "btnBorrar";
            this.btnBorrar.Width = 200;
            this.btnBorrar.Click += new System.EventHandler(this.btnBorrar_Click);
            this.btnAceptar.Text = "Aceptar";
            this.btnAceptar.Name = "btnAceptar";
            this.btnAceptar.Width = 200;
            this.btnAceptar.Enabled = false;
            this.btnAceptar.Click += new System.EventHandler(this.btnAceptar_Click);
            this.btnCancelar.Text = "Cancelar";
            this.btnCancelar.Name = "btnCancelar";
            this.btnCancelar.Width = 200;
            this.btnCancelar.Click += new System.EventHandler(this.btnCancelar_Click);
            // pnlInferior
            this.pnlInferior.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.pnlInferior.Height = 200;
            this.pnlInferior.Controls.Add(this.pnlFirma);
            this.pnlInferior.Controls.Add(this.pnlBotones);
            // TestForm
            this.ClientSize = new System.Drawing.Size(800, 900);
            this.Controls.Add(this.picPagina);
            this.Controls.Add(this.pnlInferior);
            this.Name = "TestForm";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Firma";
        }

        private System.Windows.Forms.PictureBox picPagina;
        private System.Windows.Forms.Panel pnlInferior;
        private System.Windows.Forms.Panel pnlFirma;
        private System.Windows.Forms.FlowLayoutPanel pnlBotones;
        private System.Windows.Forms.Button btnAnterior;
        private System.Windows.Forms.Label lblPagina;
        private System.Windows.Forms.Button btnSiguiente;
        private System.Windows.Forms.Button btnBorrar;
        private System.Windows.Forms.Button btnAceptar;
        private System.Windows.Forms.Button btnCancelar;
    }
}
