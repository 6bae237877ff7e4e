Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Windows.Forms
Imports System.Data.OleDb
Imports System.Security.Cryptography
Partial Public Class Principal
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs when the form is disposed, so the stroke capture process is stopped whenever the window
    ''' is torn down, not only when the user closes it.
    ''' </summary>
    Private Sub Principal_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        ' The GetStrokes this form started is ended by its Process (under Mono its name is
        ' "mono-sgen"); waiting for its exit keeps the loop below from killing it a second time.
        If procesoGetStrokes IsNot Nothing AndAlso Not procesoGetStrokes.HasExited Then
            procesoGetStrokes.Kill()
            procesoGetStrokes.WaitForExit()
        End If
        ' The name is matched without the ".exe" extension. If no such process is running, the
        ' loop body never runs and nothing happens.
        For Each proceso As Process In System.Diagnostics.Process.GetProcessesByName("Getstrokes")
            proceso.Kill()
            ' Leaves after the first match, so at most one process is killed per dispose. Any
            ' further instances with the same name keep running.
            Exit For
        Next
    End Sub
End Class
