' Part of the Principal form that saves settings, lists printers, reacts to tab changes and grid
' double-clicks, and runs the tablet signature flow inside an embedded browser. Almost every
' settings control raises activarboton, which calls guardarconfig unless cargandoConfiguracion is
' set. guardarconfig writes each value to My.Settings and then copies it into the appSettings of
' the executable's .config file. When the signature page finishes loading,
' DocumentoCompletoFirmaWacom reads page elements, decodes their Base64 text into files, and runs
' Wintab.exe through lanzarFirmaWacom, waiting for it to exit. It then sends the result and clicks
' the page's search button, which loads the page again. auxWacomURL, PathAplicacion and the
' BloqueoFirmaWacom lock are shared with the rest of the form.
Imports System.Configuration
Imports System.Windows.Forms
Imports System.IO
Imports System.Diagnostics
Imports XCrypt
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Imports System.Net
Imports System.Runtime.InteropServices
Imports System.Drawing.Printing

Partial Public Class Principal
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Appends to RenmeVex.log in the startup folder. Any error is swallowed, so logging never stops the caller.
    ''' </summary>
    Private Sub EscribirLogFicheros(ByVal nombreFichero As String, ByVal sSentido As String)
        ' Each call opens the log in append mode and closes it again, so no handle stays open
        ' between calls. A line is the timestamp, one space, sSentido, two spaces, then
        ' nombreFichero. Most calls in this file pass the message as nombreFichero and an empty
        ' sSentido.
        Try
            Dim fs_Log As StreamWriter
            ' PathAplicacion is joined to the file name with no separator added, so it must
            ' already end with one.
            fs_Log = New StreamWriter(PathAplicacion & "RenmeVex.log", True)
            fs_Log.WriteLine(Now().ToString("yyyy/MM/dd-HH:mm:ss") + " " + sSentido + "  " + nombreFichero)
            fs_Log.Flush()
            fs_Log.Close()
        Catch
        End Try
    End Sub


    ''' <summary>
    ''' The menu entry runs the same handler as the button and passes on the same sender and
    ''' arguments.
    ''' </summary>
    Private Sub LimpiarToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LimpiarToolStripMenuItem.Click
        butLimpiar_Click(sender, e)
    End Sub

    Private Sub ReenviarPendientesToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ReenviarPendientesToolStripMenuItem.Click
        butReenviar_Click(sender, e)
    End Sub

    ''' <summary>
    ''' Stores every setting in two places: the user settings through My.Settings.Save, then the
    ''' appSettings of the executable's own .config file. Because activarboton calls it on nearly
    ''' every edit, it runs once per keystroke or click.
    ''' </summary>
    Private Sub guardarconfig()
        Dim Config As Configuration = ConfigurationManager.OpenExeConfiguration(Application.ExecutablePath)

        ' The pen director is reconfigured, and the user told to restart it, only when the listen
        ' path really changed and names an existing directory.
        If Directory.Exists(txtRutaEscucha.Text) AndAlso String.Compare(My.Settings.RutaEscucha, txtRutaEscucha.Text) <> 0 Then
            My.Settings.RutaEscucha = txtRutaEscucha.Text
            configurarPenDirector()
            MessageBox.Show("Se ha cambiado la configuración del penDirector, por favor reinícielo")
        End If
        ' FileSystemWatcher.Path needs an existing directory, so it is only set when the listen
        ' path box holds one.
        If Directory.Exists(txtRutaEscucha.Text) Then FSWSplit.Path = txtRutaEscucha.Text.Replace("\", IO.Path.DirectorySeparatorChar)
        My.Settings.URL = txtUrlEnvio.Text
        My.Settings.IDPuesto = txtIDPuesto.Text
        My.Settings.URLImpresion = txtURLImpresion.Text
        My.Settings.Impresora = cmbImpresora.Text.ToString
        My.Settings.URLWacom = txtURLWacom.Text
        ' auxWacomURL takes the box text at once, so the signature flow uses the new address
        ' without reloading settings. DocumentoCompletoFirmaWacom later replaces it with page
        ' addresses built from My.Settings.URLWacom.
        auxWacomURL = txtURLWacom.Text
        ' An empty box is stored as 0. Any other text is converted implicitly to the setting's
        ' type, and this step has no fallback, unlike limpiar below.
        If String.Compare(txtReintentos.Text, String.Empty) = 0 Then
            My.Settings.Reintentos = 0
        Else
            My.Settings.Reintentos = txtReintentos.Text
        End If
        My.Settings.bookscopiado = txtBooks.Text
        ' CInt rounds numeric text, so "12.7" becomes 13. Empty, non-numeric or overflowing text
        ' falls back to 1000. Writing 1000 back into txtLimpiar raises its TextChanged, and
        ' activarboton handles that event, so guardarconfig runs again inside this call unless
        ' cargandoConfiguracion is set.
        Try
            My.Settings.limpiar = CInt(txtLimpiar.Text)
        Catch ex As Exception
            My.Settings.limpiar = 1000
            txtLimpiar.Text = 1000
        End Try

        ' The four radio buttons map to 0 to 3 in the order shown. If none is checked, the earlier
        ' value stays.
        If RadioDirecto.Checked Then My.Settings.MetodoImpresion = 0
        If RadioWinPr2.Checked Then My.Settings.MetodoImpresion = 1
        If RadioPs2Write.Checked Then My.Settings.MetodoImpresion = 2
        If RadioAdobe.Checked Then My.Settings.MetodoImpresion = 3

        ' Check boxes are stored as the integers 1 or 0, not as Booleans, both here and in the
        ' appSettings copy below.
        If chkConfiguracion.Checked Then
            My.Settings.verConfiguracion = 1
        Else
            My.Settings.verConfiguracion = 0
        End If

        If chkCertificado.Checked Then
            My.Settings.verCertificado = 1
        Else
            My.Settings.verCertificado = 0
        End If

        If chkImprimir.Checked Then
            My.Settings.verImprimir = 1
        Else
            My.Settings.verImprimir = 0
        End If

        If chkFirmaWacom.Checked Then
            My.Settings.verFirmaWacom = 1
        Else
            My.Settings.verFirmaWacom = 0
        End If

        If chkPenStrokes.Checked Then
            My.Settings.penStrokes = 1
        Else
            My.Settings.penStrokes = 0
        End If
        If chkap701c.Checked Then
            My.Settings.ap701c = 1
        Else
            My.Settings.ap701c = 0
        End If
        If chkIniciarMinimizado.Checked Then My.Settings.IniciarMinimizado = 1 Else My.Settings.IniciarMinimizado = 0
        If chkMultiinstancia.Checked Then My.Settings.Multiinstancia = 1 Else My.Settings.Multiinstancia = 0

        My.Settings.URLProxy = txtUrlProxy.Text
        My.Settings.UsuarioProxy = txtUsuarioProxy.Text
        My.Settings.PasswordProxy = txtPasswordProxy.Text
        ' An item must be selected in cmbBPP. If none is, SelectedItem is Nothing, ToString
        ' throws, and neither store is saved.
        My.Settings.BPP = cmbBPP.SelectedItem.ToString


        My.Settings.RutaAdobe = txtRutaAdobe.Text

        ' My.Settings is saved first so the copies below take the final values, including settings
        ' that have no control here.
        My.Settings.Save()

        ' Each key is removed before it is added again, so it ends up holding only the current
        ' value and not one merged with the old entry. TiempoAlmacen and configurarPenDirector
        ' have no control in this method; they are copied with whatever My.Settings already holds.
        Config.AppSettings.Settings.Remove("TiempoAlmacen")
        Config.AppSettings.Settings.Add("TiempoAlmacen", My.Settings.TiempoAlmacen)


        Config.AppSettings.Settings.Remove("Impresora")
        Config.AppSettings.Settings.Add("Impresora", My.Settings.Impresora)

        Config.AppSettings.Settings.Remove("IDPuesto")
        Config.AppSettings.Settings.Add("IDPuesto", My.Settings.IDPuesto)

        Config.AppSettings.Settings.Remove("IDPuesto")
        Config.AppSettings.Settings.Add("IDPuesto", My.Settings.IDPuesto)

        Config.AppSettings.Settings.Remove("MetodoImpresion")
        Config.AppSettings.Settings.Add("MetodoImpresion", My.Settings.MetodoImpresion)

        Config.AppSettings.Settings.Remove("verConfiguracion")
        Config.AppSettings.Settings.Add("verConfiguracion", My.Settings.verConfiguracion)

        Config.AppSettings.Settings.Remove("verCertificado")
        Config.AppSettings.Settings.Add("verCertificado", My.Settings.verCertificado)

        Config.AppSettings.Settings.Remove("RutaEscucha")
        Config.AppSettings.Settings.Add("RutaEscucha", My.Settings.RutaEscucha)

        Config.AppSettings.Settings.Remove("Reintentos")
        Config.AppSettings.Settings.Add("Reintentos", My.Settings.Reintentos)

        Config.AppSettings.Settings.Remove("bookscopiado")
        Config.AppSettings.Settings.Add("bookscopiado", My.Settings.bookscopiado)

        Config.AppSettings.Settings.Remove("URL")
        Config.AppSettings.Settings.Add("URL", My.Settings.URL)

        Config.AppSettings.Settings.Remove("URLImpresion")
        Config.AppSettings.Settings.Add("URLImpresion", My.Settings.URLImpresion)

        Config.AppSettings.Settings.Remove("verImprimir")
        Config.AppSettings.Settings.Add("verImprimir", My.Settings.verImprimir)

        Config.AppSettings.Settings.Remove("verFirmaWacom")
        Config.AppSettings.Settings.Add("verFirmaWacom", My.Settings.verFirmaWacom)

        Config.AppSettings.Settings.Remove("configurarPenDirector")
        Config.AppSettings.Settings.Add("configurarPenDirector", My.Settings.configurarPenDirector)

        Config.AppSettings.Settings.Remove("limpiar")
        Config.AppSettings.Settings.Add("limpiar", My.Settings.limpiar)

        Config.AppSettings.Settings.Remove("penStrokes")
        Config.AppSettings.Settings.Add("penStrokes", My.Settings.penStrokes)

        Config.AppSettings.Settings.Remove("ap701c")
        Config.AppSettings.Settings.Add("ap701c", My.Settings.ap701c)

        Config.AppSettings.Settings.Remove("URLProxy")
        Config.AppSettings.Settings.Add("URLProxy", My.Settings.URLProxy)

        Config.AppSettings.Settings.Remove("UsuarioProxy")
        Config.AppSettings.Settings.Add("UsuarioProxy", My.Settings.UsuarioProxy)

        Config.AppSettings.Settings.Remove("PasswordProxy")
        Config.AppSettings.Settings.Add("PasswordProxy", My.Settings.PasswordProxy)

        Config.AppSettings.Settings.Remove("BPP")
        Config.AppSettings.Settings.Add("BPP", My.Settings.BPP)

        Config.AppSettings.Settings.Remove("IniciarMinimizado")
        Config.AppSettings.Settings.Add("IniciarMinimizado", My.Settings.IniciarMinimizado)

        Config.AppSettings.Settings.Remove("Multiinstancia")
        Config.AppSettings.Settings.Add("Multiinstancia", My.Settings.Multiinstancia)

        Config.AppSettings.Settings.Remove("RutaAdobe")
        Config.AppSettings.Settings.Add("RutaAdobe", My.Settings.RutaAdobe)

        ' Modified mode writes only what changed in the loaded configuration back to the
        ' executable's .config file.
        Config.Save(ConfigurationSaveMode.Modified)
    End Sub

    ''' <summary>
    ''' Adds every installed printer and selects the one whose name exactly matches the saved
    ''' Impresora, case included. With printers A, B, C and saved "B", elegida is 1. With no match,
    ''' index 0 is chosen. With no printers, nothing is selected.
    ''' </summary>
    Private Sub cargarImpresoras()
        Dim Impresora As String
        Dim i As Integer = 0
        Dim elegida As Integer = 0
        For Each Impresora In System.Drawing.Printing.PrinterSettings.InstalledPrinters
            cmbImpresora.Items.Add(Impresora)
            If String.Compare(My.Settings.Impresora, Impresora) = 0 Then elegida = i
            i = i + 1
        Next
        ' Setting SelectedIndex raises cmbImpresora.TextChanged, which leads to activarboton. The
        ' caller must set cargandoConfiguracion first, or this saves the configuration again.
        If i > 0 Then cmbImpresora.SelectedIndex = elegida
    End Sub

    Private Sub activarboton(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
        RadioDirecto.Click, RadioWinPr2.Click, chkConfiguracion.Click, chkFirmaWacom.Click, RadioAdobe.Click, _
        chkImprimir.Click, RadioPs2Write.Click, txtBooks.TextChanged, txtIDPuesto.TextChanged, _
        txtLimpiar.TextChanged, txtPasswordProxy.TextChanged, txtReintentos.TextChanged, txtRutaAdobe.TextChanged, txtRutaEscucha.TextChanged, _
        txtURLImpresion.TextChanged, txtURLWacom.TextChanged, txtUrlEnvio.TextChanged, txtUrlProxy.TextChanged, txtUsuarioProxy.TextChanged, _
        chkCertificado.Click, cmbBPP.TextChanged, chkIniciarMinimizado.Click, chkap701c.Click, chkPenStrokes.Click, _
        chkMultiinstancia.Click, cmbImpresora.TextChanged
        ' cargandoConfiguracion separates filling the controls from saved settings, which must not
        ' save, from edits made by the user, which save at once.
        If cargandoConfiguracion = False Then guardarconfig()
    End Sub

    Private Sub butReenviar_Click(ByVal sender As Object, ByVal e As EventArgs) Handles butReenviar.Click
        ' The grid and the status label are cleared before failed items are sent again.
        BorrarDT()
        BorrarToolStripStatusLabel1()
        ReenviarPgcsFallidos()
    End Sub

    Private Sub butLimpiar_Click(ByVal sender As Object, ByVal e As EventArgs) Handles butLimpiar.Click
        ' Only the "pgcOK" group is removed, with the default second argument of BorrarPGCsViejos.
        ' The pending "pgcKO" items are left for butBorrarEnviosPendientes.
        BorrarPGCsViejos("pgcOK")
        BorrarDT()
        BorrarToolStripStatusLabel1()
    End Sub

    Private Sub butBorrarEnviosPendientes_Click(ByVal sender As Object, ByVal e As EventArgs) Handles butBorrarEnviosPendientes.Click
        ' MessageBox.Show returns a DialogResult, and it is compared with MsgBoxResult.Yes. Both
        ' enums use 6 for Yes, so the comparison holds through the Integer variable.
        Dim respuesta As Integer = MessageBox.Show("¿Desea borrar los ficheros pendientes?", "Limpiar", MessageBoxButtons.YesNo)
        If respuesta = MsgBoxResult.Yes Then
            ' Both deletions are passed 0, where butLimpiar uses the default. butLimpiar is then
            ' reused to remove the "pgcOK" items and clear the view.
            BorrarPDFsViejos(0)
            BorrarPGCsViejos("pgcKO", 0)
            butLimpiar_Click(sender, e)
        End If
    End Sub

    ''' <summary>
    ''' Although named for content clicks, this handles CellDoubleClick. RowIndex -1 is the header
    ''' row and is ignored.
    ''' </summary>
    Private Sub dgv_CellContentClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgv.CellDoubleClick
        If e.RowIndex <> -1 Then
            ' The response is lowercased, so the "http" search ignores case and any link opened is
            ' in lowercase form.
            Dim respuestaOK As String = dgv.Rows(e.RowIndex).Cells("RespuestaCompleta").Value.ToLower
            ' Only the text before the first CRLF is searched for a link. A response without a
            ' CRLF is searched whole.
            If respuestaOK.IndexOf(Chr(13) & Chr(10)) >= 0 Then respuestaOK = respuestaOK.Substring(0, respuestaOK.IndexOf(Chr(13) & Chr(10)))
            Dim enlace As Uri = Nothing
            If respuestaOK.Contains("http") AndAlso _
                Uri.TryCreate(respuestaOK.Substring(respuestaOK.IndexOf("http")), UriKind.Absolute, enlace) AndAlso _
                (enlace.Scheme = Uri.UriSchemeHttp OrElse enlace.Scheme = Uri.UriSchemeHttps) Then
                Process.Start(enlace.AbsoluteUri)
            Else
                ' The error window gets the original cell value, neither lowercased nor cut at the
                ' first line break.
                verError.txtError.Text = dgv.Rows(e.RowIndex).Cells("RespuestaCompleta").Value
                verError.Show()
            End If
        End If
    End Sub

    Private Sub cargarWeb(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TabControlEventArgs) Handles Pestañas.Selected
        ' The box text only decides whether to load: it must start with "http". The address itself
        ' is built from the saved URLImpresion, IDPuesto and MetodoImpresion. Loading stops oTimer
        ' and clears stadoimpresion, and any exception while building the URI shows a message
        ' instead.
        If String.Compare(e.TabPage.Name, "TabImpresion") = 0 Then
            If txtURLImpresion.Text.StartsWith("http") Then
                Try
                    WebBrowser1.Url = New Uri(My.Settings.URLImpresion + "?idpuesto=" + My.Settings.IDPuesto + "&metodoimpresion=" + My.Settings.MetodoImpresion)
                    oTimer.Stop()
                    WebBrowser1.Update()
                    stadoimpresion = False
                Catch ex As Exception
                    mostrarTextoWEB("No se ha podido cargar la página de, configúrela correctamente")
                End Try

            Else
                ' An empty address and a non-http address show different messages. Only in the
                ' non-http case is the browser stopped first.
                If String.Compare(txtURLImpresion.Text, String.Empty) = 0 Then
                    mostrarTextoWEB("No se ha podido cargar la página de impresión, configúrela correctamente")
                Else
                    WebBrowser1.Stop()
                    mostrarTextoWEB("Se ha configurado genps como generador de trama. No podrá acceder a esta pantalla hasta que no configure una URL")
                End If
            End If
        End If
        If String.Compare(e.TabPage.Name, "TabCertificado") = 0 Then
            lblProgresoCert.Visible = False
            btnCerrarCert.Visible = False
            ' cadenaCert is checked right after obtenerCertificados, so that call is expected to
            ' fill it. If it stays empty, the no-certificates text is shown.
            obtenerCertificados()
            If String.Compare(cadenaCert, String.Empty) = 0 Then
                mostrarTextoCertificado("No existen certificados instalados en este equipo")
            End If

        End If
        ' Opening the signature tab only resets its progress label and close button; the page
        ' loads elsewhere.
        If String.Compare(e.TabPage.Name, "TabFirmaWacom") = 0 Then
            lblProgresoFirmaWacom.Visible = False
            btnCerrarFirmaWacom.Visible = False
        End If
    End Sub

    Private Sub Window_Error(ByVal sender As Object, ByVal e As HtmlElementErrorEventArgs)
        ' Marking script errors as handled stops the browser from showing its own script-error
        ' dialog for the page.
        e.Handled = True
    End Sub

    Private Sub DocumentoCompletoFirmaWacom(ByVal sender As System.Object, ByVal e As System.Windows.Forms.WebBrowserDocumentCompletedEventArgs) Handles WebBrowserFirmaWacom.DocumentCompleted
        ' A handler is attached to each document that finishes loading, because every navigation
        ' gives a new Document.Window.
        AddHandler CType(sender, WebBrowser).Document.Window.Error, AddressOf Window_Error

        Dim elementoLogin As HtmlElement
        Dim elementoLogin2 As HtmlElement
        Dim elementoBtnBuscar As HtmlElement
        Dim elementoPdf As HtmlElement
        Dim elementoWacom As HtmlElement

        Dim ficherosfirmarwecom() As String
        Dim cuantos As Integer

        Dim i As HtmlDocument

        Dim archivo As String
        Dim pdf As Byte()
        Dim wacom As Byte()

        ' The lock is shared with other code that uses BloqueoFirmaWacom. SyncLock can be
        ' re-entered by the same thread, so the DoEvents call below may run a nested
        ' DocumentCompleted inside it. Once a page has arrived, TimerWEBFirmaWacom is stopped and
        ' its counter reset.
        SyncLock BloqueoFirmaWacom
            i = WebBrowserFirmaWacom.Document
            TimerWEBFirmaWacom.Stop()
            contadorWEBFirmaWacom = 0
            btnCerrarFirmaWacom.Visible = True
            EscribirLogFicheros("Dentro de DocumentoCompletoFirmaWacom ", "")
            elementoLogin = WebBrowserFirmaWacom.Document.GetElementById("Maincontent_lblLogin")
            elementoLogin2 = WebBrowserFirmaWacom.Document.GetElementById("Maincontent_lblLogin2")
            ' When both login labels exist, Maincontent_lblLogin2 wins.
            If Not elementoLogin2 Is Nothing Then elementoLogin = elementoLogin2

            elementoWacom = WebBrowserFirmaWacom.Document.GetElementById("Maincontent_lblFicheroWacom")

            elementoPdf = WebBrowserFirmaWacom.Document.GetElementById("Maincontent_lblFicheroPdf")
            elementoBtnBuscar = WebBrowserFirmaWacom.Document.GetElementById("Maincontent_btnBuscar")
            cuantos = 0
            ' There are four outcomes. If no login element exists, "No se ha podido acceder" is
            ' shown. If its text is Nothing, nothing happens. If the text is anything other than
            ' exactly "OK", that text is shown as an error. If it is "OK", the files are
            ' processed.
            If Not elementoLogin Is Nothing Then
                If Not elementoLogin.InnerText Is Nothing Then
                    'Si el valor del login es ok, es que se ha logado correctamente
                    If String.Compare(elementoLogin.InnerText, "OK") = 0 Then
                        lblProgresoFirmaWacom.Visible = False
                        WebBrowserFirmaWacom.Visible = True


                        'Si existe el elemento wacom
                        If Not elementoWacom Is Nothing AndAlso (elementoPdf Is Nothing OrElse elementoPdf.InnerText Is Nothing) Then

                            If Not elementoWacom.InnerText Is Nothing Then
                                ' The split is used only to log how many parts there are. The
                                ' whole text, separators included, is decoded as one Base64
                                ' string, so "a;b" logs 2 but decodes "a;b".
                                ficherosfirmarwecom = elementoWacom.InnerText().Split(";")
                                EscribirLogFicheros("Ficheros a recibir " & ficherosfirmarwecom.Count, "")
                                archivo = elementoWacom.InnerText

                                'Si se ha configurado url de enviar wacom en el fichero de configuración, la  utilizo 
                                If String.Compare(My.Settings.URLWacom, String.Empty) <> 0 Then
                                    auxWacomURL = My.Settings.URLWacom.Substring(0, My.Settings.URLWacom.LastIndexOf("/")) + "/enviarwacom.aspx"
                                End If

                                ' The name joins the current time's parts without zero padding.
                                ' The tmp folder must already exist, because FileStream does not
                                ' create folders.
                                Dim nombreficherowacom As String = PathAplicacion & "tmp\" & Now.Year.ToString & Now.Month.ToString & Now.Day.ToString & Now.Hour.ToString & Now.Minute.ToString() & Now.Second.ToString() & Now.Millisecond.ToString() & ".wacom"
                                Dim DestFile As FileStream = _
                                    New FileStream(nombreficherowacom, FileMode.Create)
                                ' The file is created before decoding, so a failed decode leaves
                                ' it empty.
                                If Base64decode(archivo, wacom) Then
                                    DestFile.Write(wacom, 0, wacom.Length)
                                    EscribirLogFicheros("Fichero a firmar almacenado ", nombreficherowacom)
                                End If
                                DestFile.Close()
                            End If
                        End If
                        If Not elementoWacom Is Nothing And Not elementoPdf Is Nothing Then

                            If Not elementoWacom.InnerText Is Nothing And Not elementoPdf.InnerText Is Nothing Then
                                ' A single stem without an extension serves both the .wacom and
                                ' the .pdf file, so the pair can be matched. The ps folder must
                                ' already exist.
                                Dim nombre As String = PathAplicacion & "ps\" & Now.Year.ToString & Now.Month.ToString & Now.Day.ToString & Now.Hour.ToString & Now.Minute.ToString() & Now.Second.ToString() & Now.Millisecond.ToString()

                                Dim DestFile As FileStream = _
                                    New FileStream(nombre & ".wacom", FileMode.Create)
                                If Base64decode(elementoWacom.InnerText, wacom) Then
                                    DestFile.Write(wacom, 0, wacom.Length)
                                    EscribirLogFicheros("Fichero a firmar almacenado ", nombre & ".wacom")
                                End If
                                DestFile.Close()
                                DestFile = New FileStream(nombre & ".pdf", FileMode.Create)
                                If Base64decode(elementoPdf.InnerText, pdf) Then
                                    DestFile.Write(pdf, 0, pdf.Length)
                                    EscribirLogFicheros("Fichero a firmar almacenado ", nombre & ".pdf")
                                End If
                                DestFile.Close()

                                ' After Wintab.exe exits, the mouse pointer is moved to the form's
                                ' top-left corner as saved here.
                                Dim p1 As Point = Me.Location
                                mostrarTextoFirmaWacom("Recogiendo firma")
                                ' This blocks the UI thread until Wintab.exe exits, and the lock
                                ' is still held.
                                lanzarFirmaWacom(nombre & ".pdf")

                                System.Windows.Forms.Cursor.Position = p1
                                Try
                                    ' An existing wintab\wacom.txt is taken as proof that a
                                    ' signature was captured. Without it nothing is sent and the
                                    ' PDF is kept; only auxWacomURL is reset below.
                                    If System.IO.File.Exists(PathAplicacion & "wintab\wacom.txt") Then
                                        Try
                                            System.IO.File.Delete(nombre & ".pdf")
                                        Catch ex As Exception
                                            EscribirLogFicheros("No se ha podido borrar fichero ", nombre & ".pdf")
                                        End Try

                                        ' crearFicheroWacom combines the stored .wacom file with
                                        ' the captured wacom.txt into a .twacom file, whose path
                                        ' is sent.
                                        Dim ficheroFirmaWacom As String = crearFicheroWacom(nombre & ".wacom", PathAplicacion & "wintab\wacom.txt")

                                        'Si se ha configurado url de enviar wacom en el fichero de configuración, la  utilizo 
                                        If String.Compare(My.Settings.URLWacom, String.Empty) <> 0 Then auxWacomURL = My.Settings.URLWacom.Substring(0, My.Settings.URLWacom.LastIndexOf("/")) + "/enviarwacomtablet.aspx"
                                        mostrarTextoFirmaWacom("Enviando")
                                        ' enviarWacom sends the .twacom file to whatever
                                        ' auxWacomURL holds at that moment, which the line above
                                        ' points at enviarwacomtablet.aspx.
                                        If enviarWacom(ficheroFirmaWacom) Then
                                            MsgBox("Firma Enviada", MsgBoxStyle.Information)
                                        Else
                                            MsgBox("Error al enviar firma", MsgBoxStyle.Critical)
                                        End If
                                    End If
                                    ' auxWacomURL is set back to enviarwacom.aspx after each
                                    ' attempt, so later sends use that page again.
                                    If String.Compare(My.Settings.URLWacom, String.Empty) <> 0 Then auxWacomURL = My.Settings.URLWacom.Substring(0, My.Settings.URLWacom.LastIndexOf("/")) + "/enviarwacom.aspx"
                                Catch ex As Exception
                                    ' The exception text goes in the sSentido slot with an empty
                                    ' file name, so the log line ends in two spaces.
                                    EscribirLogFicheros("", ex.Message.ToString)
                                End Try
                                ' The button is looked up again in the current document, not taken
                                ' from elementoBtnBuscar. The click starts a new load, which
                                ' raises DocumentCompleted again, so the next content the page
                                ' gives is handled the same way.
                                WebBrowserFirmaWacom.Document.GetElementById("Maincontent_btnBuscar").InvokeMember("click")
                                WebBrowserFirmaWacom.Visible = True
                                lblProgresoFirmaWacom.Visible = False
                                Application.DoEvents()

                            End If

                        End If
                    Else
                        MsgBox(elementoLogin.InnerText, MsgBoxStyle.Critical)
                        lblProgresoFirmaWacom.Visible = False
                    End If

                End If
            Else
                MsgBox("No se ha podido acceder", MsgBoxStyle.Critical)
                lblProgresoFirmaWacom.Visible = False
            End If
        End SyncLock
    End Sub

    Private Sub lanzarFirmaWacom(fichero As String)
        ' This local shadows the form-level PathAplicacion and is always the startup folder
        ' followed by "\".
        Dim PathAplicacion As String = Application.StartupPath & "\"
        Dim wintabPath As String
        Dim mensajeError As String
        Dim mensaje As String
        wintabPath = String.Empty
        mensajeError = String.Empty
        Dim Descargar As New WebClient
        Dim Lanzar As Process
        ' Lanzar la instacia con el fichero a firmar
        Lanzar = New Process
        Lanzar.StartInfo.FileName = PathAplicacion + "wintab\Wintab.exe"
        ' A working folder ending in "\" fails under Mono: the folder is joined without it.
        Lanzar.StartInfo.WorkingDirectory = IO.Path.Combine(PathAplicacion, "wintab")
        ' The path is wrapped in quotes so that a path with spaces reaches Wintab.exe as a single
        ' argument.
        Lanzar.StartInfo.Arguments = """" + fichero + """"
        Lanzar.Start()
        'esperamos a que acabe
        Lanzar.WaitForExit()
        Lanzar.Dispose()
        Descargar.Dispose()
    End Sub

End Class
