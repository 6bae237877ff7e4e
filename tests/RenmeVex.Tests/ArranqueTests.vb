Imports System.Diagnostics

''' <summary>RenmeVex starts, with its tray, configuration, info and GetStrokes.</summary>
Public Class ArranqueTests

    ''' <summary>
    ''' Run as its own process, the program has already logged its start by the time the Programa
    ''' constructor returns, so the folders it creates at start can be checked at once.
    ''' </summary>
    <Fact>
    Public Sub Arranque_CreaSusCarpetasYConfiguraPenDirector()
        Using p As New Programa(Programa.Ajustes())
            For Each carpeta As String In {"pgcOK", "pgcKO", "pgcOriginal", "pgcSplitter", "tmp"}
                Assert.True(Directory.Exists(Path.Combine(p.Dir, carpeta)), carpeta)
            Next
            ' The pen configuration is read under the temporary HOME that Programa gives the
            ' process. StoragePath is expected to be the copy's tmp folder, written with
            ' backslashes and a trailing separator. After start, the program's own config is
            ' expected to hold configurarPenDirector as 0.
            Dim conf As String = File.ReadAllText(Path.Combine(p.Home, ".local/share/Evmetix/penDirector/penDirectorConf.xml"))
            Assert.Contains("<StoragePath readonly=""0"">" & p.Dir & "\tmp\</StoragePath>", conf)
            Assert.Contains("<add key=""configurarPenDirector"" value=""0"" />", p.Leer("RenmeVex.exe.config"))
        End Using
        ' A value that cannot be read keeps its default, and the keys after it are still read.
        Using p As New Programa(Programa.Ajustes("TiempoAlmacen", "x", "Reintentos", "5"))
            Assert.Contains("<add key=""Reintentos"" value=""5"" />", p.Leer("RenmeVex.exe.config"))
        End Using
    End Sub

    <Fact>
    Public Sub Arranque_LanzaGetStrokesQueEscribeSuLogJuntoAlPrograma()
        ' penStrokes is set to 1 here because Programa.Ajustes sets it to 0 unless it is given.
        ' The ap701c folder the program launches from was filled by Programa with the GetStrokes
        ' build, with the names lowercased.
        Using p As New Programa(Programa.Ajustes("penStrokes", "1", "ap701c", "1"))
            ' The log is written beside RenmeVex, not in ap701c. Esperar polls for up to 40
            ' seconds until the process has started and logged that it is waiting.
            Programa.Esperar(Function() File.Exists(Path.Combine(p.Dir, "GetStrokes.log")) AndAlso p.Leer("GetStrokes.log").Contains("INFO: Esperando"))
            Assert.Contains("Carpeta de destino de los strokes: " & p.Dir & "\tmp", p.Leer("GetStrokes.log"))
        End Using
    End Sub

    <Fact>
    Public Sub EstadoDeGetStrokes_MuestraSuUltimaLineaInfo()
        ' A fresh folder named by a GUID, so runs cannot see each other's logs.
        Dim dir As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        ' The expected status is the text after "INFO: " on the last line that has it. That is
        ' "Bolígrafo conectado: 7", so the earlier INFO line and the later lines without INFO are
        ' passed over.
        File.WriteAllLines(Path.Combine(dir, "GetStrokes.log"), {"x INFO: Esperando bolígrafo", "x Trazos guardados", "x INFO: Bolígrafo conectado: 7", "x fin"})
        Using f As Principal = SinCarga()
            ' The path is given with a trailing separator, as Formulario in the sending tests also
            ' does.
            Asignar(f, "PathAplicacion", dir & "\")
            ' The watcher's handler is called directly with a null sender and null arguments, so
            ' it can use neither.
            Llamar(f, "FSWGetStrokes_Changed", Nothing, Nothing)
            Assert.Equal("Bolígrafo conectado: 7", f.ToolStripStatusLabel1.Text)
        End Using
        ' The folder is deleted only after the Using has disposed the form.
        Directory.Delete(dir, True)
    End Sub

    <Fact>
    Public Sub Cerrar_OcultaEnLaBandeja_RestaurarLaMuestra_CerrarDelMenuCierra()
        Using f As Principal = SinCarga()
            ' Cancel starts False, so the later checks see only what Minimizar set.
            Dim cierre As New FormClosingEventArgs(CloseReason.UserClosing, False)
            Llamar(f, "Minimizar", f, cierre)
            Assert.True(cierre.Cancel)
            Assert.False(f.ShowInTaskbar)
            Llamar(f, "Restaurar_Click", Nothing, EventArgs.Empty)
            Assert.True(f.ShowInTaskbar)
            Assert.True(f.Visible)
            ' After Shutdown_Click the same kind of user close is no longer cancelled, which
            ' cierre2 checks.
            Llamar(f, "Shutdown_Click", Nothing, EventArgs.Empty)
            Dim cierre2 As New FormClosingEventArgs(CloseReason.UserClosing, False)
            Llamar(f, "Minimizar", f, cierre2)
            Assert.False(cierre2.Cancel)
        End Using
    End Sub

    <Fact>
    Public Sub Logo_MuestraLaInformacionDeRenmeVex()
        Using f As Principal = SinCarga()
            ' Llamar returns before the search below, so the information window is opened without
            ' blocking. It is found by Name among the open forms.
            Llamar(f, "PictureBox2_Click", Nothing, EventArgs.Empty)
            Dim info As Form = Application.OpenForms.Cast(Of Form)().First(Function(x) x.Name = "verError")
            Assert.Equal("Información de RenmeVex", info.Text)
            ' The URL line is taken from the settings in memory and must end with a newline.
            Assert.Contains("URL envío: " & RenmeVex.My.MySettings.Default.URL & vbNewLine, info.Controls("txtError").Text)
            ' The Using does not own the window, so it is closed here.
            info.Close()
        End Using
    End Sub

    <Fact>
    Public Sub PestanaConfiguracion_CadaCambioSeGuardaEnMySettingsYEnLaConfig()
        Using p As New Programa(Programa.Ajustes())
            ' The window is driven as a user does (xdotool: the Configuración tab, then the Reintentos box).
            Dim ventana As String = Xdotool("search --sync --name ^RenmeVex$").Trim()
            Xdotool("mousemove --window " & ventana & " 240 9 click 1")
            ' ctrl+a selects the current text, so typing 7 replaces the value instead of appending
            ' to it.
            Xdotool("mousemove --window " & ventana & " 464 225 click 1 key ctrl+a type 7")
            ' The config is rewritten after the keystrokes arrive, not at once, so the check
            ' polls.
            Programa.Esperar(Function() p.Leer("RenmeVex.exe.config").Contains("<add key=""Reintentos"" value=""7"" />"))
            ' The settings file sits in a folder whose path the settings provider builds under
            ' .local/share, so it is searched for. Single also asserts that there is exactly one.
            Dim usuario As String = Directory.GetFiles(Path.Combine(p.Home, ".local/share"), "user.config", SearchOption.AllDirectories).Single()
            ' The \s* in the pattern lets a line break and indentation sit between the setting
            ' element and its value.
            Assert.Matches("name=""Reintentos"" serializeAs=""String"">\s*<value>7</value>", File.ReadAllText(usuario))
        End Using
    End Sub

    <Fact>
    Public Sub IniciarMinimizadoYMultiinstancia_SeGuardanEnLaConfig()
        Using p As New Programa(Programa.Ajustes())
            Dim ventana As String = Xdotool("search --sync --name ^RenmeVex$").Trim()
            ' The Configuración tab, then its Iniciar minimizado and Multi-instancia boxes.
            Xdotool("mousemove --window " & ventana & " 240 9 click 1")
            Xdotool("mousemove --window " & ventana & " 670 297 click 1")
            Xdotool("mousemove --window " & ventana & " 366 297 click 1")
            ' Both keys must be found in the same read before the wait ends.
            Programa.Esperar(Function() p.Leer("RenmeVex.exe.config").Contains("<add key=""IniciarMinimizado"" value=""1"" />") AndAlso p.Leer("RenmeVex.exe.config").Contains("<add key=""Multiinstancia"" value=""1"" />"))
        End Using
        ' Started so, the window is shown minimized (iconic; Xvfb has no window manager to hide it).
        Using p As New Programa(Programa.Ajustes("IniciarMinimizado", "1"))
            ' Several windows can share the name, so each visible id is asked for its WM_HINTS. A
            ' window counts when its initial state reads Iconic.
            Programa.Esperar(Function() Xdotool("search --onlyvisible --name ^RenmeVex$").Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).Any(Function(v) Salida("xprop", "-id " & v & " WM_HINTS").Contains("Iconic")))
        End Using
    End Sub

    <Fact>
    Public Sub CambioDeCarpetaDeEscucha_ReescribeLaConfiguracionDePenDirector()
        ' XDG_DATA_HOME is pointed at this folder so that Mono's local application data, where the
        ' pen configuration is kept, resolves under it.
        Dim datos As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Dim conf As String = Path.Combine(datos, "Evmetix/penDirector/penDirectorConf.xml")
        Directory.CreateDirectory(Path.GetDirectoryName(conf))
        ' The test starts from the template shipped with the source.
        File.Copy(Path.Combine(Programa.Raiz, "RenmeVex/src/penDirectorConf.xml"), conf)
        File.WriteAllText(conf, File.ReadAllText(conf).Replace("<URL readonly=""0""></URL>", "<URL readonly=""0"">http://127.0.0.1:1/x</URL>"))
        Environment.SetEnvironmentVariable("XDG_DATA_HOME", datos)
        Using f As Principal = SinCarga()
            ' A path ending in a backslash is expected to be written into StoragePath exactly as
            ' given.
            RenmeVex.My.MySettings.Default.RutaEscucha = "/srv/escucha\"
            Llamar(f, "configurarPenDirector")
        End Using
        ' The variable is cleared before the asserts, so a failing assert cannot leave it set for
        ' other tests.
        Environment.SetEnvironmentVariable("XDG_DATA_HOME", Nothing)
        Dim lineas As String() = File.ReadAllLines(conf)
        Assert.Equal("<StoragePath readonly=""0"">/srv/escucha\</StoragePath>", lineas(4))
        Assert.Contains("http://127.0.0.1:1/x", lineas(5))
        Directory.Delete(datos, True)
    End Sub

    Private Shared Function Xdotool(argumentos As String) As String
        Return Salida("xdotool", argumentos)
    End Function

    Private Shared Function Salida(programa As String, argumentos As String) As String
        ' UseShellExecute must be False for standard output to be redirected.
        Dim psi As New ProcessStartInfo(programa, argumentos) With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Using x As Process = Process.Start(psi)
            ' The output is read to the end before WaitForExit, so a child with a full pipe cannot
            ' block forever. Assigning to Salida sets the return value.
            Salida = x.StandardOutput.ReadToEnd()
            x.WaitForExit()
        End Using
    End Function

End Class
