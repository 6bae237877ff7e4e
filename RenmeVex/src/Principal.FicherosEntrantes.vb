' Processes files that appear in a watched folder and sends each one to the right output according
' to its extension. FSWSplit_Created first waits until the file can be opened exclusively. It may
' then restart the application. Word and RTF files are converted to PDF and handled as PDFs in the
' same call. PDFs are either queued for the web print page, which lanzarimprimirPDF drains one
' file at a time, or run through an external program. Text files are posted through the browser
' control. Wacom requests go through a form loaded from a DLL, and crearFicheroWacom and
' enviarWacom build and post the result. STF2 and PGC files go to the trace viewer, the encrypted
' queue or SplitPGC. Finished files are moved into pgcOK by MoverAOK, or deleted. Shared state
' between calls includes miColaPDF with its buclePDF flag, BloqueoPDF and ficheroWacomRenombrado.
Option Compare Text

Imports System.IO
Imports RenmeVex.XCrypt
Imports System.Threading
Imports System.Security.Permissions
Imports System.Text


Partial Public Class Principal
    Inherits System.Windows.Forms.Form



#Region "PROCESOS INDIVIDUALES FICHEROS"

    ''' <summary>
    ''' Holds the path the last .wacom request was renamed to, so that the Created event raised by
    ''' that rename is told apart from a genuinely new request. It starts empty, so the first
    ''' request always passes the check.
    ''' </summary>
    Dim ficheroWacomRenombrado As String = String.Empty

    ''' <summary>
    ''' Handles one new file from end to end; every branch below tests the extension of infoFichero
    ''' independently, and an exception anywhere ends up in the outer Catch and is logged, leaving
    ''' the file where it is.
    ''' </summary>
    Private Sub FSWSplit_Created(ByVal sender As Object, ByVal e As System.IO.FileSystemEventArgs) Handles FSWSplit.Created

        Try
            BorrarPGCsViejos("pgcOK")

            EscribirLogFicheros("FSWSplit_Created", "Inicio " & e.FullPath)

            ' FicheroDescargado returns False while another process still holds the file. The loop
            ' therefore checks six times with a one-second pause after each failure: when intentos
            ' reaches 6 it is greater than 5, and the file is abandoned after about six seconds.
            Dim intentos As Integer = 0
            Do While Not FicheroDescargado(e.FullPath)
                Thread.Sleep(1000)
                intentos += 1
                If intentos > 5 Then
                    EscribirLogFicheros("FSWSplit_Created", "Fichero imposible de leer, puede que otro proceso lo esté usando " & e.FullPath)
                    Exit Sub
                End If
            Loop
            EscribirLogFicheros("FSWSplit_Created", "Fichero Descargado ")

            ' When txtLimpiar holds a limit, the grid row count is compared with it after the text
            ' is converted to a number. For example, 501 rows with a limit of "500" clears the
            ' data, starts a new instance and ends this one with exit code 1 before the file is
            ' handled.
            If txtLimpiar.Text <> String.Empty Then
                If dgv.RowCount > txtLimpiar.Text Then
                    BorrarDT()
                    ' Reinicio la aplicación
                    Application.Restart()
                    ' Cerrar la aplicacion en curso
                    Environment.Exit(1)
                End If
            End If

            Dim ficheroAEnviar As String = String.Empty
            Dim infoFichero As System.IO.FileInfo
            infoFichero = New System.IO.FileInfo(e.FullPath)

            ' The extension is lower-cased, so ".DOCX" and ".Rtf" also match.
            If infoFichero.Extension.ToLower = ".docx" Or infoFichero.Extension.ToLower = ".doc" Or infoFichero.Extension.ToLower = ".rtf" Then
                ' Comprobamos extensión de fichero, si es temporal de Office, no lo procesamoss
                If infoFichero.Name.StartsWith("~$") = True Then
                    EscribirLogFicheros("FICHERO TEMPORAL DETECTADO, SERÁ IGNORADO", e.FullPath)
                Else
                    EscribirLogFicheros("FICHERO WORD DETECTADO", e.FullPath)
                    ' The PDF keeps the folder and base name of the document. Every occurrence of
                    ' the extension text in the name is replaced, so "Informe.DOCX" becomes
                    ' "Informe.pdf".
                    ficheroAEnviar = infoFichero.DirectoryName & "\" & infoFichero.Name.Replace(infoFichero.Extension, ".pdf")

                    Try
                        WordToPdf(infoFichero.FullName, ficheroAEnviar)
                        ' Only a PDF that actually exists causes the original to be deleted and
                        ' infoFichero to be pointed at the PDF, which is what lets the PDF branch
                        ' below pick it up in this same call; on failure the Word file stays
                        ' untouched.
                        If System.IO.File.Exists(ficheroAEnviar) = True Then
                            EscribirLogFicheros("FICHERO PDF CONVERTIDO", ficheroAEnviar)
                            System.IO.File.Delete(e.FullPath)
                            infoFichero = New System.IO.FileInfo(ficheroAEnviar)
                        Else
                            EscribirLogFicheros("NO SE PUDO CONVERTIR A PDF, NO BORRAMOS WORD", "")
                        End If

                    Catch es As Exception
                        EscribirLogFicheros("ERROR CONVIRTIENDO PDF", "ERROR CONVIRTIENDO PDF")
                    End Try

                End If
            End If

            ' The form of txtURLImpresion chooses the print path: a value beginning with "http"
            ' sends the PDF to the web print page, and any other value is run as a program with
            ' the PDF path as its argument.
            If infoFichero.Extension.ToLower = ".pdf" Then
                EscribirLogFicheros("FICHERO PDF DETECTADO ", infoFichero.FullName)
                If txtURLImpresion.Text.StartsWith("http") = True Then
                    ' The file is only queued here; buclePDF is True while lanzarimprimirPDF is
                    ' working through the queue, so a new loop is started only when none is
                    ' running.
                    miColaPDF.Enqueue(infoFichero.FullName)
                    EscribirLogFicheros("FICHERO PDF EN COLA ", infoFichero.FullName)
                    ' Si no hay proceso de impresión en marcha arranco una instancia
                    ' Solo debe de arrancar una por que se le puede colar alguna otra
                    If buclePDF = False Then
                        lanzarimprimirPDF()
                    End If

                Else

                    ' Impresión normal con GENPS
                    Dim PDFProcess As New System.Diagnostics.Process()
                    PDFProcess.StartInfo.UseShellExecute = False
                    PDFProcess.StartInfo.WindowStyle = System.Diagnostics.ProcessWindowStyle.Hidden
                    PDFProcess.StartInfo.FileName = txtURLImpresion.Text
                    PDFProcess.StartInfo.Arguments = """" & e.FullPath & """" ' Mono refuses an unclosed quote.
                    PDFProcess.StartInfo.RedirectStandardError = False
                    PDFProcess.StartInfo.RedirectStandardOutput = False
                    PDFProcess.StartInfo.UseShellExecute = False
                    PDFProcess.StartInfo.CreateNoWindow = True
                    PDFProcess.StartInfo.Verb = "runas"
                    PDFProcess.Start()

                    lblProgreso.Text = "Arrancando Impresión"

                    ' Espero a que finalice
                    Do
                        If Not PDFProcess.HasExited Then
                            PDFProcess.Refresh()

                            If PDFProcess.Responding = True Then
                                lblProgreso.Text = "Imprimiendo"
                            Else
                                lblProgreso.Text = "Impresión no responde"
                            End If
                        End If
                    Loop While Not PDFProcess.WaitForExit(1000)

                    ' An exit code of -1 is taken as failure and nothing further is done with the
                    ' file here.
                    If PDFProcess.ExitCode = -1 Then
                        PDFProcess.Close()
                        'Si hay error mando un aviso
                        MsgBox("Error en la generación del fichero con trama")
                    Else
                        PDFProcess.Close()
                        ' The output is expected beside the program: the text "genps.exe" in the
                        ' configured path is replaced by "\trama\trama_" plus the PDF name, so
                        ' "C:\genps\genps.exe" and "a.pdf" give "C:\genps\\trama\trama_a.pdf". The
                        ' match is case-sensitive.
                        Dim ficheroParametro As String = txtURLImpresion.Text.Replace("genps.exe", "\trama\trama_" & infoFichero.Name)

                        If System.IO.File.Exists(ficheroParametro) = True Then
                            lblProgreso.Text = ("Fichero con trama generado")
                            impresion(ficheroParametro, 0, 0)
                            ' The loop ends once the file has been moved to pgcOK or no longer
                            ' exists. MoverAOK deletes the file when the move fails, and that
                            ' normally ends the loop on the next check.
                            Do While Not MoverAOK(e.FullPath) And System.IO.File.Exists(e.FullPath)
                                Thread.Sleep(1000)
                            Loop

                        Else
                            MsgBox("ERROR GENPS: Fichero con trama no generado")
                        End If
                        Try
                            ' After a successful move the source path is empty and Delete finds
                            ' nothing to remove; any error is ignored.
                            System.IO.File.Delete(e.FullPath)
                        Catch ex As Exception

                        End Try

                    End If
                End If
            End If

            If infoFichero.Extension.ToLower = ".txt" Then
                ' The raw bytes are posted as the body of a browser navigation; Navigate returns
                ' before the page answers, so the file is moved or deleted right away.
                Dim arrayByteDatosTXT As Byte() = System.IO.File.ReadAllBytes(e.FullPath)
                WebBrowser1.Navigate(My.Settings.URLImpresion & "?txt=1&idpuesto=" & My.Settings.IDPuesto, "", arrayByteDatosTXT, "Content-Type: multipart/form-data")
                Do While Not MoverAOK(e.FullPath) And System.IO.File.Exists(e.FullPath)
                    Thread.Sleep(1000)
                Loop

                System.IO.File.Delete(e.FullPath)
            End If

            ' Mono's watcher reports the rename below as a new file (Windows reports it as Renamed,
            ' which is not handled), so the request this handler has just renamed is skipped.
            If infoFichero.Extension.ToLower = ".wacom" And String.Compare(e.FullPath, ficheroWacomRenombrado) <> 0 Then
                EscribirLogFicheros("FICHERO WACOM DETECTADO", e.FullPath)
                ' The file name is lower-cased and the current ticks are inserted before the
                ' extension to give each request a unique name. Example: "C:\In\A.wacom" with
                ' ticks 123 becomes "C:\In\a123.wacom".
                Dim ficheroSolicitud As String = Path.Combine(infoFichero.DirectoryName, infoFichero.Name.ToLower.Replace(".wacom", DateTime.Now.Ticks & ".wacom"))
                ' The new path is stored before the move so that the Created event the move may
                ' raise is already recognised when it arrives.
                ficheroWacomRenombrado = ficheroSolicitud
                System.IO.File.Move(e.FullPath.ToString, ficheroSolicitud)

                ActualizarFormularioEnviando(ficheroSolicitud)
                ' The signature form is loaded by reflection from the application folder. Its type
                ' is created with the request text as its only constructor argument.
                Dim MiDLL As System.Reflection.Assembly = System.Reflection.Assembly.LoadFile(PathAplicacion & "HDWacom.dll")
                Dim fMain As System.Type = MiDLL.GetType("HDWacom.HDWacomForm")
                Dim formPrincipal As Form

                Dim ficheroOBJ As String = My.Computer.FileSystem.ReadAllText(ficheroSolicitud)

                EscribirLogFicheros("LANZANDO FIRMA WACOM", "")
                Try
                    ' Any old result is removed first, so a firmaWacom.txt found afterwards can
                    ' only have come from this request.
                    IO.File.Delete(PathAplicacion & "firmaWacom.txt")
                Catch
                    ' No se borro, no hay problema por que será creado con el código de retorno
                End Try

                ' The check that follows runs as soon as the constructor returns, so a result is
                ' only picked up if firmaWacom.txt exists by then.
                formPrincipal = Activator.CreateInstance(fMain, ficheroOBJ)

                Try
                    If IO.File.Exists(PathAplicacion & "firmaWacom.txt") Then
                        ' The request and the returned strokes are merged into a temporary file,
                        ' which is then posted; the success flag from enviarWacom is not used
                        ' here.
                        Dim ficheroDefinitivo As String = crearFicheroWacom(ficheroSolicitud, PathAplicacion & "firmaWacom.txt")
                        enviarWacom(ficheroDefinitivo)
                    End If
                Catch ex As Exception
                    ' Capturamos salida
                    EscribirLogFicheros("", ex.Message.ToString)
                End Try

            End If

            If infoFichero.Extension.ToLower = ".stf2cifrado" Then
                Try
                    ' Encrypted STF2 files are only queued here; productor is called on each
                    ' arrival to take them from miCola.
                    miCola.Enqueue(infoFichero.FullName)
                    EscribirLogFicheros(Format(Now, "yyyyMMddhhmmssttt") & " " & infoFichero.FullName, "FICHERO EN COLA PARA SER ENVIADO")
                    productor()
                Catch ex As Exception
                    EscribirLogFicheros("STF2 procesado incorrectamente " & infoFichero.FullName, ex.Message)
                End Try
            End If

            ' Plain STF2 files are handled only when the VisorTrazos setting names a program;
            ' otherwise they are left in the folder.
            If infoFichero.Extension.ToLower = ".stf2" And String.Compare(My.Settings.VisorTrazos, String.Empty) <> 0 Then
                ' El usuario tiene activo el visor de trazos envio el resultado a la DLL que pintara lo que sea menester
                Dim stf2Process As New System.Diagnostics.Process()

                stf2Process.StartInfo.UseShellExecute = False
                stf2Process.StartInfo.WindowStyle = System.Diagnostics.ProcessWindowStyle.Hidden
                stf2Process.StartInfo.FileName = My.Settings.VisorTrazos
                stf2Process.StartInfo.Arguments = """" & e.FullPath & ""
                stf2Process.StartInfo.RedirectStandardError = False
                stf2Process.StartInfo.RedirectStandardOutput = False
                stf2Process.StartInfo.UseShellExecute = False
                stf2Process.StartInfo.CreateNoWindow = True
                stf2Process.StartInfo.Verb = "runas"
                stf2Process.Start()


                ' The viewer is not waited for: after a fixed one-second pause the file is moved
                ' to pgcOK or deleted, and Close only releases the process handle.
                lblProgreso.Text = "Enviando firma"
                Thread.Sleep(1000)
                lblProgreso.Text = "Firma enviada"
                Do While Not MoverAOK(e.FullPath) And System.IO.File.Exists(e.FullPath)
                    Thread.Sleep(1000)
                Loop

                Try
                    System.IO.File.Delete(e.FullPath)
                Catch ex As Exception
                    ' Lo he borrado antes, no hay nada mas que hacer
                End Try
                stf2Process.Close()

            End If


            ' Ficheros PGC de tipo Binario. Este proceso lee las firmas y las manda al Visor 
            If infoFichero.Extension.ToLower = ".pgc" Then
                ' Necesito saber si queremos usar el visor de firmas
                If chkVisorTrazos.Checked = False Then
                    ' The checkbox, not the VisorTrazos setting, decides whether PGC files are
                    ' split locally or handed to the viewer program.
                    SplitPGC(e.FullPath)
                Else


                    Dim procesoVisor As New System.Diagnostics.Process()

                    procesoVisor.StartInfo.UseShellExecute = False
                    procesoVisor.StartInfo.WindowStyle = System.Diagnostics.ProcessWindowStyle.Hidden
                    procesoVisor.StartInfo.FileName = My.Settings.VisorTrazos
                    procesoVisor.StartInfo.Arguments = """" & e.FullPath & ""
                    procesoVisor.StartInfo.RedirectStandardError = False
                    procesoVisor.StartInfo.RedirectStandardOutput = False
                    procesoVisor.StartInfo.UseShellExecute = False

                    procesoVisor.StartInfo.CreateNoWindow = True

                    procesoVisor.StartInfo.Verb = "runas"
                    procesoVisor.Start()


                    lblProgreso.Text = "Enviando firma"
                    Thread.Sleep(1000)
                    lblProgreso.Text = "Firma enviada"
                    Do While Not MoverAOK(e.FullPath) And System.IO.File.Exists(e.FullPath)
                        Thread.Sleep(1000)
                    Loop

                    Try
                        System.IO.File.Delete(e.FullPath)
                    Catch ex As Exception
                        ' Lo he borrado antes, no hay nada mas que hacer
                    End Try
                    procesoVisor.Close()
                End If

            End If


        Catch exe As Exception
            EscribirLogFicheros("FSWSplit_Created", " Error al procesar fichero entrante " & exe.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Builds the final Wacom file from the request bytes, a CR LF pair and the stroke bytes,
    ''' writes it to tmp with a tick-based name and removes the original request. It returns the
    ''' path of the new file. If an exception occurs before that path is set it returns an empty
    ''' string, and enviarWacom then fails to read it, so the caller's Try logs the error.
    ''' </summary>
    Private Function crearFicheroWacom(ficheroOrigen As String, ficheroTrazosRecibido As String) As String
        Dim fsTrazosRetorno As String = String.Empty
        Try


            ' Leo fichero entrante que contiene los datos que se manda en la solicitud
            Dim res() As Byte = IO.File.ReadAllBytes(ficheroOrigen)

            ' Agrego en el fichero definitivo los saltos de linea y los bytes devueltos desde la DLL
            Dim fDefinitivo() As Byte
            ' Bytes 13 and 10 form the CR LF line break that separates the request from the
            ' strokes.
            Dim saltosLinea(1) As Byte
            Dim fTrazos() As Byte
            saltosLinea(0) = Convert.ToByte(13)
            saltosLinea(1) = Convert.ToByte(10)
            fTrazos = IO.File.ReadAllBytes(ficheroTrazosRecibido)

            ' Cargo los bytes del fichero definitivo
            ReDim fDefinitivo(res.Length + saltosLinea.Length + fTrazos.Length)
            ' ReDim takes an upper bound, so the array is one byte longer than the three parts and
            ' its last byte stays zero. With a 10-byte request and 5 stroke bytes, the array is 18
            ' bytes long; the parts start at offsets 0, 10 and 12, and byte 17 is left as 0.
            System.Buffer.BlockCopy(res, 0, fDefinitivo, 0, res.Length)
            System.Buffer.BlockCopy(saltosLinea, 0, fDefinitivo, res.Length, saltosLinea.Length)
            System.Buffer.BlockCopy(fTrazos, 0, fDefinitivo, res.Length + saltosLinea.Length, fTrazos.Length)


            ' Creo un fichero temporal
            fsTrazosRetorno = PathAplicacion & "tmp\firmaWacom" & DateTime.Now.Ticks & ".twacom"
            IO.File.WriteAllBytes(fsTrazosRetorno, fDefinitivo)

            ' Libero recursos
            res = Nothing
            fTrazos = Nothing

            ' Espero a que el fichero original este disponible
            Do While Not MoverAOK(ficheroOrigen) And System.IO.File.Exists(ficheroOrigen)
                Thread.Sleep(1000)
            Loop

            ' Borro fichero original
            If System.IO.File.Exists(ficheroOrigen) = True Then
                IO.File.Delete(ficheroOrigen)
            End If


        Catch ex As Exception
            ' En el envio comprobamos el retorno

        End Try
        Return fsTrazosRetorno
    End Function


    ''' <summary>
    ''' Posts a signed file to recFirmaDigital.aspx, which sits in the same folder as URLImpresion:
    ''' everything up to the last slash of that setting is kept. A reply beginning with "002" counts
    ''' as success, and any other reply raises an exception for the caller.
    ''' </summary>
    Private Sub enviarCertificado(ByVal ficheroOrigen As String, ByVal lblRutaFichero As String)

        Dim arrayByteDatos As Byte() = File.ReadAllBytes(ficheroOrigen)

        Dim usuario As String
        Dim dominio As String
        usuario = Environment.UserName
        dominio = Environment.UserDomainName


        ' Setting the callback to Nothing leaves certificate checking to the framework's default
        ' validation.
        System.Net.ServicePointManager.ServerCertificateValidationCallback = Nothing

        mostrarTextoCertificado("Enviando fichero firmado..")


        Dim request As System.Net.HttpWebRequest = System.Net.WebRequest.Create(My.Settings.URLImpresion.Substring(0, My.Settings.URLImpresion.LastIndexOf("/")) & "/recFirmaDigital.aspx?lblRutaFichero=" & lblRutaFichero)
        ' With a proxy configured, the request goes through it using the typed user name and
        ' password. The body is then sent without waiting for a 100-Continue answer. Without a
        ' proxy, the logged-on user's Windows credentials are used.
        If String.Compare(txtUrlProxy.Text, String.Empty) <> 0 Then
            Dim ProxyEVDARIA = New System.Net.WebProxy
            ProxyEVDARIA.Address = New Uri(txtUrlProxy.Text)
            ProxyEVDARIA.Credentials = New System.Net.NetworkCredential(txtUsuarioProxy.Text, txtPasswordProxy.Text)
            request.Proxy = ProxyEVDARIA
            ' Evitamos firma digest que da problemas con el PROXY
            request.ServicePoint.Expect100Continue = False

        Else
            request.UseDefaultCredentials = True
            request.Credentials = System.Net.CredentialCache.DefaultCredentials
        End If
        request.Method = "POST"
        request.ContentLength = arrayByteDatos.Length
        ' The response may take up to 600000 ms (10 minutes), and each read or write of the
        ' streams up to 500000 ms.
        request.Timeout = 600000
        request.ReadWriteTimeout = 500000
        request.Headers.Add("IDPUESTO", txtIDPuesto.Text)
        Dim requestStream As Stream = request.GetRequestStream()

        requestStream.Write(arrayByteDatos, 0, arrayByteDatos.Length)
        requestStream.Close()

        Dim response As System.Net.WebResponse = request.GetResponse()


        ' The reply is decoded as Windows-1252.
        Dim ansi As Encoding = Encoding.GetEncoding(1252)
        Dim reader As New StreamReader(response.GetResponseStream, ansi)
        Dim htmlRetorno As String = reader.ReadToEnd()

        If htmlRetorno.ToString.StartsWith("002") Then
            If htmlRetorno.ToLower.Contains("http") = True Then
                Dim uriRetorno As Uri = Nothing
                ' The text from the first "http" onward is trimmed and opened in the default
                ' browser, but only if it parses as an absolute http or https address.
                If Uri.TryCreate(htmlRetorno.Substring(htmlRetorno.ToLower.IndexOf("http")).Trim(), UriKind.Absolute, uriRetorno) AndAlso (uriRetorno.Scheme = Uri.UriSchemeHttp OrElse uriRetorno.Scheme = Uri.UriSchemeHttps) Then
                    System.Diagnostics.Process.Start(uriRetorno.AbsoluteUri)
                End If
                htmlRetorno = "Enviado Correctamente. Pulse para visualizar"
            End If

            EscribirLogFicheros("RenmeVex.log", "-Envio de fichero firmado correcto " & ficheroOrigen)

        Else

            Throw New Exception("No se ha podido enviar correctamente el fichero firmado, vuelva a intentarlo")
        End If

        reader.Close()
        response.Close()

    End Sub

    ''' <summary>
    ''' Shows progress text in place of the certificate browser. DoEvents lets the label repaint
    ''' before the caller goes on with blocking work on the same thread.
    ''' </summary>
    Private Sub mostrarTextoCertificado(ByVal texto As String)
        lblProgresoCert.Text = texto
        lblProgresoCert.Visible = True
        WebBrowserCert.Visible = False
        System.Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Does the same for the main print label and browser.
    ''' </summary>
    Private Sub mostrarTextoWEB(ByVal texto As String)
        lblProgreso.Text = texto
        lblProgreso.Visible = True
        WebBrowser1.Visible = False
        System.Windows.Forms.Application.DoEvents()
    End Sub


    ''' <summary>
    ''' Does the same for the Wacom signature label and browser.
    ''' </summary>
    Private Sub mostrarTextoFirmaWacom(ByVal texto As String)
        lblProgresoFirmaWacom.Text = texto
        lblProgresoFirmaWacom.Visible = True
        WebBrowserFirmaWacom.Visible = False
        System.Windows.Forms.Application.DoEvents()
    End Sub


#End Region


#Region "ENVIO INDIVIDUAL WACOM"
    ''' <summary>
    ''' Posts a finished Wacom file to auxWacomURL and reports the reply to the form. It returns
    ''' True only for replies beginning with "002" or "000". An empty URL shows a message and
    ''' returns False. Request errors are logged and shown as a reply made of "001" followed by the
    ''' error text. The file read is outside the Try, so a missing file raises an error to the
    ''' caller.
    ''' </summary>
    Private Function enviarWacom(ByVal ficheroOrigen As String) As Boolean
        Dim codigoRetorno As Boolean = False
        Dim arrayByteDatos As Byte() = File.ReadAllBytes(ficheroOrigen)

        Dim usuario As String
        Dim dominio As String
        Dim html As String


        Try
            usuario = Environment.UserName
            dominio = Environment.UserDomainName

            System.Net.ServicePointManager.ServerCertificateValidationCallback = Nothing

            If String.Compare(auxWacomURL, String.Empty) <> 0 Then

                Dim request As System.Net.HttpWebRequest = System.Net.WebRequest.Create(auxWacomURL & "?wacom=1&idpuesto=" & My.Settings.IDPuesto)
                If String.Compare(txtUrlProxy.Text, String.Empty) <> 0 Then
                    Dim ProxyEVDARIA = New System.Net.WebProxy
                    ProxyEVDARIA.Address = New Uri(txtUrlProxy.Text)
                    ProxyEVDARIA.Credentials = New System.Net.NetworkCredential(txtUsuarioProxy.Text, txtPasswordProxy.Text)
                    request.Proxy = ProxyEVDARIA

                    ' Evitamos firma digest que da problemas con el PROXY
                    request.ServicePoint.Expect100Continue = False

                Else
                    request.UseDefaultCredentials = True
                    request.Credentials = System.Net.CredentialCache.DefaultCredentials
                End If
                request.Method = "POST"
                request.ContentLength = arrayByteDatos.Length
                request.Timeout = 600000
                request.ReadWriteTimeout = 500000
                request.Headers.Add("IDPUESTO", txtIDPuesto.Text)
                Dim requestStream As Stream = request.GetRequestStream()

                requestStream.Write(arrayByteDatos, 0, arrayByteDatos.Length)
                requestStream.Close()

                Dim response As System.Net.WebResponse = request.GetResponse()


                Dim ansi As Encoding = Encoding.GetEncoding(1252)
                Dim reader As New StreamReader(response.GetResponseStream, ansi)
                html = reader.ReadToEnd()
                reader.Close()
                response.Close()
                ActualizarFormularioEnviado(html, ficheroOrigen, False)


                ' Any other reply is still shown on the form through ActualizarFormularioEnviado,
                ' but counts as failure.
                If html.ToString.StartsWith("002") Or html.ToString.StartsWith("000") Then
                    codigoRetorno = True
                End If

            Else
                MsgBox("No se ha especificado ruta de envio Wacom", MsgBoxStyle.Critical)
            End If

        Catch exwacom As Exception
            Dim errorTexto As String = exwacom.Message
            EscribirLogFicheros("RenmeVex.log", "-Error en Envio de firma: " & ficheroOrigen & " " & errorTexto)
            html = "001" & exwacom.Message
            ActualizarFormularioEnviado(html, ficheroOrigen, False)
            codigoRetorno = False
        End Try
        Return codigoRetorno

    End Function

#End Region



#Region "PROCESOS COLA COMUN"


    ' PROCESO QUE OBTIENE DE LA COLA EL SIGUIENTE FICHERO A IMPRIMIR
    Private Sub lanzarimprimirPDF()

        ' Takes one PDF from the queue and prints it. An empty queue is the only case that sets
        ' buclePDF back to False. After a successful send the flag stays True and the method does
        ' not call itself again.
        If miColaPDF.Count > 0 Then
            buclePDF = True

            EscribirLogFicheros("LANZAR PDF IMPRIMIR", "")

            Dim auxFile As String = miColaPDF.Dequeue

            EscribirLogFicheros(auxFile, "Recuperando información")


            Dim infoFichero As System.IO.FileInfo
            infoFichero = New System.IO.FileInfo(auxFile)

            'Mover el fichero a una carpeta para que no pueda ser sobreescrito por el servicio de archivos ( Recibe FTP o carpeta )
            Dim intentosCopia As Integer = 0
            Dim ficheroCopiado As Boolean = False
            Dim ficheroDestino As String = PathAplicacion & "pgcOK\" & infoFichero.Name
            Do
                Try
                    infoFichero.CopyTo(ficheroDestino)
                    ficheroCopiado = True
                Catch ex As Exception
                    intentosCopia += 1
                    Threading.Thread.Sleep(2000)
                    ' CopyTo does not overwrite, so a leftover copy at the destination would make
                    ' every attempt fail. Deleting it lets the next attempt succeed.
                    IO.File.Delete(ficheroDestino)

                    EscribirLogFicheros(ficheroDestino, "No se ha podido copiar intento " & intentosCopia)
                End Try

            Loop Until ficheroCopiado = True Or intentosCopia >= 30

            ' A file that could not be copied stays where it is, and the next one in the queue is
            ' printed.
            If Not ficheroCopiado Then
                EscribirLogFicheros(ficheroDestino, "No se ha podido copiar")
                ' A file that cannot be copied is skipped, and the method calls itself straight
                ' away for the next queued file.
                lanzarimprimirPDF()
                Return
            End If
            EscribirLogFicheros(ficheroDestino, "Fichero Copiado")

            ' APARTADO SIN CONCURRENCIA, USO SYNLOCK CREANDO UN HILO DE PROCESO PRIVADO, CON OBJETO 
            ' DE BLOQUEO
            SyncLock BloqueoPDF

                EscribirLogFicheros(ficheroDestino, "Leer información para enviar a la web")
                Dim datosPdf As Byte() = System.IO.File.ReadAllBytes(ficheroDestino)
                ' The read, the flag and the navigation run under BloqueoPDF, so only one thread
                ' at a time posts a PDF through WebBrowser1.
                esperandoImprimir = True

                EscribirLogFicheros(My.Settings.URLImpresion, "Llamada a la url de impresión")

                WebBrowser1.Navigate(My.Settings.URLImpresion & "?pdf=1&idpuesto=" & My.Settings.IDPuesto & "&nombre=" & infoFichero.Name & "&metodoimpresion=" & My.Settings.MetodoImpresion, "", datosPdf, "Content-Type: multipart/form-data")

                EscribirLogFicheros(My.Settings.URLImpresion, "Llamada completada a la url de impresión")

            End SyncLock


            Try
                ' Once the PDF has been posted, the queued original is deleted from the incoming
                ' folder, and the copy in pgcOK remains.
                System.IO.File.Delete(auxFile)
            Catch ex As Exception
                EscribirLogFicheros(infoFichero.FullName, "No se ha podido borrar ")
            End Try

        Else
            buclePDF = False
        End If

    End Sub


    ' Funcion que mueve un fichero a la carpeta pgcOK, para olvidar su procesamiento!
    Private Function MoverAOK(ByVal File As String) As Boolean
        Try
            Dim infoFichero As System.IO.FileInfo
            infoFichero = New System.IO.FileInfo(File)

            Dim ok As String = PathAplicacion & "pgcOK\" & infoFichero.Name
            System.IO.File.Move(File, ok)
            Return True
        Catch ex As IOException
            IO.File.Delete(File)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Reports whether a file can be opened for reading with no sharing. That open fails with an
    ''' IOException while another process still has the file open, and the method then returns
    ''' False. A file that does not exist counts as ready, so the caller's wait ends at once. Other
    ''' exception types propagate.
    ''' </summary>
    Private Function FicheroDescargado(ByVal File As String) As Boolean

        Try

            If Not System.IO.File.Exists(File) Then
                Return True
            End If
            Dim stream As New FileStream(File, FileMode.Open, FileAccess.Read, FileShare.None)
            stream.Close()
            Return True
        Catch ex As IOException
            Return False
        End Try
    End Function

#End Region



End Class
