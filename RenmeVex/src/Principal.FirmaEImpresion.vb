' Handles the pages loaded by two embedded browsers: one signs PDF files and sends them back, the
' other prints a document. The certificate page's hidden labels carry base64 PDFs, signature
' placements, reason, location, visibility and a certificate index. Each PDF is written to the
' "ps" folder, signed through SignLib with a certificate from the current user's personal store,
' passed to enviarCertificado, and its temporary files deleted. The print page carries one base64
' document plus duplex and tumble flags; impresion prints it by starting Ghostscript, gsview or
' Acrobat, then the page is reloaded. The Navigating handlers start watchdog timers that the
' DocumentCompleted handlers stop, and stadoimpresion, which DocumentoCompleto clears, decides
' whether oTimer runs.
Option Compare Text

Imports System.IO
Imports System.Net
Imports System.Security.Cryptography.X509Certificates
Imports SignLib.Pdf

Partial Public Class Principal
    Inherits System.Windows.Forms.Form

    '' VARIABLE PARA CONTROLAR QUE NO SE REPITAN LLAMADAS POR RENMEVEX FASE 1


#Region "Certificados"

    ''' <summary>
    ''' Runs each time the certificate page finishes loading. The file list, the position list and
    ''' the destination list are all indexed by the same counter, so the page must send them in the
    ''' same order.
    ''' </summary>
    Private Sub DocumentoCompletoCert(ByVal sender As Object, ByVal e As System.Windows.Forms.WebBrowserDocumentCompletedEventArgs) Handles WebBrowserCert.DocumentCompleted


        ' Filled ByRef by Base64decode and reused for every file in the list.
        Dim d As Byte()

        ' The lock covers the whole handler, including the message boxes, so a second run waits
        ' until the current batch of signing and sending has ended.
        SyncLock BloqueoCertificado

            Dim objetoDoc As HtmlDocument
            objetoDoc = WebBrowserCert.Document


            ''Declaramos Variables
            Dim CertificadoEncontrado As Boolean = False
            ' The page has arrived, so the watchdog started in navegandoCert is stopped and its
            ' counter reset.
            TimerWEBCert.Stop()
            contadorWEBCert = 0
            btnCerrarCert.Visible = True

            EscribirLogFicheros("Dentro de DocumentoCompletoCert ", "")

            Dim lblRutafichero As HtmlElement
            lblRutafichero = WebBrowserCert.Document.GetElementById("Maincontent_lblRutaFichero")

            Dim lblCertSelect As HtmlElement
            lblCertSelect = WebBrowserCert.Document.GetElementById("Maincontent_lblCertSelect") ''recogemos id certificado

            Dim lblPosicionFirma As HtmlElement
            lblPosicionFirma = WebBrowserCert.Document.GetElementById("Maincontent_lblPosicionFirma")

            Dim lblMotivoFirma As HtmlElement
            lblMotivoFirma = WebBrowserCert.Document.GetElementById("Maincontent_lblFirmaMotivo")

            Dim lblFirmaLugar As HtmlElement
            lblFirmaLugar = WebBrowserCert.Document.GetElementById("Maincontent_lblFirmaLugar")

            Dim lblFirmaVisible As HtmlElement
            lblFirmaVisible = WebBrowserCert.Document.GetElementById("Maincontent_lblFirmaVisible")

            Dim lblLogin As HtmlElement
            lblLogin = WebBrowserCert.Document.GetElementById("Maincontent_lblLogin")

            Dim lblLogin2 As HtmlElement
            lblLogin2 = WebBrowserCert.Document.GetElementById("Maincontent_lblLogin2")

            Dim errorAlEscribirFirmado As Boolean = False

            ' When the page provides lblLogin2, that element is read instead of lblLogin.
            If lblLogin2 IsNot Nothing Then
                lblLogin = lblLogin2
            End If

            Dim lblFicheroFirmar As HtmlElement
            lblFicheroFirmar = WebBrowserCert.Document.GetElementById("Maincontent_lblFicheroFirma")

            Dim contador As Integer = 0
            '' primero comprobamos si nos ha dado log OK.
            If lblLogin IsNot Nothing Then
                If lblLogin.InnerText IsNot Nothing Then
                    ' String.Compare ignores Option Compare Text and is case-sensitive here, so
                    ' only the exact text "OK" starts the signing.
                    If String.Compare(lblLogin.InnerText, "OK") = 0 Then

                        lblProgresoCert.Visible = False
                        WebBrowserCert.Visible = True

                        '' aquí tenemos la lista de ficheros a firmar
                        If lblFicheroFirmar IsNot Nothing Then
                            If lblFicheroFirmar.InnerText IsNot Nothing Then
                                EscribirLogFicheros("Longitud de los ficheros recibidos " & lblFicheroFirmar.InnerText.Length, "")
                                ' Each entry is one base64 PDF. The base64 alphabet has no ";", so
                                ' the separator cannot occur inside a file.
                                Dim ListaFicheros() As String = lblFicheroFirmar.InnerText.Split(";")
                                EscribirLogFicheros("Ficheros a recibir " & ListaFicheros.Count, "")
                                EscribirLogFicheros(lblPosicionFirma.InnerText, "lblPosicionFirma ")
                                ' Placement groups are separated by "@", one group per file, so
                                ' there must be at least as many groups as files for
                                ' ListaPosiciones(contador) to exist.
                                Dim ListaPosiciones() As String = lblPosicionFirma.InnerText.ToString().Split("@")
                                For Each oFichero As String In ListaFicheros

                                    Dim FicherosaFirmar As String
                                    ' Both flags are per file and are cleared before each file is
                                    ' handled.
                                    CertificadoEncontrado = False
                                    errorAlEscribirFirmado = False

                                    '' primero grabamos en fichero real 
                                    FicherosaFirmar = PathAplicacion & "ps\" & Now.Year.ToString & Now.Month.ToString & Now.Day.ToString & Now.Hour.ToString & Now.Minute.ToString & Now.Second.ToString & Now.Millisecond.ToString & ".pdf"
                                    ' FileMode.Create replaces any file that already has this
                                    ' name.
                                    Dim fs As New FileStream(FicherosaFirmar, FileMode.Create)

                                    ' On invalid base64 the Else branch closes the stream and
                                    ' reports the error. The loop then moves on, and contador is
                                    ' still increased so later files keep their own placement and
                                    ' destination.
                                    If Base64decode(oFichero, d) Then
                                        fs.Write(d, 0, d.Length)
                                        fs.Close()

                                        EscribirLogFicheros("Fichero a firmar almacenado ", FicherosaFirmar)

                                        ' contador is zero-based, so the second of three files is
                                        ' shown as "2 de 3".
                                        mostrarTextoCertificado("Firmando fichero " & contador + 1 & " de " & ListaFicheros.Count & "..")
                                        EscribirLogFicheros("Inicio firma", FicherosaFirmar)
                                        Dim signature As New PdfSignature("SIGNLIB_SERIAL_PLACEHOLDER")
                                        signature.HashAlgorithm = SignLib.HashAlgorithm.SHA256

                                        signature.SignatureStandard = PdfSignatureStandard.Cades
                                        signature.PadesLtvLevel = PadesLtvLevel.PAdES_LT_4_EpesOrTimestamped

                                        signature.LoadPdfDocument(FicherosaFirmar)

                                        EscribirLogFicheros(ListaPosiciones(contador).ToString, " Posiciones documento " & (contador + 1).ToString)
                                        ''Posiciones de la firma

                                        Dim ValoresPosiciones() As String = ListaPosiciones(contador).ToString.Split(";")

                                        ' The number of ";"-separated values picks the placement.
                                        ' One value is cast to a SignaturePosition. Four values
                                        ' set x, y, width and height on every page. Five values
                                        ' add a page number as the fifth value. Any other count
                                        ' uses the bottom right. For example, "100;50;200;80;2"
                                        ' gives Rectangle(100, 50, 200, 80) on page 2 only.
                                        If ValoresPosiciones.Length = 0 Then
                                            signature.SignaturePosition = SignaturePosition.BottomRight
                                        Else
                                            If ValoresPosiciones.Length = 1 Then
                                                ' The integer is converted straight to SignLib's
                                                ' SignaturePosition, so its meaning comes from that
                                                ' enumeration.
                                                signature.SignaturePosition = CInt(ValoresPosiciones(0))
                                            Else
                                                If ValoresPosiciones.Length = 4 Then
                                                    Dim posX As Integer
                                                    Dim posY As Integer
                                                    Dim width As Integer
                                                    Dim height As Integer

                                                    posX = CInt(ValoresPosiciones(0))
                                                    posY = CInt(ValoresPosiciones(1))
                                                    width = CInt(ValoresPosiciones(2))
                                                    height = CInt(ValoresPosiciones(3))
                                                    signature.SignatureAdvancedPosition = New System.Drawing.Rectangle(posX, posY, width, height)
                                                    signature.SignatureAppearsOnAllPages = True
                                                Else
                                                    If ValoresPosiciones.Length = 5 Then
                                                        Dim posX As Integer
                                                        Dim posY As Integer
                                                        Dim width As Integer
                                                        Dim height As Integer
                                                        posX = CInt(ValoresPosiciones(0))
                                                        posY = CInt(ValoresPosiciones(1))
                                                        width = CInt(ValoresPosiciones(2))
                                                        height = CInt(ValoresPosiciones(3))
                                                        signature.SignatureAdvancedPosition = New System.Drawing.Rectangle(posX, posY, width, height)
                                                        signature.SignatureAppearsOnAllPages = False
                                                        signature.SignaturePage = CInt(ValoresPosiciones(4))
                                                    Else
                                                        signature.SignaturePosition = SignaturePosition.BottomRight
                                                    End If
                                                End If

                                            End If
                                        End If

                                        ' Reason and location are taken as the page sends them,
                                        ' with no checks.
                                        signature.SigningReason = lblMotivoFirma.InnerText
                                        signature.SigningLocation = lblFirmaLugar.InnerText
                                        ' Option Compare Text makes this = comparison ignore case,
                                        ' so "si" or "Si" also give a visible signature.
                                        If lblFirmaVisible.InnerText = "SI" Then
                                            signature.VisibleSignature = True
                                        Else
                                            signature.VisibleSignature = False
                                        End If

                                        CertificadoEncontrado = False
                                        ' Certificates are read from the current user's personal
                                        ' store, opened read-only.
                                        Dim store As X509Store = New X509Store(StoreName.My, StoreLocation.CurrentUser)
                                        Dim i As Integer = 0

                                        store.Open(OpenFlags.ReadOnly)

                                        EscribirLogFicheros("lblCertSelect " & lblCertSelect.InnerText & " Entero: " & CInt(lblCertSelect.InnerText), "")

                                        Try
                                            ' Only certificates whose key usage includes
                                            ' digitalSignature are counted, in store order.
                                            ' Counter i reaches the requested index on the
                                            ' matching one, so an index of 1 picks the second such
                                            ' certificate. The extension's friendly name is
                                            ' localized, which is why both the English and the
                                            ' Spanish name are tested.
                                            For Each cert As X509Certificate2 In store.Certificates
                                                For Each extension As X509Extension In cert.Extensions
                                                    If (extension.Oid.FriendlyName = "Key Usage" Or extension.Oid.FriendlyName = "Uso de la clave") Then
                                                        ''cambio para leer los certificados en el español 
                                                        Dim keyUsage As X509KeyUsageExtension = CType(extension, X509KeyUsageExtension)
                                                        Dim value As String
                                                        value = keyUsage.KeyUsages.ToString
                                                        ''2. Extensión del certificado con valor "digitalSignature"
                                                        If value.ToLower.Contains("digitalsignature") Then
                                                            ' The flag keeps the first match. The loops still
                                                            ' run to the end, but no later certificate replaces
                                                            ' it.
                                                            If i = CInt(lblCertSelect.InnerText) And CertificadoEncontrado = False Then
                                                                EscribirLogFicheros("Asignación al documento del Certificado " & cert.GetName, "")
                                                                signature.DigitalSignatureCertificate = cert
                                                                CertificadoEncontrado = True
                                                                EscribirLogFicheros("Asignación correcta", "")
                                                            End If
                                                            i = i + 1
                                                        End If
                                                    End If
                                                Next
                                            Next
                                        Catch
                                            ' An error while reading the store is reported, and
                                            ' signing still continues below with any certificate
                                            ' assigned before the error.
                                            EscribirLogFicheros("Error en la elección del certificado", "")
                                            MsgBox("Error en la elección del certificado", MsgBoxStyle.Critical)
                                        End Try


                                        Try
                                            ''iniciamos el proceso de firma

                                            EscribirLogFicheros("Escribir pdf firmado " & FicherosaFirmar.Replace(".pdf", "_fdo.pdf"), "")
                                            ' The signed copy has the same name with "_fdo" before
                                            ' the extension. Every later step finds it through
                                            ' this same Replace.
                                            File.WriteAllBytes(FicherosaFirmar.Replace(".pdf", "_fdo.pdf"), signature.ApplyDigitalSignature())
                                            FicherosaFirmar.Replace("Borramos pdf original", "")
                                            ' The unsigned file is deleted only after the signed
                                            ' bytes are written. If signing or writing throws,
                                            ' this Delete does not run.
                                            File.Delete(FicherosaFirmar)
                                        Catch ex As Exception
                                            EscribirLogFicheros("Error al escribir " & FicherosaFirmar.Replace(".pdf", "_fdo.pdf") & " " & ex.Message, "")
                                            errorAlEscribirFirmado = True
                                            MsgBox("Error al escribir " & FicherosaFirmar.Replace(".pdf", "_fdo.pdf"))
                                        End Try

                                        ' errorAlEscribirFirmado is reset for each file, so a write
                                        ' failure skips only the upload of that file.
                                        If errorAlEscribirFirmado = False Then

                                            '' ahora enviamos el certificado
                                            Try

                                                mostrarTextoCertificado("Enviando fichero firmando " & contador + 1 & " de " & ListaFicheros.Count & "..")
                                                EscribirLogFicheros("Enviando fichero firmando " & contador + 1 & " de " & ListaFicheros.Count & "..", "")

                                                ' The signature object is released before sending.
                                                ' Only the signed file on disk is used from here on.
                                                signature = Nothing
                                                ' The destination is the entry of lblRutafichero at
                                                ' the same position as the current file.
                                                enviarCertificado(FicherosaFirmar.Replace(".pdf", "_fdo.pdf"), lblRutafichero.InnerText.Split(";")(contador))
                                                EscribirLogFicheros("Enviado fichero firmado", "")
                                            Catch ex As Exception
                                                EscribirLogFicheros(ex.Message.ToString, " ERROR FIRMANDO")
                                                MsgBox(ex.Message.ToString, MsgBoxStyle.Critical)
                                            End Try


                                            '' BORRAMOS EL FICHERO QUE HEMOS GENERADO
                                            Try
                                                ' The signed temporary file is deleted whether or
                                                ' not the send worked.
                                                File.Delete(FicherosaFirmar.Replace(".pdf", "_fdo.pdf"))
                                            Catch
                                                EscribirLogFicheros("Error al borrar fichero firmado" & FicherosaFirmar.Replace(".pdf", "_fdo.pdf"), "")
                                            End Try
                                        End If

                                    Else
                                        fs.Close()
                                        MsgBox("Error en la recepción del fichero a firmar, no se ha podido recomponer base64", MsgBoxStyle.Critical)
                                        EscribirLogFicheros("Error en la recepción del fichero a firmar, no se ha podido recomponer base64 ", FicherosaFirmar)

                                    End If

                                    ' The counter advances for every entry, including failed ones,
                                    ' so the three lists stay aligned.
                                    contador = contador + 1

                                Next

                                ' After the batch, the browser is shown again and the progress
                                ' label is cleared and hidden.
                                WebBrowserCert.Visible = True
                                lblProgresoCert.Text = ""

                                lblProgresoCert.Visible = False

                            Else
                                WebBrowserCert.Visible = True
                                lblProgresoCert.Text = ""
                                lblProgresoCert.Visible = False
                            End If

                        End If

                    Else

                        ' Any login text other than "OK" is shown to the user as the error.
                        MsgBox(lblLogin.InnerText, MsgBoxStyle.Critical)
                        lblProgresoCert.Visible = False

                    End If
                End If

            Else
                ' No login label means the page did not report a session.
                MsgBox("No se ha podido acceder", MsgBoxStyle.Critical)
                ''esto quiere decir que no esta logado o que no ha pasado las credenciales
                lblProgresoCert.Visible = False

            End If

        End SyncLock


    End Sub

#End Region

    ''' <summary>
    ''' Runs each time the print page finishes loading. It prints the document in lblFinalizado,
    ''' reloads the page, and then handles the page's status message in a separate step.
    ''' </summary>
    Private Sub DocumentoCompleto(ByVal sender As System.Object, ByVal e As System.Windows.Forms.WebBrowserDocumentCompletedEventArgs) Handles WebBrowser1.DocumentCompleted

        Dim objetoDoc As HtmlDocument
        objetoDoc = WebBrowser1.Document

        ' The page has arrived, so the watchdog started in navegando is stopped and its counter
        ' reset.
        TimerWEB.Stop()
        contadorWEB = 0

        Dim extension As String

        Dim Finalizado As HtmlElement
        Finalizado = WebBrowser1.Document.GetElementById("lblFinalizado") ''recogemos resultado
        Dim mensajeError As HtmlElement
        mensajeError = WebBrowser1.Document.GetElementById("lblMensaje") ''recogemos resultado
        Dim doblecara As HtmlElement
        doblecara = WebBrowser1.Document.GetElementById("lblDoblecara") ''recogemos resultado
        Dim Tumble As HtmlElement
        Tumble = WebBrowser1.Document.GetElementById("lblTumble") ''recogemos resultado

        ' A value of 0 means one-sided printing, and it stays 0 when the page gives no value.
        Dim ValorDuplex As Integer = 0
        Dim ValorTumble As Integer = 0
        extension = ".ps"
        EscribirLogFicheros("Procesando respuesta WebBrowser", "")

        ' A missing element or non-numeric text goes to the Catch. A value read before the failure
        ' is kept, and the rest stay 0.
        Try

            If doblecara.InnerText IsNot Nothing Then
                ValorDuplex = CInt(doblecara.InnerText)
                EscribirLogFicheros("Duplex", "")
            End If
            If Tumble.InnerText IsNot Nothing Then
                EscribirLogFicheros("Tumble", "")
                ValorTumble = CInt(Tumble.InnerText)
            End If

        Catch ex As Exception
            EscribirLogFicheros(ex.Message.ToString, "")

        End Try

        If Finalizado IsNot Nothing Then

            If Finalizado.InnerText IsNot Nothing Then
                ''recogemos fichero e imprimimos
                '' primero grabamos en fichero real 
                Dim FicherosaImprimir As String

                ' Print method 3 saves the document as a PDF, and every other method saves it as a
                ' PostScript file.
                If My.Settings.MetodoImpresion = 3 Then
                    extension = ".pdf"
                End If

                ' Uses the same unpadded time-based naming as the signing handler, with the
                ' extension chosen above.
                FicherosaImprimir = PathAplicacion & "ps\" & Now.Year.ToString & Now.Month.ToString & Now.Day.ToString & Now.Hour.ToString & Now.Minute.ToString & Now.Second.ToString & Now.Millisecond.ToString & extension
                EscribirLogFicheros("Preparando Fichero de salida ", FicherosaImprimir)

                Dim fs As New FileStream(FicherosaImprimir, FileMode.Create)
                Dim d As Byte()

                EscribirLogFicheros("Decodificando fichero a imprimir", "")
                ' The stream is closed before impresion runs, because the external program reads
                ' the file from disk.
                If Base64decode(Finalizado.InnerText, d) Then
                    fs.Write(d, 0, d.Length)
                    fs.Close()
                    EscribirLogFicheros("Fichero a imprimir almacenado ", FicherosaImprimir)
                    lblProgreso.Text = "Imprimiendo"
                    ' Lets the label repaint before impresion blocks the thread while it waits for
                    ' the print program.
                    Application.DoEvents()
                    impresion(FicherosaImprimir, ValorDuplex, ValorTumble)
                    lblProgreso.Text = "Finalizando Impresión"
                    Application.DoEvents()
                    ' After this, navegando shows "Conectando" and does not start oTimer on the
                    ' next navigation.
                    stadoimpresion = False

                    ''Recargamos la web para liberar los recursos del IIS
                    WebBrowser1.Url = New System.Uri(My.Settings.URLImpresion & "?idpuesto=" & My.Settings.IDPuesto & "&metodoimpresion=" & My.Settings.MetodoImpresion)

                    WebBrowser1.Visible = True

                    ' Stops the timer that navegando started while stadoimpresion was True.
                    oTimer.Stop()

                Else
                    fs.Close()
                    MsgBox("Error en la recepción del fichero a imprimir", MsgBoxStyle.Critical)
                End If
            Else

                WebBrowser1.Visible = True
                lblProgreso.Text = ""

                lblProgreso.Visible = False
            End If

        Else
            WebBrowser1.Visible = True
            lblProgreso.Text = ""

            lblProgreso.Visible = False

        End If


        '' Ahora solo tratava el mensaje.
        Try
            ' This check runs on every completion, whether or not a document was printed. Both
            ' branches reload the page, and only text other than "OK" opens verError. If
            ' lblMensaje is missing, the resulting exception is only logged.
            If mensajeError.InnerText IsNot Nothing Then
                If String.Compare(mensajeError.InnerText, "OK") = 0 Then
                    WebBrowser1.Url = New System.Uri(My.Settings.URLImpresion & "?idpuesto=" & My.Settings.IDPuesto & "&metodoimpresion=" & My.Settings.MetodoImpresion)
                    WebBrowser1.Update()
                    WebBrowser1.Visible = True
                    lblProgreso.Text = ""

                    lblProgreso.Visible = False
                Else
                    WebBrowser1.Url = New System.Uri(My.Settings.URLImpresion & "?idpuesto=" & My.Settings.IDPuesto & "&metodoimpresion=" & My.Settings.MetodoImpresion)
                    WebBrowser1.Update()
                    WebBrowser1.Visible = True
                    lblProgreso.Text = ""

                    lblProgreso.Visible = False
                    verError.txtError.Text = "Error al imprimir " & mensajeError.InnerText
                    verError.Show()
                End If
            End If
        Catch ex As Exception
            EscribirLogFicheros(ex.Message, "")
        End Try


        ' Runs after every completion, after the document and status handling, and before
        ' esperandoImprimir is cleared.
        lanzarimprimirPDF()
        esperandoImprimir = False

    End Sub

    ''' <summary>
    ''' Picks the program, the printer and the arguments, then runs the program hidden. The call
    ''' returns only after the program exits, or after 15 seconds for Acrobat. Nothing is started
    ''' when no printer name is available.
    ''' </summary>
    Public Sub impresion(ByVal ficheroSalida As String, Optional ByVal iDuplex As Integer = 0, Optional ByVal iTumble As Integer = 0)

        Dim PathPrograma As String
        Dim stImpresora As String
        Dim argumentosDispositivo As String
        Dim Parametros As String

        PathPrograma = Application.StartupPath & "\"

        Parametros = String.Empty
        stImpresora = String.Empty
        Dim WebClient As New WebClient
        Dim Proceso As New Process

        ' Duplex and duplex-with-tumble use separate Ghostscript folders that have the same
        ' executable name. Tumble alone, without duplex, has no effect.
        If iDuplex > 0 Then
            Proceso.StartInfo.FileName = PathPrograma & "gswin32c\gswin32cduplex\gswin32c.exe"
            Proceso.StartInfo.WorkingDirectory = PathPrograma & "gswin32c\gswin32cduplex\"
            If iTumble > 0 Then
                Proceso.StartInfo.FileName = PathPrograma & "gswin32c\gswin32cduplextumble\gswin32c.exe"
                Proceso.StartInfo.WorkingDirectory = PathPrograma & "gswin32c\gswin32cduplextumble\"
            End If
        Else
            Proceso.StartInfo.FileName = PathPrograma & "gswin32c\gswin32c.exe"
            Proceso.StartInfo.WorkingDirectory = PathPrograma & "gswin32c\"
        End If

        EscribirLogFicheros("Imprimir", Proceso.StartInfo.FileName)
        EscribirLogFicheros("Imprimir", Proceso.StartInfo.WorkingDirectory)

        ' An empty Impresora setting opens a printer dialog. Cancelling leaves stImpresora empty,
        ' so the whole print block below is skipped.
        If String.Compare(My.Settings.Impresora, String.Empty) = 0 Then

            Dim impresoras As New PrintDialog
            impresoras.AllowPrintToFile = False
            impresoras.AllowSelection = False
            impresoras.AllowCurrentPage = False
            impresoras.AllowSomePages = False

            If impresoras.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                stImpresora = impresoras.PrinterSettings.PrinterName
            End If
        Else
            stImpresora = My.Settings.Impresora
        End If

        If String.Compare(stImpresora, String.Empty) <> 0 Then

            ' The radio-button blocks are separate Ifs, so if more than one applied, a later block
            ' would overwrite the earlier Parametros.
            If RadioWinPr2.Checked Then
                ' The mswinpr2 device prints through the Windows driver of the printer named after
                ' "%printer%", at the bits per pixel chosen in cmbBPP.
                argumentosDispositivo = "-sDEVICE=mswinpr2 -sOutputICCProfile=default_cmyk.icc -dBitsPerPixel=" & cmbBPP.SelectedItem.ToString
                Parametros = argumentosDispositivo & " -sOutputFile=""%printer%" & stImpresora & """  -dNOPAUSE -dNoCancel -dBATCH -dSAFER -q """ & ficheroSalida & """ "
            End If

            If RadioPs2Write.Checked Then
                ' The ps2write device sends PostScript output to the named printer.
                ' -dNORANGEPAGESIZE is added only in this mode.
                argumentosDispositivo = "-sDEVICE=ps2write -sOutputICCProfile=default_cmyk.icc -dBitsPerPixel=" & cmbBPP.SelectedItem.ToString
                Parametros = argumentosDispositivo & " -sOutputFile=""%printer%" & stImpresora & """  -dNOPAUSE -dNoCancel -dBATCH -dSAFER -dNORANGEPAGESIZE -q """ & ficheroSalida & """ "
            End If

            If RadioDirecto.Checked Then
                ' Direct mode runs gsview32 from the Ghostscript folder and passes the printer
                ' name with -s.
                Proceso.StartInfo.FileName = PathPrograma & "gswin32c\gsview32.exe"
                Parametros = """" & ficheroSalida & """" & " -s" & stImpresora
            End If

            If RadioAdobe.Checked Then
                If String.Compare(txtRutaAdobe.Text, String.Empty) = 0 Then
                    'muestro mensaje indicando que no se puede imprimir porque hace falta poner la ruta del Adobe
                    MsgBox("No se puede imprimir - ruta de Adobe Acrobat no especificada en la configuración")

                Else
                    Proceso.StartInfo.FileName = txtRutaAdobe.Text
                    ' The working folder is the Acrobat path up to and including its last "\". For
                    ' example, "C:\A\acro.exe" gives "C:\A\", and a path with no "\" gives an
                    ' empty string.
                    Proceso.StartInfo.WorkingDirectory = txtRutaAdobe.Text.Substring(0, txtRutaAdobe.Text.LastIndexOf("\") + 1)

                    EscribirLogFicheros("Imprimir", Proceso.StartInfo.FileName)
                    EscribirLogFicheros("Imprimir", Proceso.StartInfo.WorkingDirectory)
                    ' Acrobat's /t switch takes the file and then the printer name.
                    Parametros = " /t """ & ficheroSalida & """ " & stImpresora
                End If
            End If

            '     "<Instalacion>\gswin32c.exe" -sDEVICE=mswinpr2 -sOutputICCProfile=default_cmyk.icc 
            '-dBitsPerPixel= <bpp de la impresora> -sOutputFile="%printer%<nombre exacto de la impresora>" 
            '-dNOPAUSE -dNoCancel –dBATCH –dSAFER -q "FichPostScript.ps")


            EscribirLogFicheros("Imprimir", Parametros)
            Try
                Proceso.StartInfo.Arguments = Parametros
                ' A working folder with "\" fails under Mono: it is given with the system's separator.
                Proceso.StartInfo.WorkingDirectory = Proceso.StartInfo.WorkingDirectory.Replace("\", IO.Path.DirectorySeparatorChar)
                Proceso.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
                Proceso.StartInfo.CreateNoWindow = True
                Proceso.Start()

                ' Both branches block the calling thread: for 15 seconds in the Acrobat case, or
                ' until the program exits in the others.
                If RadioAdobe.Checked Then
                    '' acrobat no arranca modo invisible y si esperamos se nos bloquea así que dejamos que lo intente durante 15 segundos y lo cerramos.
                    Threading.Thread.Sleep(15000)
                    Proceso.CloseMainWindow()
                Else
                    Proceso.WaitForExit()
                End If

                Proceso = Nothing

            Catch ex As Exception
                MsgBox("Impresión: " & ex.Message)
            End Try

        End If

    End Sub

    ''' <summary>
    ''' Returns True and fills binaryData only when the text decodes. On any exception, including
    ''' Nothing input, it returns False and leaves binaryData as it was, so callers must use the
    ''' array only after a True result.
    ''' </summary>
    Public Function Base64decode(ByVal base64String As String, ByRef binaryData As Byte()) As Boolean
        Try
            binaryData = Convert.FromBase64String(base64String)
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function

#Region "WebBrowser Pantalla Principal"

    ''' <summary>
    ''' Runs on every navigation, including the reloads started from DocumentoCompleto. The browser
    ''' stays hidden until the next completion shows it again.
    ''' </summary>
    Private Sub navegando(ByVal sender As Object, ByVal e As System.Windows.Forms.WebBrowserNavigatingEventArgs) Handles WebBrowser1.Navigating
        '' inicio el control del timerWEB
        TimerWEB.Start()
        ' stadoimpresion tells a plain page load apart from one that is producing a document to
        ' print. Only the latter also starts oTimer.
        If stadoimpresion = False Then
            lblProgreso.Text = "Conectando, espere.."
            lblProgreso.Visible = True
        Else
            lblProgreso.Text = "Generando, espere.."
            lblProgreso.Visible = True
            '' inicio el control del timerWEB
            oTimer.Start()
        End If
        WebBrowser1.Visible = False

    End Sub

#End Region

#Region "WebBrowser Certificados"
    ''' <summary>
    ''' Starts the watchdog that DocumentoCompletoCert stops when the certificate page has loaded.
    ''' </summary>
    Private Sub navegandoCert(ByVal sender As Object, ByVal e As System.Windows.Forms.WebBrowserNavigatingEventArgs) Handles WebBrowserCert.Navigating

        '' Activando el timer WEB 
        EscribirLogFicheros("Inicio de la recepción, información certificado", "")

        TimerWEBCert.Start()
        mostrarTextoCertificado("Conectando, espere..")

    End Sub
#End Region

End Class
