<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class verError
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.txtError = New System.Windows.Forms.TextBox()
        Me.butCerrar = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'txtError
        '
        Me.txtError.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtError.Location = New System.Drawing.Point(12, 12)
        Me.txtError.Multiline = True
        Me.txtError.Name = "txtError"
        Me.txtError.ReadOnly = True
        Me.txtError.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtError.Size = New System.Drawing.Size(460, 200)
        Me.txtError.TabIndex = 0
        '
        'butCerrar
        '
        Me.butCerrar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.butCerrar.Location = New System.Drawing.Point(397, 220)
        Me.butCerrar.Name = "butCerrar"
        Me.butCerrar.Size = New System.Drawing.Size(75, 27)
        Me.butCerrar.TabIndex = 1
        Me.butCerrar.Text = "Cerrar"
        Me.butCerrar.UseVisualStyleBackColor = True
        '
        'verError
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(484, 257)
        Me.Controls.Add(Me.butCerrar)
        Me.Controls.Add(Me.txtError)
        Me.Name = "verError"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Respuesta"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents txtError As System.Windows.Forms.TextBox
    Friend WithEvents butCerrar As System.Windows.Forms.Button
End Class
