Imports System.Diagnostics
Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection

''' <summary>
''' RenmeVex run as a program: a copy of its folder in a temporary folder, its config pointed at a
''' receiver on a free port of 127.0.0.1, started under the display of the test run.
''' </summary>
Public NotInheritable Class Programa
    Implements IDisposable

    ''' <summary>
    ''' The test assembly sits in tests/RenmeVex.Tests/bin/Debug/net48, so five levels up is the
    ''' root of the source tree.
    ''' </summary>
    Public Shared ReadOnly Raiz As String = Path.GetFullPath(Path.Combine(Path.GetDirectoryName(GetType(Programa).Assembly.Location), "../../../../.."))
    ''' <summary>
    ''' Home, Almacen and the "-plumas" folder are siblings named after Dir, so Dispose can find and
    ''' delete all four.
    ''' </summary>
    Public ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "rvtest-" & Guid.NewGuid().ToString("N"))
    Public ReadOnly Home As String = Dir & "-home"
    Public ReadOnly Almacen As String = Dir & "-recibidos"
    Public ReadOnly Puerto As Integer = PuertoLibre()
    Private ReadOnly procesos As New List(Of Process)

    ''' <summary>With conPrograma False only the folder and the receiver are made, for the tests that run the form here.</summary>
    Public Sub New(ajustes As Dictionary(Of String, String), Optional conPrograma As Boolean = True)
        ' Any failure partway through ends what was already started, such as the receiver, and is
        ' then rethrown.
        Try
            Copiar(Path.Combine(Raiz, "RenmeVex/src/bin/Debug/net48"), Dir)
            ' Envios.xml is reset from Envios.bak, so each run starts with the same history.
            File.Copy(Path.Combine(Dir, "Envios.bak"), Path.Combine(Dir, "Envios.xml"), True)
            Directory.CreateDirectory(Path.Combine(Dir, "ap701c"))
            For Each f As String In Directory.GetFiles(Path.Combine(Raiz, "GetStrokes/bin/Debug/net48"))
                ' Only "GetStrokes." is replaced, giving lowercase names on a case-sensitive file
                ' system.
                File.Copy(f, Path.Combine(Dir, "ap701c", Path.GetFileName(f).Replace("GetStrokes.", "getstrokes.")), True)
            Next
            Dim config = System.Xml.Linq.XDocument.Load(Path.Combine(Raiz, "RenmeVex/src/app.config"))
            For Each add In config.Descendants("add")
                Dim valor As String = add.Attribute("value").Value.Replace(":8099/", ":" & Puerto & "/")
                ' Only keys already in app.config are set. A key in ajustes that has no add
                ' element there is ignored.
                If ajustes.ContainsKey(add.Attribute("key").Value) Then valor = ajustes(add.Attribute("key").Value)
                add.SetAttributeValue("value", valor)
            Next
            ' The file is saved as RenmeVex.exe.config, the config file name .NET looks for beside
            ' RenmeVex.exe.
            config.Save(Path.Combine(Dir, "RenmeVex.exe.config"))
            Arrancar(Path.Combine(Raiz, "stubs/HttpReceiver/bin/Debug/net48/HttpReceiver.exe"), Puerto & " " & Almacen)
            ' The receiver creates its store folder, so the folder's existence is the sign that it
            ' is up.
            Esperar(Function() Directory.Exists(Almacen))
            If Not conPrograma Then Return
            Arrancar(Path.Combine(Dir, "RenmeVex.exe"), "")
            ' Copiar left out the old logs, so this line can only come from the process just
            ' started.
            Esperar(Function() File.Exists(Path.Combine(Dir, "RenmeVex.log")) AndAlso Leer("RenmeVex.log").Contains("Fin Inicio"))
        Catch
            Dispose()
            Throw
        End Try
    End Sub

    Public ReadOnly Property Url As String
        Get
            Return "http://127.0.0.1:" & Puerto & "/renmevex/recepcion.aspx"
        End Get
    End Property

    Private Sub Arrancar(exe As String, argumentos As String)
        ' The executable path is quoted so that spaces in it survive.
        Dim psi As New ProcessStartInfo("mono", """" & exe & """ " & argumentos)
        psi.UseShellExecute = False
        psi.RedirectStandardOutput = True
        psi.WorkingDirectory = Path.GetDirectoryName(exe)
        ' MONO_IOMAP=all makes Mono map backslashes and letter case in paths, as the program's
        ' Windows-style paths need.
        psi.EnvironmentVariables("MONO_IOMAP") = "all"
        ' HOME points at Home, so the .local/share paths the tests read are under it.
        psi.EnvironmentVariables("HOME") = Home
        psi.EnvironmentVariables("EVMETIX_PEN_STORE") = Dir & "-plumas"
        procesos.Add(Process.Start(psi))
        ' Output is drained asynchronously so the child never blocks on a full pipe.
        procesos.Last().BeginOutputReadLine()
    End Sub

    ''' <summary>The bodies the receiver has stored, in order.</summary>
    Public Function Recibidos() As String()
        ' The bodies are ordered by the file names the receiver gives them.
        Return Directory.GetFiles(Almacen, "*.body").OrderBy(Function(f) f).Select(Function(f) File.ReadAllText(f)).ToArray()
    End Function

    Public Function Leer(nombre As String) As String
        ' FileShare.ReadWrite allows the read while the program still holds the file open for
        ' writing.
        Using f As New FileStream(Path.Combine(Dir, nombre), FileMode.Open, FileAccess.Read, FileShare.ReadWrite), r As New StreamReader(f)
            Return r.ReadToEnd()
        End Using
    End Function

    Public Function Ficheros(carpeta As String) As String()
        Return Directory.GetFiles(Path.Combine(Dir, carpeta)).Select(Function(f) Path.GetFileName(f)).ToArray()
    End Function

    ''' <summary>The settings for a run: penStrokes 0 unless given, then the name/value pairs.</summary>
    Public Shared Function Ajustes(ParamArray pares() As String) As Dictionary(Of String, String)
        ' penStrokes starts at 0, and later pairs overwrite earlier ones. An odd number of
        ' arguments throws at pares(i + 1).
        Dim d As New Dictionary(Of String, String) From {{"penStrokes", "0"}}
        For i As Integer = 0 To pares.Length - 1 Step 2
            d(pares(i)) = pares(i + 1)
        Next
        Return d
    End Function

    ''' <summary>Waits for the condition, letting the form of the in-process tests handle its messages.</summary>
    Public Shared Sub Esperar(condicion As Func(Of Boolean), Optional segundos As Integer = 40)
        ' The default limit is 40 seconds.
        Dim limite As DateTime = DateTime.Now.AddSeconds(segundos)
        Do Until condicion()
            If DateTime.Now > limite Then Throw New TimeoutException("condition not met in " & segundos & " s")
            ' DoEvents runs the message loop, so timers and Invoke calls of in-process forms get
            ' handled while the test waits.
            Application.DoEvents()
            Threading.Thread.Sleep(100)
        Loop
    End Sub

    Private Shared Function PuertoLibre() As Integer
        ' Port 0 lets the system choose a free port, which is read back before the listener stops.
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        PuertoLibre = CType(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
    End Function

    Private Shared Sub Copiar(origen As String, destino As String)
        Directory.CreateDirectory(destino)
        ' Logs are left out so that a stale "Fin Inicio" cannot end the start wait.
        For Each f As String In Directory.GetFiles(origen).Where(Function(n) Not n.EndsWith(".log"))
            File.Copy(f, Path.Combine(destino, Path.GetFileName(f)), True)
        Next
        For Each d As String In Directory.GetDirectories(origen)
            ' pgc* folders, tmp and ap701c are skipped, so a run never inherits leftover files.
            ' The constructor creates ap701c afresh.
            If Not Path.GetFileName(d).StartsWith("pgc") AndAlso Not {"tmp", "ap701c"}.Contains(Path.GetFileName(d)) Then Copiar(d, Path.Combine(destino, Path.GetFileName(d)))
        Next
    End Sub

    ''' <summary>Ends the processes started here, and GetStrokes, which RenmeVex started from this folder.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Every numeric /proc entry is a running process.
        For Each pid As String In Directory.GetDirectories("/proc").Select(Function(d) Path.GetFileName(d)).Where(Function(n) n.All(AddressOf Char.IsDigit))
            Try
                ' A process whose command line points into this copy's ap701c folder was launched
                ' from this run. A process can exit between the listing and the read, hence the
                ' Catch.
                If File.ReadAllText("/proc/" & pid & "/cmdline").Contains(Dir & "/ap701c/") Then procesos.Add(Process.GetProcessById(CInt(pid)))
            Catch
            End Try
        Next
        For Each p As Process In procesos
            Try
                If Not p.HasExited Then p.Kill()
                ' The wait lets the process end before its folders are deleted.
                p.WaitForExit(5000)
            Catch
            End Try
        Next
        ' The current directory is moved out of Dir so it is not left inside a deleted folder.
        If Environment.CurrentDirectory = Dir Then Environment.CurrentDirectory = Path.GetTempPath()
        For Each d As String In {Dir, Home, Almacen, Dir & "-plumas"}
            Try
                If Directory.Exists(d) Then Directory.Delete(d, True)
            Catch
            End Try
        Next
    End Sub
End Class

''' <summary>The form's private members, reached as the form reaches them.</summary>
Public Module Privado
    ''' <summary>A form that is not loaded when shown (Principal_Load reads the folder of the running program, here the test runner).</summary>
    Public Function SinCarga() As Principal
        SinCarga = New Principal()
        ' CreateDelegate binds the private Principal_Load to this instance. A delegate equal in
        ' target and method removes the one wired by Handles.
        RemoveHandler SinCarga.Load, CType([Delegate].CreateDelegate(GetType(EventHandler), SinCarga, "Principal_Load"), EventHandler)
        ' Nor does its disposal end a GetStrokes process, which this test run did not start.
        RemoveHandler SinCarga.Disposed, CType([Delegate].CreateDelegate(GetType(EventHandler), SinCarga, "Principal_Disposed"), EventHandler)
    End Function

    Public Function Llamar(o As Object, nombre As String, ParamArray args() As Object) As Object
        ' Public and non-public instance methods are searched by name alone. Invoke wraps an
        ' exception the method throws in a TargetInvocationException.
        Return o.GetType().GetMethod(nombre, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).Invoke(o, args)
    End Function

    Public Function Campo(o As Object, nombre As String) As Object
        ' Only non-public instance fields declared on the object's own type are searched.
        Return o.GetType().GetField(nombre, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(o)
    End Function

    Public Sub Asignar(o As Object, nombre As String, valor As Object)
        o.GetType().GetField(nombre, BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(o, valor)
    End Sub
End Module
