' Runs the main form's startup. It trims the two log files, copies appSettings values into
' My.Settings, and stops a second copy unless several are allowed. It then fills the controls,
' hides tabs, prepares the working folders and file watchers, adds the tray icon and loads the
' sending history into the grid. Optionally it rewrites the pen tool's XML and starts the external
' stroke reader. The order matters: settings must be read before the instance check, before the
' folder normalisation and before the watchers take their paths. With Option Compare Text, the VB
' string comparisons here ignore case.
Option Compare Text

Imports System.IO
Imports System.IO.Directory
Imports System.ComponentModel

Partial Public Class Principal
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs once when the form loads. Steps that fail either log and go on, show a message and go
    ''' on, or stop the process with End (the instance check, missing watcher folders, an
    ''' uncreatable PADs folder).
    ''' </summary>
    Private Sub Principal_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        PathAplicacion = Application.StartupPath & "\"
        Dim config As System.Configuration.Configuration
        Dim procesosHD As Process()

        'Vaciamos el log si ocupa mas de 5Mb

        Try


            ' FileInfo.Length throws when the file is missing, and the empty catch covers that. A
            ' log larger than 5 * 1024 * 1024 = 5,242,880 bytes is deleted, not truncated.
            Dim logRenmeVex As New System.IO.FileInfo(PathAplicacion & "RenmeVex.log")
            If logRenmeVex.Length > 5 * 1024 * 1024 Then
                File.Delete(PathAplicacion & "RenmeVex.log")
            End If
        Catch
        End Try
        Try
            Dim logGetStrokes As New System.IO.FileInfo(PathAplicacion & "GetStrokes.log")
            If logGetStrokes.Length > 5 * 1024 * 1024 Then
                File.Delete(PathAplicacion & "GetStrokes.log")
            End If
        Catch
        End Try

        EscribirLogFicheros("Programa arrancado", "Informacion")
        btnSeleccionarPDF.AllowDrop = True
        'http://msdn.microsoft.com/en-US/library/system.appdomain.processexit.aspx
        procesosHD = System.Diagnostics.Process.GetProcessesByName(Application.ProductName.ToString)
        EscribirLogFicheros("Recuperando procesos", "Informacion")
        '---Cargamos configuraciones de la seccion appSettings del app.config

        Me.cargandoConfiguracion = True
        PathAplicacion = Application.StartupPath & "\"
        EscribirLogFicheros("Path aplicación", PathAplicacion)

        ' Reads the configuration file next to the running executable, so edits made there after a
        ' build are picked up on the next start.
        config = System.Configuration.ConfigurationManager.OpenExeConfiguration(Application.ExecutablePath)
        EscribirLogFicheros("Config", config.FilePath)
        ' Each key is read on its own, so a missing key (Item returns Nothing) or an
        ' unconvertible value keeps only that setting at its previous My.Settings value,
        ' and a log line records the key.
        Try
            My.Settings.TiempoAlmacen = LeerAjuste(config, "TiempoAlmacen", My.Settings.TiempoAlmacen)
            My.Settings.Impresora = LeerAjuste(config, "Impresora", My.Settings.Impresora)
            My.Settings.IDPuesto = LeerAjuste(config, "IDPuesto", My.Settings.IDPuesto)

            My.Settings.MetodoImpresion = LeerAjuste(config, "MetodoImpresion", My.Settings.MetodoImpresion)
            My.Settings.verConfiguracion = LeerAjuste(config, "verConfiguracion", My.Settings.verConfiguracion)
            My.Settings.verCertificado = LeerAjuste(config, "verCertificado", My.Settings.verCertificado)
            My.Settings.RutaEscucha = LeerAjuste(config, "RutaEscucha", My.Settings.RutaEscucha)
            My.Settings.Reintentos = LeerAjuste(config, "Reintentos", My.Settings.Reintentos)
            My.Settings.bookscopiado = LeerAjuste(config, "bookscopiado", My.Settings.bookscopiado)
            My.Settings.URL = LeerAjuste(config, "URL", My.Settings.URL)
            My.Settings.URLImpresion = LeerAjuste(config, "URLImpresion", My.Settings.URLImpresion)
            My.Settings.URLWacom = LeerAjuste(config, "URLWacom", My.Settings.URLWacom)

            My.Settings.verImprimir = LeerAjuste(config, "verImprimir", My.Settings.verImprimir)
            My.Settings.verFirmaWacom = LeerAjuste(config, "verFirmaWacom", My.Settings.verFirmaWacom)
            My.Settings.configurarPenDirector = LeerAjuste(config, "configurarPenDirector", My.Settings.configurarPenDirector)
            My.Settings.limpiar = LeerAjuste(config, "limpiar", My.Settings.limpiar)
            My.Settings.penStrokes = LeerAjuste(config, "penStrokes", My.Settings.penStrokes)


            My.Settings.ap701c = LeerAjuste(config, "ap701c", My.Settings.ap701c)
            My.Settings.URLProxy = LeerAjuste(config, "URLProxy", My.Settings.URLProxy)
            My.Settings.UsuarioProxy = LeerAjuste(config, "UsuarioProxy", My.Settings.UsuarioProxy)
            My.Settings.PasswordProxy = LeerAjuste(config, "PasswordProxy", My.Settings.PasswordProxy)

            My.Settings.BPP = LeerAjuste(config, "BPP", My.Settings.BPP)
            My.Settings.IniciarMinimizado = LeerAjuste(config, "IniciarMinimizado", My.Settings.IniciarMinimizado)
            My.Settings.Multiinstancia = LeerAjuste(config, "Multiinstancia", My.Settings.Multiinstancia)

            My.Settings.RutaAdobe = LeerAjuste(config, "RutaAdobe", My.Settings.RutaAdobe)
        Catch ex As Exception
            EscribirLogFicheros("Error al cargar configuración", "")
        End Try

        ' GetProcessesByName counts this process too when its name equals ProductName, so more
        ' than one match means another copy is running. Under Mono every process is named
        ' "mono-sgen", so a lock on RenmeVex.lock, held for the run, also tells that another copy of
        ' this folder is running. End stops the process at once, without closing events.
        Dim otraCopia As Boolean = procesosHD.Length > 1
        Try
            bloqueoInstancia = New FileStream(PathAplicacion & "RenmeVex.lock", FileMode.OpenOrCreate, FileAccess.ReadWrite, FileShare.ReadWrite)
            bloqueoInstancia.Lock(0, 1)
        Catch ex As IOException
            otraCopia = True
        End Try
        ' Multiinstancia = 0 forbids a second copy. With any other value both copies keep running,
        ' and with 1 the title shows the folder so copies can be told apart.
        If otraCopia And My.Settings.Multiinstancia = 0 Then
            MessageBox.Show("RenmeVex ya se está ejecutando. Haga doble clic en el icono de notificación")
            End
        End If

        If My.Settings.Multiinstancia = 1 Then
            Text = "RenmeVex " + PathAplicacion
        End If

        ' An empty listening folder falls back to tmp\ under the startup folder. Any other value
        ' gets a trailing "\", so "C:\datos" becomes "C:\datos\" and later concatenations form
        ' valid paths.
        If String.Compare(My.Settings.RutaEscucha, String.Empty) = 0 Then
            My.Settings.RutaEscucha = PathAplicacion + "tmp\"
        Else
            If My.Settings.RutaEscucha(My.Settings.RutaEscucha.Length - 1) <> "\" Then
                My.Settings.RutaEscucha = My.Settings.RutaEscucha & "\"
            End If
        End If

        EscribirLogFicheros("Cargar configuración", "")
        Me.txtRutaEscucha.Text = My.Settings.RutaEscucha
        Me.txtUrlEnvio.Text = My.Settings.URL
        'Wacom
        Me.txtURLWacom.Text = My.Settings.URLWacom
        If String.Compare(My.Settings.URLWacom, String.Empty) <> 0 Then
            ' Keeps everything up to the last "/" of the configured address and appends the fixed
            ' page name, so "a/b/firma.aspx" gives "a/b/enviarwacom.aspx".
            Me.auxWacomURL = My.Settings.URLWacom.Substring(0, My.Settings.URLWacom.LastIndexOf("/")) + "/enviarwacom.aspx"
        End If
        Me.txtURLImpresion.Text = My.Settings.URLImpresion
        Me.txtIDPuesto.Text = My.Settings.IDPuesto
        Me.txtReintentos.Text = My.Settings.Reintentos
        Me.txtBooks.Text = My.Settings.bookscopiado
        Me.txtLimpiar.Text = My.Settings.limpiar
        Me.txtRutaAdobe.Text = My.Settings.RutaAdobe

        '----Cargar los valores en los comboBox y los checks-----
        cmbBPP.DropDownStyle = ComboBoxStyle.DropDownList
        ' cargarImpresoras fills the printer list while cargandoConfiguracion is still True.
        cargarImpresoras()

        ' An empty station ID defaults to the machine name, and the text box is refreshed to show
        ' it.
        If String.Compare(My.Settings.IDPuesto, String.Empty) = 0 Then
            My.Settings.IDPuesto = Environment.MachineName
            txtIDPuesto.Text = My.Settings.IDPuesto
        End If


        ' Starting minimised also removes the taskbar button and hides the form, so only the tray
        ' icon remains until Restaurar_Click.
        If My.Settings.IniciarMinimizado = 1 Then
            chkIniciarMinimizado.Checked = True
            Me.ShowInTaskbar = False
            Me.WindowState = FormWindowState.Minimized
            Me.Hide()
        Else
            chkIniciarMinimizado.Checked = False
        End If

        If String.Compare(My.Settings.VisorTrazos, String.Empty) <> 0 Then
            chkVisorTrazos.Checked = True
        Else
            chkVisorTrazos.Checked = False
        End If
        ' Values 0 to 3 each select one print-method radio button. Any other value leaves all four
        ' unchecked.
        If My.Settings.MetodoImpresion = 0 Then
            RadioDirecto.Checked = True
        End If

        If My.Settings.MetodoImpresion = 1 Then
            RadioWinPr2.Checked = True
        End If
        If My.Settings.MetodoImpresion = 2 Then
            RadioPs2Write.Checked = True
        End If
        If My.Settings.MetodoImpresion = 3 Then
            RadioAdobe.Checked = True
        End If


        If My.Settings.verCertificado = 0 Then
            Me.Pestañas.TabPages.Remove(TabCertificado)
            Me.chkCertificado.Checked = False
        Else
            chkCertificado.Checked = True
        End If

        ' The HD signature tab is removed on every start, whatever the settings say.
        Me.Pestañas.TabPages.Remove(TabHDFirma)

        If My.Settings.verConfiguracion = 0 Then
            Me.Pestañas.TabPages.Remove(Me.TabConfiguracion)
            Me.chkConfiguracion.Checked = False
        Else
            chkConfiguracion.Checked = True
        End If

        If My.Settings.verImprimir = 0 Then
            Me.Pestañas.TabPages.Remove(TabImpresion)
            Me.chkImprimir.Checked = False
        Else
            chkImprimir.Checked = True
        End If

        If My.Settings.verFirmaWacom = 0 Then
            Me.Pestañas.TabPages.Remove(TabFirmaWacom)
            Me.chkFirmaWacom.Checked = False
        Else
            chkFirmaWacom.Checked = True
        End If

        If My.Settings.penStrokes = 1 Then
            chkPenStrokes.Checked = True
        Else
            chkPenStrokes.Checked = False
        End If

        If My.Settings.ap701c = 1 Then
            chkap701c.Checked = True
        Else
            chkap701c.Checked = False
        End If

        If My.Settings.Multiinstancia = 1 Then
            chkMultiinstancia.Checked = True
        Else
            chkMultiinstancia.Checked = False
        End If

        Me.txtUrlProxy.Text = My.Settings.URLProxy
        Me.txtUsuarioProxy.Text = My.Settings.UsuarioProxy
        Me.txtPasswordProxy.Text = My.Settings.PasswordProxy

        cmbBPP.Items.Add("24")
        cmbBPP.Items.Add("8")
        cmbBPP.Items.Add("4")
        cmbBPP.Items.Add("1")
        ' The selection takes only if the stored value equals one of the four strings added above.
        ' Otherwise the list stays with no item selected.
        cmbBPP.SelectedItem = My.Settings.BPP
        EscribirLogFicheros("Cargada configuración", "")
        ' cargandoConfiguracion has been True since the appSettings reading began and goes False
        ' only after every control is filled.
        Me.cargandoConfiguracion = False

        ' The three result folders are created if absent. CreateDirectory throws on failure and
        ' nothing here catches it.
        If Not Exists(PathAplicacion + "pgcOK\") Then
            CreateDirectory(PathAplicacion + "pgcOK\")
        End If
        If Not Exists(PathAplicacion + "pgcKO\") Then
            CreateDirectory(PathAplicacion + "pgcKO\")
        End If
        If Not Exists(PathAplicacion + "pgcOriginal\") Then
            CreateDirectory(PathAplicacion + "pgcOriginal\")
        End If

        ' Setting Path to a missing folder throws ArgumentException. The catch then creates the
        ' listening folder and pgcSplitter\ and sets the paths again; if that fails the process ends.
        Try
            ' The watchers take the path with the system's separator (Mono's watchers do not map "\").
            FSWSplit.Path = My.Settings.RutaEscucha.Replace("\", IO.Path.DirectorySeparatorChar)
            FSW.Path = (PathAplicacion + "pgcSplitter\").Replace("\", IO.Path.DirectorySeparatorChar)
            FSWGetstrokes.Path = PathAplicacion.Replace("\", IO.Path.DirectorySeparatorChar)

        Catch
            Try


                ' Both folders are created under their "\" form, and then all three paths are set
                ' again. Any exception in this second try ends the process after the message.
                CreateDirectory(My.Settings.RutaEscucha)
                CreateDirectory(PathAplicacion + "pgcSplitter\")
                FSWSplit.Path = My.Settings.RutaEscucha.Replace("\", IO.Path.DirectorySeparatorChar)
                FSW.Path = (PathAplicacion + "pgcSplitter\").Replace("\", IO.Path.DirectorySeparatorChar)
                FSWGetstrokes.Path = PathAplicacion.Replace("\", IO.Path.DirectorySeparatorChar)
            Catch ex As Exception
                MsgBox("No existe la carpeta tmp o pgcSplitter")
                End
            End Try

        End Try
        EscribirLogFicheros("Analizados directorios", "")

        'Icono bandeja de sistema
        oContextMenu.MenuItems.Add("&Restaurar", New System.EventHandler(AddressOf Me.Restaurar_Click))
        ' Item 0 (Restaurar) is the tray menu's default item, so it shows in bold. The second
        ' assignment below repeats the same setting.
        oContextMenu.MenuItems.Item(0).DefaultItem = True
        oContextMenu.MenuItems.Add("-")
        oContextMenu.MenuItems.Add("&Cerrar", New System.EventHandler(AddressOf Me.Shutdown_Click))
        oContextMenu.MenuItems.Item(0).DefaultItem = True

        With oNotifyIcon
            ' The icon file is read from imagenes\ under the startup folder. A missing file throws
            ' out of this handler, since no catch surrounds it.
            .Icon = New Icon(PathAplicacion & "imagenes\negro.ico")
            .ContextMenu = oContextMenu
            .Text = Application.ProductName
            .Visible = True
        End With
        EscribirLogFicheros("Añadidos menus contextuales, leyendo envios.xml", "")


        Try
            ' The name resolves against the startup folder. On a read failure,
            ' Envios.bak overwrites Envios.xml and the read is retried once.
            dt.ReadXml(PathAplicacion & "Envios.xml")
        Catch
            ' Overwriting is allowed (True), so an unreadable Envios.xml is replaced by the
            ' backup. If the copy itself throws, the exception leaves the handler.
            File.Copy(PathAplicacion & "Envios.bak", PathAplicacion & "Envios.xml", True)
            Try
                dt.ReadXml(PathAplicacion & "Envios.xml")
            Catch ex As Exception
                EscribirLogFicheros("La carpeta " & PathAplicacion & " no tiene permisos de escritura, por favor asigneselos para un correcto funcionamiento", "")
                MsgBox("La carpeta " & PathAplicacion & " no tiene permisos de escritura, por favor asigneselos para un correcto funcionamiento")
            End Try


        End Try

        Try
            Me.BindingSource1.DataSource = Me.dt
            ' The grid is bound to the same table that was read from XML, so the sort and hidden
            ' columns below apply to those rows.
            dgv.DataSource = Me.BindingSource1.DataSource
            Dim sortDirection As System.ComponentModel.ListSortDirection = ListSortDirection.Descending
            Dim columnaID As DataGridViewColumn = dgv.Columns("ID")
            ' Sorting by ID descending puts the highest ID first. The glyph line only draws the
            ' arrow to match.
            dgv.Sort(columnaID, sortDirection)
            columnaID.HeaderCell.SortGlyphDirection = SortOrder.Descending


            dgv.Columns("FechaEnvio").HeaderText = "Fecha Envío"

            ' These columns stay in the table for the row colouring and for resends, but are not
            ' shown. A missing column name throws and lands in the catch below.
            dgv.Columns("ID").Visible = False
            dgv.Columns("RespuestaCompleta").Visible = False
            dgv.Columns("EnvioOK").Visible = False
            dgv.Columns("Reintentos").Visible = False
            dgv.Columns("Fichero").Visible = False
            dgv.AutoSize = True

        Catch e1 As Exception
            EscribirLogFicheros("Error cargando envios", "")
        End Try


        ' The PenDirector configuration runs only once: after an attempt, successful or not, the
        ' flag is set to 0 and saved, so the next start skips it.
        If String.Compare(My.Settings.configurarPenDirector, String.Empty) <> 0 Then
            If My.Settings.configurarPenDirector = 1 Then
                EscribirLogFicheros("Inicio de configuración Pendirector", "")
                Try
                    configurarPenDirector()
                Catch ex As Exception
                    MessageBox.Show("No se pudo escribir la configuraión del pen director")
                    EscribirLogFicheros("Error de configuración Pendirector", "")
                End Try
                My.Settings.configurarPenDirector = 0
                My.Settings.Save()
            End If

        End If

        If My.Settings.penStrokes = 1 Then
            procesosHD = System.Diagnostics.Process.GetProcessesByName("GetStrokes")
            ' The stroke reader is started only when no process named GetStrokes exists, so a
            ' restart of this program does not launch a second one.
            If procesosHD.Length = 0 Then
                Dim p As New Process
                procesoGetStrokes = p

                p.StartInfo.UseShellExecute = False
                p.StartInfo.WindowStyle = ProcessWindowStyle.Hidden


                ' The bare file name is used unless the ap701c variant is enabled and its
                ' executable is present in the ap701c subfolder.
                p.StartInfo.FileName = "getstrokes.exe"


                If My.Settings.ap701c = 1 And IO.File.Exists(PathAplicacion & "ap701c\getstrokes.exe") Then
                    Dim path As String = Application.StartupPath & "\"
                    ' The process is started with the system's separator (Mono's Process does not map "\").
                    p.StartInfo.FileName = (path & "ap701c\getstrokes.exe").Replace("\", IO.Path.DirectorySeparatorChar)

                    p.StartInfo.WorkingDirectory = (path & "ap701c\").Replace("\", IO.Path.DirectorySeparatorChar)
                End If

                Dim operadorComillas As Char = """"
                ' The folder goes quoted without its final "\" (a "\" before the closing quote would
                ' escape it; Mono's argument parser also refuses a lone trailing "\").
                p.StartInfo.Arguments = """" & txtRutaEscucha.Text.TrimEnd("\"c) & """"
                ' With a non-empty VisorTrazos the arguments become just "noborrar", replacing the
                ' quoted folder set on the previous line.
                If String.Compare(My.Settings.VisorTrazos, String.Empty) <> 0 Then
                    p.StartInfo.Arguments = "noborrar"
                End If
                p.StartInfo.RedirectStandardError = False
                p.StartInfo.RedirectStandardOutput = False
                p.StartInfo.UseShellExecute = False
                p.StartInfo.CreateNoWindow = True
                p.StartInfo.Verb = "runas"
                p.Start()

            End If
            ' After the stroke reader is handled, the first process named Pendirector, if any, is
            ' killed. Only index 0 is killed when several exist.
            procesosHD = System.Diagnostics.Process.GetProcessesByName("Pendirector")
            If procesosHD.Length > 0 Then
                procesosHD(0).Kill()
            End If

        End If

        'asegurarse de que existe la carpeta PADs asociada a este puesto
        Dim PADsPath As String = ""
        If Exists(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Evmetix\PADs\") Then
            PADsPath = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Evmetix\PADs\"
        Else
            Try
                CreateDirectory(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Evmetix\PADs\")
            Catch ex As Exception
                MessageBox.Show("No se puede crear la carpeta " + Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Evmetix\PADs\, ni " + Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Evmetix\PADs\" + vbCrLf + "Por favor, póngase en contacto con PelvaLia")
                EscribirLogFicheros("No se puede crear la carpeta " + Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Evmetix\PADs\, ni " + Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Evmetix\PADs\" + vbCrLf + "Por favor, póngase en contacto con PelvaLia", "")
                End
            End Try
        End If

        'borrar los PADs obsoletos de esta aplicación (sólo dejar los validos)
        ToolStripProgressBar1.Maximum = 100
        EscribirLogFicheros("Tiempo Almacen " & My.Settings.TiempoAlmacen, "")
        ' Old PDFs are removed using the retention setting, and guardarconfig then runs with the
        ' values normalised above.
        BorrarPDFsViejos(My.Settings.TiempoAlmacen)
        Me.guardarconfig()
        EscribirLogFicheros("Borrar PAD Evmetix", "")
        Try
            borrarPADsEvmetix()
        Catch ex As Exception
            EscribirLogFicheros(ex.Message, "ERROR borrar PAD EvmeTix")
        End Try


        ' The table and status label are reset before LanzarPgcsRecibidos handles the files
        ' already waiting, so the last startup step sees a fresh state.
        BorrarDT()
        BorrarToolStripStatusLabel1()
        If My.Settings.IniciarMinimizado <> 1 Then Me.WindowState = FormWindowState.Normal
        EscribirLogFicheros("Lanzar PGCs Recibidos", "")

        LanzarPgcsRecibidos()
        EscribirLogFicheros("Fin Inicio", "")


    End Sub

    ''' <summary>
    ''' Prepares the per-user PenDirector configuration. If the folder cannot be created, the
    ''' process ends. The file is copied from the template in the startup folder only when absent,
    ''' and then two lines are replaced in place.
    ''' </summary>
    Private Sub configurarPenDirector()
        'Configurar PenDirector
        Dim ficheroConfiguracionPenDirector As String = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) + "\Evmetix\penDirector\penDirectorConf.xml"
        If Not Exists(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) + "\Evmetix\penDirector\") Then
            Try
                CreateDirectory(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) + "\Evmetix\penDirector\")
            Catch ex As Exception
                MessageBox.Show("No se puede crear la carpeta  " + Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData))
                End
            End Try

        End If
        If Not File.Exists(ficheroConfiguracionPenDirector) Then
            ' File.Copy without overwrite throws if the template is missing. The caller's catch
            ' turns that into a message.
            File.Copy(PathAplicacion + "penDirectorConf.xml", ficheroConfiguracionPenDirector)
        End If
        If File.Exists(ficheroConfiguracionPenDirector) Then
            Dim ficheroConfiguracionPD() As String = File.ReadAllLines(ficheroConfiguracionPenDirector)
            ' Indexes 4 and 11 are the fifth and twelfth lines, which are replaced whole whatever
            ' they hold. A file with fewer than 12 lines throws IndexOutOfRangeException, which
            ' reaches the caller's catch before anything is written.
            ficheroConfiguracionPD(4) = "<StoragePath readonly=" + """0"">" & My.Settings.RutaEscucha & "</StoragePath>"
            ficheroConfiguracionPD(11) = "<Address readonly=" + """0"">*.*.*.*</Address>"
            File.WriteAllLines(ficheroConfiguracionPenDirector, ficheroConfiguracionPD)

        End If
    End Sub

    ''' <summary>
    ''' Returns the appSettings value for clave, converted to the runtime type of the current
    ''' setting. On any failure it logs the key and returns the current value unchanged.
    ''' </summary>
    Private Function LeerAjuste(ByVal config As System.Configuration.Configuration, ByVal clave As String, ByVal actual As Object) As Object
        Try
            ' With no current value there is no type to convert to, so the raw string is returned.
            If actual Is Nothing Then Return config.AppSettings.Settings.Item(clave).Value
            ' A missing key makes Item return Nothing, and .Value then throws into the catch. With
            ' current value 30 (Integer), "45" returns 45, while "abc" fails to convert and 30 is
            ' kept.
            Return Microsoft.VisualBasic.CompilerServices.Conversions.ChangeType(config.AppSettings.Settings.Item(clave).Value, actual.GetType())
        Catch ex As Exception
            EscribirLogFicheros("Error al cargar configuración", clave)
            Return actual
        End Try
    End Function


    ''' <summary>
    ''' Reached by double-clicking the tray icon and by the Restaurar menu item. It undoes the
    ''' hiding done for a minimised start and brings the form to the front.
    ''' </summary>
    Private Sub Restaurar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles oNotifyIcon.DoubleClick
        ShowInTaskbar = True
        Me.Show()
        WindowState = FormWindowState.Normal
        Activate()

    End Sub
    ''' <summary>
    ''' Sets cierre before Close, so closing code can tell a deliberate exit from the tray from
    ''' other ways of closing.
    ''' </summary>
    Private Sub Shutdown_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.cierre = True
        Me.Close()

    End Sub

    ''' <summary>
    ''' Colours every cell of a row green when its EnvioOk value is True and coral otherwise. Any
    ''' lookup or cast error leaves the cell with its default style.
    ''' </summary>
    Private Sub dgv_CellFormatting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellFormattingEventArgs) Handles dgv.CellFormatting

        Try


            ' Skips the row at index Rows.Count, which is the grid's new-row placeholder and has
            ' no data row behind it. Header cells come with index -1, throw on lookup and are
            ' caught.
            If e.RowIndex <> dt.Rows.Count Then
                If dgv.Rows(e.RowIndex).Cells.Item("EnvioOk").Value = True Then
                    e.CellStyle.BackColor = Color.DarkSeaGreen
                Else
                    e.CellStyle.BackColor = Color.LightCoral
                End If
            End If
        Catch ex As Exception


        End Try
    End Sub
    ''' <summary>
    ''' On minimise the form is hidden completely, leaving only the tray icon. Restaurar_Click shows
    ''' it again.
    ''' </summary>
    Private Sub RenmeVex_Resize(ByVal sender As Object, ByVal e As EventArgs)
        If Me.WindowState = FormWindowState.Minimized Then
            Me.Visible = False
        End If
    End Sub
    ''' <summary>
    ''' Hides the tray icon before dropping the references, so the icon does not linger in the
    ''' notification area after exit.
    ''' </summary>
    Private Sub RenmeVex_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)

        Me.WindowState = FormWindowState.Minimized

        Me.oNotifyIcon.Visible = False
        Me.oNotifyIcon = Nothing
        Me.oContextMenu = Nothing

    End Sub

    ''' <summary>
    ''' Any change in the startup folder re-reads getstrokes.log and shows its latest INFO line in
    ''' the status bar. Read errors (for example a file still locked by the writer) are ignored and
    ''' the label keeps its text.
    ''' </summary>
    Private Sub FSWGetStrokes_Changed(ByVal sender As Object, ByVal e As System.IO.FileSystemEventArgs) Handles FSWGetstrokes.Changed
        Dim auxRet As String = String.Empty
        Try
            Dim auxArr As String() = IO.File.ReadAllLines(PathAplicacion + "\getstrokes.log")
            For Each linea As String In auxArr
                ' Later lines overwrite earlier ones, so the last match wins. The offset of 6
                ' skips "INFO:" and the character after it, so "12:00 INFO: listo" gives "listo".
                ' A line ending right at "INFO:" throws, and the catch leaves the label unchanged.
                If linea.Contains("INFO:") Then auxRet = linea.Substring(linea.IndexOf("INFO:") + 6)
            Next
            ' If no line contains "INFO:", auxRet stays empty and the label is cleared.
            Me.ToolStripStatusLabel1.Text = auxRet
        Catch ex As Exception
        End Try

    End Sub


End Class
