Partial Class Principal
    Inherits System.Windows.Forms.Form

    Friend WithEvents Pestañas As System.Windows.Forms.TabControl
    Friend WithEvents TabEnvios As System.Windows.Forms.TabPage
    Friend WithEvents TabImpresion As System.Windows.Forms.TabPage
    Friend WithEvents ContextMenuStrip2 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents TabConfiguracion As System.Windows.Forms.TabPage
    Friend WithEvents WebBrowser1 As System.Windows.Forms.WebBrowser
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtUrlEnvio As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtURLImpresion As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtIDPuesto As System.Windows.Forms.TextBox
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents butBorrarEnviosPendientes As System.Windows.Forms.Button
    Friend WithEvents LimpiarToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ReenviarPendientesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents oTimer As System.Windows.Forms.Timer
    Friend WithEvents FSW As System.IO.FileSystemWatcher
    Friend WithEvents cmbImpresora As System.Windows.Forms.ComboBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents FSWSplit As System.IO.FileSystemWatcher
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents butReenviar As System.Windows.Forms.Button
    Friend WithEvents butLimpiar As System.Windows.Forms.Button
    Friend WithEvents dgv As System.Windows.Forms.DataGridView
    Friend WithEvents BackgroundWorker2 As System.ComponentModel.BackgroundWorker
    Friend WithEvents RadioDirecto As System.Windows.Forms.RadioButton
    Friend WithEvents RadioWinPr2 As System.Windows.Forms.RadioButton
    Friend WithEvents lblProgreso As System.Windows.Forms.Label
    Friend WithEvents chkConfiguracion As System.Windows.Forms.CheckBox
    Friend WithEvents chkImprimir As System.Windows.Forms.CheckBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents txtRutaEscucha As System.Windows.Forms.TextBox
    Friend WithEvents butCambiarFolder As System.Windows.Forms.Button
    Friend WithEvents RadioPs2Write As System.Windows.Forms.RadioButton
    Friend WithEvents txtReintentos As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtBooks As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents ToolStripProgressBar1 As System.Windows.Forms.ToolStripProgressBar
    Friend WithEvents ToolStripStatusLabel1 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents txtLimpiar As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents chkPenStrokes As System.Windows.Forms.CheckBox
    Friend WithEvents TabHDFirma As System.Windows.Forms.TabPage
    Friend WithEvents btnSeleccionarPDF As System.Windows.Forms.Button

End Class
