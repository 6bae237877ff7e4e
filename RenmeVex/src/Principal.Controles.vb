Option Compare Text

Imports System.IO
Imports SignLib.cls8583
Imports SignLib
Imports System.Net
Imports System.Net.Sockets
Imports XCrypt
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Text
Imports System.Collections.Generic
Imports System.Security.Cryptography.X509Certificates
Imports System.Security.Cryptography
Imports System.Management
Imports Microsoft.Office.Interop.Word


Partial Public Class Principal
    Inherits System.Windows.Forms.Form

    'tecla shift presionada 



    Private Sub navegandoFirmaWacom(sender As Object, e As System.Windows.Forms.WebBrowserNavigatingEventArgs) Handles WebBrowserFirmaWacom.Navigating
        ' Starting TimerWEBFirmaWacom here lets TimerWEBFirmaWacom_Tick animate the dots and stop
        ' the browser once contadorWEBFirmaWacom passes TIMEOUTWEB. Every navigation of this
        ' browser restarts that timer.
        EscribirLogFicheros("Inicio de la recepción, información firma wacom", "")
        TimerWEBFirmaWacom.Start()
        mostrarTextoFirmaWacom("Conectando, espere..")
    End Sub

    ''' <summary>
    ''' The stadoimpresion flag separates the first completed navigation from later ones. The first
    ''' one hides the progress label, shows the browser and sets the flag. Each later one only shows
    ''' the receiving-file text.
    ''' </summary>
    Private Sub navegado(sender As Object, e As WebBrowserNavigatedEventArgs) Handles WebBrowser1.Navigated
        If Not stadoimpresion Then
            lblProgreso.Text = ""
            lblProgreso.Visible = False
            WebBrowser1.Visible = True
            ' DoEvents lets the label hide and the browser show before the flag changes, so the
            ' page is repainted at once.
            System.Windows.Forms.Application.DoEvents()
            stadoimpresion = True
        Else
            mostrarTextoWEB("Recibiendo fichero..")
        End If
    End Sub


    Private Sub Minimizar(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' A Windows shutdown is allowed to close the form normally. For any other reason, the
        ' close is turned into hiding to the tray unless cierre is set, which the tray menu's
        ' Cerrar does before calling Close.
        If e.CloseReason = CloseReason.WindowsShutDown Then Return
        If Not cierre Then
            e.Cancel = True
            Me.ShowInTaskbar = False
            Me.WindowState = FormWindowState.Minimized
            Me.Hide()
        End If

    End Sub
    Private Sub PictureBox2_Click(sender As Object, e As EventArgs) Handles PictureBox2.Click
        ' With shiftActivo set, clicking the picture turns the configuration checkbox on and saves
        ' it through guardarconfig. Load removes the configuration tab when verConfiguracion is 0,
        ' so the tab only comes back after a restart.
        If shiftActivo Then
            chkConfiguracion.Checked = True
            guardarconfig()
            MsgBox("Configuración activada, reinicie el renmevex", MsgBoxStyle.Information)
        End If
        ' The text is built from the saved My.Settings values, not from the text boxes, so edits
        ' that have not been saved yet are not shown.
        verError.txtError.Text = "Versión: " & My.Application.Info.Version.ToString & vbNewLine & "Ruta escucha: " & My.Settings.RutaEscucha & vbNewLine & "URL envío: " & My.Settings.URL & vbNewLine & "URL impresión: " & My.Settings.URLImpresion & vbNewLine & "Impresora: " & My.Settings.Impresora & vbNewLine & "Método Impresión:" & My.Settings.MetodoImpresion & vbNewLine & "Id Puesto:" & My.Settings.IDPuesto

        verError.Text = "Información de RenmeVex"
        verError.Show()
    End Sub


    Private Sub butCambiarFolder_Click(sender As Object, e As EventArgs) Handles butCambiarFolder.Click
        Dim fd As System.Windows.Forms.FolderBrowserDialog = New System.Windows.Forms.FolderBrowserDialog
        fd.ShowDialog()
        ' SelectedPath stays empty when the dialog is cancelled, so nothing changes. A trailing
        ' backslash is added when missing, keeping the same rule Load applies to RutaEscucha. Only
        ' the text box is updated here.
        If String.Compare(fd.SelectedPath, String.Empty) <> 0 Then
            If Not fd.SelectedPath.EndsWith("\") Then
                txtRutaEscucha.Text = fd.SelectedPath & "\"
            Else
                txtRutaEscucha.Text = fd.SelectedPath

            End If
        End If
    End Sub

    Private Sub RadioPs2Write_CheckedChanged(sender As Object, e As EventArgs) Handles RadioPs2Write.CheckedChanged

    End Sub

    Public Function comprobarStf2(ByRef datos() As Byte) As Boolean
        Dim esStf2 As Boolean = False
        ' Bytes at offsets 4 to 12 must match the nine ASCII characters given, in order; bytes 0
        ' to 3 are not checked. VB's And evaluates every operand, so any array shorter than 13
        ' bytes throws IndexOutOfRangeException instead of returning False. The array is passed
        ' ByRef but is not changed.
        If datos(4) = Asc("A") And datos(5) = Asc("n") And datos(6) = Asc("o") And datos(7) = Asc("t") And datos(8) = Asc("o") And datos(9) = Asc(" ") And datos(10) = Asc("S") And datos(11) = Asc("T") And datos(12) = Asc("F") Then
            esStf2 = True

        End If
        Return esStf2
    End Function


    Private Sub btnSeleccionarPDF_Click(sender As Object, e As EventArgs) Handles btnSeleccionarPDF.Click
        Dim fd As System.Windows.Forms.OpenFileDialog = New System.Windows.Forms.OpenFileDialog
        fd.Filter = "Ficheros PDF|*.pdf"
        fd.ShowDialog()
        If String.Compare(fd.FileName, String.Empty) <> 0 Then
            Dim arcFich As FileInfo = New FileInfo(fd.FileName)
            Try
                ' Load points FSWSplit at RutaEscucha, so copying the PDF into that folder is what
                ' hands it to the watcher for processing. The copy overwrites a file of the same
                ' name, and a failed copy is ignored without a message. RutaEscucha already ends
                ' in a backslash, so the name can be appended directly.
                arcFich.CopyTo(My.Settings.RutaEscucha & arcFich.Name, True)
            Catch ex As Exception

            End Try

        End If
    End Sub

    Private Sub btnSeleccionarPDF_DragEnter(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles btnSeleccionarPDF.DragEnter
        ' The effect is only set for file drops; for any other data it stays None and the button
        ' refuses the drop.
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            e.Effect = DragDropEffects.All
        End If
    End Sub

    Private Sub btnSeleccionarPDF_DragDrop(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles btnSeleccionarPDF.DragDrop

        ' Every dropped path is copied into RutaEscucha, whatever its extension, not only PDFs.
        ' Each copy has its own try, so one failing file does not stop the others.
        Dim ficherosArrastrados() As String = e.Data.GetData(DataFormats.FileDrop)
        For Each ficheroArrastrado In ficherosArrastrados
            If String.Compare(ficheroArrastrado, String.Empty) <> 0 Then
                Dim arcFich As FileInfo = New FileInfo(ficheroArrastrado)
                Try
                    arcFich.CopyTo(My.Settings.RutaEscucha & arcFich.Name, True)
                Catch ex As Exception

                End Try

            End If
        Next
    End Sub

    Private Sub btnCambiarFolderEnvio_Click(sender As Object, e As EventArgs)

    End Sub

    Private Sub butCambiarImpresion_Click(sender As Object, e As EventArgs) Handles butCambiarImpresion.Click
        Dim fd As System.Windows.Forms.OpenFileDialog = New System.Windows.Forms.OpenFileDialog
        ' The filter only accepts a file named genps.exe. The chosen path is stored lowercased in
        ' the print URL box, which btnAccederCert_Click and btnAccederEnviarWacom_Click test for
        ' an http prefix.
        fd.Filter = "genps.exe|genps.exe"

        fd.ShowDialog()
        If String.Compare(fd.FileName, String.Empty) <> 0 Then
            Dim arcFich As FileInfo = New FileInfo(fd.FileName)
            Try
                txtURLImpresion.Text = fd.FileName.ToLower
            Catch ex As Exception

            End Try

        End If
    End Sub

    Public Sub WordToPdf(ByVal ficheroWord As String, ByVal ficheroSalida As String)

        Dim winword As Microsoft.Office.Interop.Word.Application
        Dim originalDocument As Microsoft.Office.Interop.Word.Document
        Try
            ' Word is started late-bound through COM, so this needs a Word installation. The
            ' document's paper size is set to A4 before it is exported as a PDF to ficheroSalida.
            winword = CreateObject("Word.Application")
            originalDocument = winword.Documents.Open(ficheroWord)
            ' Change paper size
            originalDocument.PageSetup.PaperSize = Microsoft.Office.Interop.Word.WdPaperSize.wdPaperA4

            originalDocument.ExportAsFixedFormat(ficheroSalida, Microsoft.Office.Interop.Word.WdExportFormat.wdExportFormatPDF)
            originalDocument.Close()

        Catch ex As Exception

            ' A failure is logged with the exception message and the open document is closed if it
            ' got that far. The caller gets no error back, so it must check for the output file
            ' itself.
            EscribirLogFicheros("Error al convertir Fichero WORD " & ex.Message, "ERROR")
            If originalDocument IsNot Nothing Then originalDocument.Close()


        Finally
            winword = Nothing
            originalDocument = Nothing

        End Try


    End Sub

    Function Encriptar3(ByVal strTexto As String) As String
        Dim encrypt As XCryptEngine = New XCryptEngine()
        ' Encriptar3 and DesEncriptar3 must keep the same algorithm and the same key. Otherwise
        ' text encrypted here, such as the credentials sent by the certificate and Wacom buttons,
        ' cannot be decrypted.
        encrypt.InitializeEngine(XCryptEngine.AlgorithmType.Algorithm_Triple_DES)
        encrypt.Key = "CLAVE_CIFRADO_AQUI"
        Encriptar3 = encrypt.Encrypt(strTexto)
    End Function
    'Función de desencriptado
    Function DesEncriptar3(ByVal strCripto As String) As String
        Dim decrypt As XCryptEngine = New XCryptEngine()
        decrypt.InitializeEngine(XCryptEngine.AlgorithmType.Algorithm_Triple_DES)
        decrypt.Key = "CLAVE_CIFRADO_AQUI"
        DesEncriptar3 = decrypt.Decrypt(strCripto)
    End Function


    Private Sub obtenerCertificados()

        ' Builds cadenaCert from the current user's personal store as index#subject pairs joined
        ' by "#". For example, two matching certificates give "00#Name1, O=Org#01#Name2". Only
        ' "CN=" is stripped, so other parts of the subject stay in the text.
        Dim store As X509Store = New X509Store(StoreName.My, StoreLocation.CurrentUser)
        Dim contador As Integer = 0
        store.Open(OpenFlags.[ReadOnly])
        cadenaCert = ""
        For Each cert As X509Certificate2 In store.Certificates
            Dim ext As X509Extension
            For Each ext In cert.Extensions
                ' The extension's friendly name depends on the system language, so both the
                ' English and the Spanish labels are accepted.
                If ext.Oid.FriendlyName = "Key Usage" Or ext.Oid.FriendlyName = "Uso de la clave" Then
                    Dim ke As X509KeyUsageExtension = ext

                    Dim en As String = ke.KeyUsages.ToString

                    ' A certificate is kept only if its key usages include digitalSignature.
                    ' contador counts only kept certificates, so the indexes run 00, 01, and so on
                    ' with no gaps.
                    If en.ToLower.Contains("digitalsignature") Then
                        If String.Compare(cadenaCert, String.Empty) = 0 Then
                            cadenaCert = contador.ToString("00") & "#" & cert.SubjectName.Name.Replace("CN=", "")

                        Else
                            cadenaCert &= "#" & contador.ToString("00") & "#" & cert.SubjectName.Name.Replace("CN=", "")

                        End If
                        contador += 1
                        ' This leaves the extension loop after the first match, so a certificate
                        ' is listed once even if it has several matching extensions.
                        Exit For

                    End If

                End If
            Next

        Next
        EscribirLogFicheros("CadenaCert: " & cadenaCert, "")
    End Sub

    Private Sub btnAccederCert_Click(sender As Object, e As EventArgs) Handles btnAccederCert.Click

        ' The http test uses the text box, while the address below is built from the saved
        ' URLImpresion setting.
        If txtURLImpresion.Text.StartsWith("http") Then

            If String.Compare(cadenaCert, String.Empty) <> 0 Then
                Dim bytesCertificados As Byte() = System.Text.Encoding.UTF8.GetBytes(cadenaCert)
                Dim auth As Byte()

                Dim credenciales As String = txtUsuarioCert.Text & ";" & txtPasswordCert.Text
                auth = System.Text.Encoding.UTF8.GetBytes(Encriptar3(credenciales))

                WebBrowserCert.Url = New Uri(My.Settings.URLImpresion.Substring(0, My.Settings.URLImpresion.LastIndexOf("/")) & "/firmadigital.aspx?cert=" & Uri.EscapeDataString(Convert.ToBase64String(bytesCertificados)) & "&usuario=" & Uri.EscapeDataString(Convert.ToBase64String(auth)) & "&idpuesto=" & My.Settings.IDPuesto)
                WebBrowserCert.Update()

            Else
                mostrarTextoCertificado("No hay certificados instalados en este equipo")
            End If
        Else
            mostrarTextoCertificado("No se ha podido cargar la página de  configúrela correctamente")
        End If
    End Sub


    Private Sub btnCerrarCert_Click(sender As Object, e As EventArgs) Handles btnCerrarCert.Click
        ' Closing hides the browser and clears both credential boxes, so the next login starts
        ' empty.
        WebBrowserCert.Visible = False
        txtUsuarioCert.Text = ""
        txtPasswordCert.Text = ""
    End Sub


    Private Sub btnCerrarFirmaWacom_Click(sender As Object, e As EventArgs) Handles btnCerrarFirmaWacom.Click
        WebBrowserFirmaWacom.Visible = False
        txtUsuarioFirmaWacom.Text = ""
        txtPasswordFirmaWacom.Text = ""
    End Sub

    Private Sub TimerWEB_Tick(sender As Object, e As EventArgs) Handles TimerWEB.Tick
        contadorWEB += 1

        ' The label alternates between two dots and one dot. Replace(".", "..") doubles every dot
        ' in the text, so "Conectando, espere." becomes "Conectando, espere..", and the next tick
        ' turns it back.
        If lblProgreso.Text.Contains("..") Then
            mostrarTextoWEB(lblProgreso.Text.Replace("..", "."))
        Else
            mostrarTextoWEB(lblProgreso.Text.Replace(".", ".."))

        End If
        ' The timer stops on the tick where contadorWEB first exceeds TIMEOUTWEB, which is tick
        ' TIMEOUTWEB + 1. The counter is reset to 0, so a later start counts again from zero.
        If contadorWEB > TIMEOUTWEB Then


            WebBrowser1.Stop()
            TimerWEB.Stop()
            contadorWEB = 0
            mostrarTextoWEB("No se ha podido conectar con la página de impresión, compruebe la url en la sección de configuración")

        End If
    End Sub


    Private Sub TimerWEBCert_Tick(sender As Object, e As EventArgs) Handles TimerWEBCert.Tick
        contadorWEBCert += 1

        ' Works the same as TimerWEB_Tick, but uses its own counter and label for the certificate
        ' page.
        If lblProgresoCert.Text.Contains("..") Then
            mostrarTextoCertificado(lblProgresoCert.Text.Replace("..", "."))
        Else
            mostrarTextoCertificado(lblProgresoCert.Text.Replace(".", ".."))

        End If
        If contadorWEBCert > TIMEOUTWEB Then


            WebBrowserCert.Stop()
            TimerWEBCert.Stop()
            contadorWEBCert = 0
            mostrarTextoCertificado("No se ha podido conectar con la página de certificación, compruebe la url en la sección de configuración")

        End If
    End Sub

    Private Sub TimerWEBFirmaWacom_Tick(sender As Object, e As EventArgs) Handles TimerWEBFirmaWacom.Tick
        contadorWEBFirmaWacom += 1

        ' Works the same as TimerWEB_Tick, but uses its own counter and label for the Wacom page;
        ' its timer is started by navegandoFirmaWacom.
        If lblProgresoFirmaWacom.Text.Contains("..") Then
            mostrarTextoFirmaWacom(lblProgresoFirmaWacom.Text.Replace("..", "."))
        Else
            mostrarTextoFirmaWacom(lblProgresoFirmaWacom.Text.Replace(".", ".."))

        End If
        If contadorWEBFirmaWacom > TIMEOUTWEB Then


            WebBrowserFirmaWacom.Stop()
            TimerWEBFirmaWacom.Stop()
            contadorWEBFirmaWacom = 0
            mostrarTextoFirmaWacom("No se ha podido conectar con la página de Firma Wacom, compruebe la url de impresión en la sección de configuración")

        End If
    End Sub
    Private Sub txtPasswordCert_KeyDown(sender As Object, e As KeyEventArgs) Handles txtPasswordCert.KeyDown
        ' Pressing Return in the password box acts like clicking the access button.
        If e.KeyData = Keys.Return Then
            btnAccederCert_Click(sender, e)
        End If
    End Sub

    Private Sub ToolStripStatusLabel1_Click(sender As Object, e As EventArgs) Handles ToolStripStatusLabel1.Click
        Try
            ' A clipboard failure is swallowed, so the confirmation message box appears even when
            ' nothing was copied.
            Clipboard.SetText(ToolStripStatusLabel1.Text)
        Catch ex As Exception

        End Try
        MsgBox("Información copiada al portapapeles", MsgBoxStyle.OkOnly)
    End Sub

    Private Sub btnAccederEnviarWacom_Click(sender As Object, e As EventArgs) Handles btnAccederFirmaWacom.Click
        If txtURLImpresion.Text.StartsWith("http") Then
            Dim auth As Byte()

            Dim credenciales As String = txtUsuarioFirmaWacom.Text & ";" & txtPasswordFirmaWacom.Text
            auth = System.Text.Encoding.UTF8.GetBytes(Encriptar3(credenciales))

            ' This uses the same base-path swap as the certificate page, with FirmaWacom.aspx as
            ' the page. Only the encrypted credentials and IDPuesto are sent, with no certificate
            ' list.
            WebBrowserFirmaWacom.Url = New Uri(My.Settings.URLImpresion.Substring(0, My.Settings.URLImpresion.LastIndexOf("/")) & "/FirmaWacom.aspx?&usuario=" & Uri.EscapeDataString(Convert.ToBase64String(auth)) & "&idpuesto=" & My.Settings.IDPuesto)
            WebBrowserFirmaWacom.Update()

        Else
            mostrarTextoCertificado("No se ha podido cargar la página de envío a wacom, configúrela correctamente en la sección URL IMPRESIÓN")
        End If
    End Sub

    Private Sub butCambiarAdobe_Click(sender As Object, e As EventArgs) Handles butCambiarAdobe.Click
        Dim fd As System.Windows.Forms.OpenFileDialog = New System.Windows.Forms.OpenFileDialog
        fd.Filter = "Ejecutable Adobe Reader|*.exe"

        fd.ShowDialog()
        If String.Compare(fd.FileName, String.Empty) <> 0 Then
            Dim arcFich As FileInfo = New FileInfo(fd.FileName)
            Try
                ' The chosen executable's path is stored lowercased in the Adobe path box.
                txtRutaAdobe.Text = fd.FileName.ToLower
            Catch ex As Exception

            End Try

        End If
    End Sub

    Private Sub txtPasswordFirmaWacom_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtPasswordFirmaWacom.KeyPress

    End Sub


    Private Sub txtPasswordFirmaWacom_KeyDown(sender As Object, e As KeyEventArgs) Handles txtPasswordFirmaWacom.KeyDown
        If e.KeyCode = Keys.Enter Then
            btnAccederEnviarWacom_Click(sender, e)
        End If
    End Sub

    Private Sub chkVisorTrazos_CheckedChanged(sender As Object, e As EventArgs) Handles chkVisorTrazos.CheckedChanged
        If chkVisorTrazos.Checked Then


            ' A viewer found at the fixed install path is stored directly. Otherwise the user is
            ' asked to locate it. Load later uses a non-empty VisorTrazos to tick this box and to
            ' launch GetStrokes with the single argument "noborrar".
            If Not File.Exists("C:\Program Files (x86)\Pelvalia\HDVisorTrazos\HDVisorTrazos.exe") Then

                Dim fd As System.Windows.Forms.OpenFileDialog = New System.Windows.Forms.OpenFileDialog
                fd.Filter = "HDVisorTrazos.exe|HDVisorTrazos.exe"
                fd.ShowDialog()
                If String.Compare(fd.FileName, String.Empty) <> 0 Then
                    Dim arcFich As FileInfo = New FileInfo(fd.FileName)
                    Try
                        My.Settings.VisorTrazos = fd.FileName.ToLower
                        My.Settings.Save()
                    Catch ex As Exception

                    End Try

                Else
                    ' Cancelling the dialog unticks the box. That raises this handler again with
                    ' Checked False, which empties VisorTrazos and saves it.
                    chkVisorTrazos.Checked = False

                End If
            Else
                My.Settings.VisorTrazos = "C:\Program Files (x86)\Pelvalia\HDVisorTrazos\HDVisorTrazos.exe"
                My.Settings.Save()
            End If

        Else
            ' Each branch saves the settings at once, so the choice is kept even if the
            ' configuration is never saved.
            My.Settings.VisorTrazos = ""
            My.Settings.Save()

        End If
    End Sub


    Private Function enviarFoto(ByVal baseURL As String) As String
        Dim reintento As Boolean = False
        Dim NoAbortar As Boolean = False
        Dim j As Integer = 0
        Dim respuesta As String
        Dim line As String
        Try
            ' The outer loop asks for a file and posts it. It repeats while the last reply asked
            ' for another file (a FILEATTACH or IMACQ header value). The inner loop follows
            ' confirmation prompts. The result is the first line of the last response body. An
            ' exception is logged and the function then returns Nothing.
            Do
                Using Openfiledialog1 = New OpenFileDialog()
                    Openfiledialog1.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Personal)
                    ' The same string is used in the Content-Type boundary and in both delimiters
                    ' written into the body, so they must stay identical.
                    Dim key As String = "*****++++++************++++++++++++"
                    Openfiledialog1.Filter = "jpg files (*.jpg)|*.*"
                    Openfiledialog1.Multiselect = False
                    Openfiledialog1.FilterIndex = 2
                    Openfiledialog1.RestoreDirectory = True

                    If Openfiledialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then

                        Dim baseRequest As HttpWebRequest = CType(WebRequest.Create(baseURL), HttpWebRequest)
                        ' The proxy comes from the text boxes, not from the settings. With a proxy
                        ' URL, its user and password are used and Expect100Continue is turned off.
                        ' With no proxy URL, the request uses the current user's default
                        ' credentials.
                        If String.Compare(txtUrlProxy.Text, String.Empty) <> 0 Then
                            Dim proxy As WebProxy = New WebProxy
                            proxy.Address = New Uri(txtUrlProxy.Text)
                            proxy.Credentials = New NetworkCredential(txtUsuarioProxy.Text, txtPasswordProxy.Text)
                            baseRequest.Proxy = proxy
                            baseRequest.ServicePoint.Expect100Continue = False
                        Else
                            baseRequest.UseDefaultCredentials = True
                            baseRequest.Credentials = CredentialCache.DefaultCredentials
                        End If

                        baseRequest.Method = "POST"
                        baseRequest.ContentType = "multipart/form-data; boundary=" & key
                        ' 600000 ms is 10 minutes for the whole request, and 500000 ms is about
                        ' 8.3 minutes for each read or write on the stream.
                        baseRequest.Timeout = 600000
                        baseRequest.ReadWriteTimeout = 500000
                        Dim memStream As Stream = New MemoryStream()
                        ' The body is "--key CRLF", the part header naming field attachedFile and
                        ' the file's short name, a blank line, the raw file bytes, then "CRLF
                        ' --key-- CRLF". The part has no Content-Type line.
                        Dim boundaryBytes As Byte() = Encoding.ASCII.GetBytes(Convert.ToString("--") & key & vbCrLf)
                        memStream.Write(boundaryBytes, 0, boundaryBytes.Length)
                        Dim HeaderFormat As String = "Content-Disposition: form-data; name=""{0}""; filename=""{1}""" & vbCrLf & vbCrLf
                        Dim header As String = String.Format(HeaderFormat, "attachedFile", Openfiledialog1.SafeFileName)
                        Dim headerBytes As Byte() = Encoding.ASCII.GetBytes(header)
                        memStream.Write(headerBytes, 0, headerBytes.Length)
                        Dim fileBytes As Byte() = File.ReadAllBytes(Openfiledialog1.FileName)
                        memStream.Write(fileBytes, 0, fileBytes.Length)
                        boundaryBytes = Encoding.ASCII.GetBytes(vbCrLf & "--" & key & "--" & vbCrLf)
                        memStream.Write(boundaryBytes, 0, boundaryBytes.Length)
                        Dim requestStream As Stream = baseRequest.GetRequestStream()
                        memStream.Position = 0
                        ' VB arrays are declared by upper bound, so Length - 1 gives a buffer of
                        ' exactly Length bytes.
                        Dim tempBuffer As Byte() = New Byte(memStream.Length - 1) {}
                        memStream.Read(tempBuffer, 0, tempBuffer.Length)
                        memStream.Close()
                        requestStream.Write(tempBuffer, 0, tempBuffer.Length)
                        requestStream.Close()
                        EscribirLogFicheros("RenmeVex.log", "-Envio de foto correcto ")
                        Dim baseResponse As WebResponse = baseRequest.GetResponse()

                        Do
                            NoAbortar = False
                            baseURL = String.Empty
                            respuesta = String.Empty
                            Dim confirmation As Boolean = False
                            reintento = False

                            For j = 0 To baseResponse.Headers.Count - 1
                                If String.Compare(baseResponse.Headers.Keys(j).ToString, "Router-Interaction-BaseURL") = 0 Then
                                    baseURL = baseResponse.Headers(j)
                                End If
                                If String.Compare(baseResponse.Headers.Keys(j).ToString, "Router-Interaction-Actions") = 0 Then
                                    baseURL = baseURL & baseResponse.Headers(j)
                                End If
                                ' This compares header values, not names, so any header whose
                                ' value is exactly FILEATTACH or IMACQ sets reintento.
                                If String.Compare(baseResponse.Headers(j).ToString, "FILEATTACH") = 0 Or String.Compare(baseResponse.Headers(j).ToString, "IMACQ") = 0 Then
                                    reintento = True
                                End If
                                If String.Compare(baseResponse.Headers(j).ToString, "CONFIRMATION") = 0 Then
                                    confirmation = True
                                End If
                                If String.Compare(baseResponse.Headers.Keys(j).ToString, "Router-Interaction-Instruction") = 0 Then
                                    respuesta = baseResponse.Headers(j)
                                End If

                            Next
                            Dim enc As Encoding
                            ' The body is decoded with code page 1252 and only its first line is
                            ' kept.
                            enc = Encoding.GetEncoding(1252)

                            Dim sr As New IO.StreamReader(baseResponse.GetResponseStream(), enc)
                            line = sr.ReadLine
                            sr.Close()
                            baseResponse.Close()
                            If confirmation Then

                                ' The Instruction header text becomes the question. The answer is
                                ' appended as VALUE=YES or VALUE=NO to the URL built from the
                                ' headers.
                                If MessageBox.Show(respuesta, "Iteración", MessageBoxButtons.YesNo) = DialogResult.Yes Then
                                    baseURL = baseURL & "&VALUE=YES"
                                Else
                                    baseURL = baseURL & "&VALUE=NO"
                                End If
                                baseRequest = CType(WebRequest.Create(baseURL), HttpWebRequest)
                                If String.Compare(txtUrlProxy.Text, String.Empty) <> 0 Then
                                    Dim proxy As WebProxy = New WebProxy
                                    proxy.Address = New Uri(txtUrlProxy.Text)
                                    proxy.Credentials = New NetworkCredential(txtUsuarioProxy.Text, txtPasswordProxy.Text)
                                    baseRequest.Proxy = proxy
                                    baseRequest.ServicePoint.Expect100Continue = False
                                Else
                                    baseRequest.UseDefaultCredentials = True
                                    baseRequest.Credentials = CredentialCache.DefaultCredentials
                                End If

                                baseRequest.Method = "POST"
                                baseRequest.Timeout = 600000
                                baseRequest.ReadWriteTimeout = 500000
                                ' The follow-up is an empty POST with the same proxy rules.
                                ' NoAbortar makes the inner loop read the headers of this new
                                ' response; a reply with no confirmation ends the loop.
                                baseRequest.ContentLength = 0
                                baseResponse = baseRequest.GetResponse()
                                NoAbortar = True
                            End If

                        Loop Until Not NoAbortar

                    Else
                        ' A cancelled dialog gives this fixed text instead of a server reply.
                        line = "000No se ha enviado la foto"
                        EscribirLogFicheros("subir foto", "No se ha enviado la foto")
                    End If
                End Using

            Loop Until Not reintento

            Return line
        Catch ex As Exception
            EscribirLogFicheros("Error al subir foto", ex.Message)
        End Try
    End Function


    Public Delegate Sub VerSiHayPGCsEnPgcKOD()


    'delegados
    Public Delegate Sub actualizarFormularioEnviandoD(ByVal nombre As String)

    Public Delegate Sub actualizarFormularioEnviadoD(ByVal respuesta As String, nombre As String, Reintento As Boolean)


End Class
