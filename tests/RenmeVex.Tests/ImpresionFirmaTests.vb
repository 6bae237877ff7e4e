Imports System.Diagnostics
Imports System.Security.Cryptography.X509Certificates
Imports System.Text.RegularExpressions

''' <summary>The pieces of the print and certificate tabs that run without the browser.</summary>
Public Class ImpresionFirmaTests

    Private Shared Sub Ejecutar(exe As String, argumentos As String)
        Using p As Process = Process.Start(New ProcessStartInfo(exe, argumentos) With {.UseShellExecute = False, .RedirectStandardError = True})
            p.StandardError.ReadToEnd()
            p.WaitForExit()
        End Using
    End Sub

    ''' <summary>A PDF left in the watched folder with genps configured goes through genps, then to
    ''' the printer with Ghostscript (WinPr2 method): the printer's spool gets its pages.</summary>
    <Fact>
    Public Sub PdfConGenps_SeImprimeConGhostscript()
        Dim tmp As String = Path.Combine(Path.GetTempPath(), "rvimp-" & Guid.NewGuid().ToString("N"))
        Dim genps As String = Path.Combine(tmp, "genps/genps.exe")
        Directory.CreateDirectory(Path.GetDirectoryName(genps))
        ' The trama generator, an outside tool: here it writes its trama file as a copy of the PDF.
        File.WriteAllText(genps, "#!/bin/sh" & vbLf & "mkdir -p ""${0%/*}/trama"" && cp ""$1"" ""${0%/*}/trama/trama_${1##*/}""" & vbLf)
        Ejecutar("chmod", "+x " & genps)
        Ejecutar("gs", "-q -dNOPAUSE -dBATCH -sDEVICE=pdfwrite -sOutputFile=" & tmp & "/carta.pdf -c ""showpage showpage""")
        ' The printer: a folder of the shim's spool, listed to Mono by the shim's printing-system library.
        Directory.CreateDirectory(tmp & "/spool/Impresora 1")
        Environment.SetEnvironmentVariable("GSWIN32C_SPOOL", tmp & "/spool")
        Environment.SetEnvironmentVariable("LD_LIBRARY_PATH", Path.Combine(Programa.Raiz, "stubs/gswin32c/bin/Debug/net48/cups"))
        Try
            Using p As New Programa(Programa.Ajustes("URLImpresion", genps, "MetodoImpresion", "1", "Impresora", "Impresora 1"))
                Directory.CreateDirectory(Path.Combine(p.Dir, "gswin32c"))
                For Each f As String In Directory.GetFiles(Path.Combine(Programa.Raiz, "stubs/gswin32c/bin/Debug/net48"), "gswin32c.exe*")
                    File.Copy(f, Path.Combine(p.Dir, "gswin32c", Path.GetFileName(f)), True)
                Next
                File.Move(tmp & "/carta.pdf", Path.Combine(p.Dir, "tmp/carta.pdf"))
                Dim impreso As String = tmp & "/spool/Impresora 1/1.pdf"
                Programa.Esperar(Function() p.Ficheros("pgcOK").Contains("carta.pdf") AndAlso File.Exists(impreso))
                Assert.Equal(2, Regex.Matches(File.ReadAllText(impreso), "/Type\s*/Page[^s]").Count)
            End Using
        Finally
            Environment.SetEnvironmentVariable("GSWIN32C_SPOOL", Nothing)
            Environment.SetEnvironmentVariable("LD_LIBRARY_PATH", Nothing)
            Directory.Delete(tmp, True)
        End Try
    End Sub

    ''' <summary>Opening the certificate tab lists the user's certificates that can sign (key usage
    ''' digitalSignature), numbered as the signing page will choose them.</summary>
    <Fact>
    Public Sub PestañaCertificado_ListaLosCertificadosDeFirma()
        Dim tmp As String = Path.Combine(Path.GetTempPath(), "rvcert-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(tmp)
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", tmp)
        Dim store As New X509Store(StoreName.My, StoreLocation.CurrentUser)
        store.Open(OpenFlags.ReadWrite)
        Dim certs As New List(Of X509Certificate2)
        For Each uso As String In {"Firma:digitalSignature", "Cifrado:keyEncipherment"}
            Ejecutar("openssl", "req -x509 -newkey rsa:2048 -nodes -keyout /dev/null -days 2 -outform DER -out " & tmp & "/c.cer -subj ""/CN=" & uso.Split(":")(0) & " " & Path.GetFileName(tmp) & """ -addext ""keyUsage=critical," & uso.Split(":")(1) & """")
            certs.Add(New X509Certificate2(File.ReadAllBytes(tmp & "/c.cer")))
            store.Add(certs.Last())
        Next
        Try
            Using f As Principal = SinCarga()
                Llamar(f, "cargarWeb", f.Pestañas, New TabControlEventArgs(f.TabCertificado, 0, TabControlAction.Selected))
                Assert.Matches("(^|#)\d\d#Firma " & Path.GetFileName(tmp) & "($|#)", Campo(f, "cadenaCert"))
                Assert.DoesNotContain("Cifrado " & Path.GetFileName(tmp), Campo(f, "cadenaCert"))
            End Using
        Finally
            certs.ForEach(AddressOf store.Remove)
            store.Close()
            Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Nothing)
            Directory.Delete(tmp, True)
        End Try
    End Sub

End Class
