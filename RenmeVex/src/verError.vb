''' <summary>
''' Shows a text (a send's whole answer, an error, the program's information) in a read-only box.
''' </summary>
Public Class verError

    Private Sub butCerrar_Click(ByVal sender As Object, ByVal e As EventArgs) Handles butCerrar.Click
        Me.Close()
    End Sub

End Class
