' Splits incoming PGC files into smaller PGC files through the EvmetixUtility COM objects, queues
' the pieces for sending and shows each send's outcome on the form. SplitPGC loads a file's entry
' addresses. It writes entries not found in bookscopiado one by one to pgcSplitter and gathers the
' found ones into a BOOKS file. A file made only of found entries goes to SplitPGCCopiado, which
' splits it by the number after '#' while the application's PAD files sit in the Evmetix PADs
' folder. Every queued path goes into miCola, followed by a productor() call.
' ActualizarFormularioEnviado moves each sent file to pgcOK or pgcKO and records it in dt, and
' Reintentar and ReenviarPgcsFallidos move pgcKO files back to pgcSplitter and queue them again.
Option Compare Text
Imports System.IO
Imports System.Runtime.InteropServices.Marshal
Imports RenmeVex.clases.utils
Imports RenmeVex.clases.exportar
Imports RenmeVex.clases.ambito
Imports System.Security.Cryptography.X509Certificates
Imports System.Net.Security
Imports System.Threading
Imports System.Xml.Serialization

Imports xcrypt
Imports SignLib
Imports EvmetixUtility
Imports System.Runtime.InteropServices
Partial Public Class Principal
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Holds BloqueoSplitter for the whole run, so files are split one at a time. Any exception not
    ''' handled inside ends in the outer Catch, which only logs; then the file is not moved to
    ''' pgcOriginal. Such exceptions include an address with fewer than three dot-separated parts.
    ''' </summary>
    Private Sub SplitPGC(ByVal FileName As String)
        EscribirLogFicheros(FileName, "ANTES DE SYNCLOCK")
        SyncLock BloqueoSplitter
            EscribirLogFicheros(FileName, "DESPUES DE SYNCLOCK")
            Dim sFichero As String = ""

            Try
                EscribirLogFicheros(FileName, "ANTES ANOTOUTILITY")
                Dim PgcFile1 As EvmetixUtility.File
                Dim id As New Guid("4A1BAAB4-326C-40B2-A26E-BDB906657FD5")
                PgcFile1 = CreateObject("EvmetixUtility.File")

                EscribirLogFicheros(FileName, "ANTES DE PGCREADFILE")


                Dim PgcFileData As Byte() = CType(PgcFile1.Read(FileName), Byte())

                Dim PgcSplitter As PgcSplitter
                id = New Guid("9A595E61-CB17-4453-9011-26D3F1C713B9")
                PgcSplitter = CreateObject("EvmetixUtility.PgcSplitter")
                Dim FileInfoOriginal As New System.IO.FileInfo(FileName)

                Dim direcciones As Array
                Try
                    EscribirLogFicheros(FileName, "ANTES DE SPLITTER.LOAD")

                    ' Save is later given only addresses, so it works on what this Load read.
                    direcciones = CType(PgcSplitter.Load(PgcFileData), Array)

                    EscribirLogFicheros(FileName, "DESPUES DE SPLITTER.LOAD")
                Catch
                    ' A file that cannot be loaded is moved to pgcKO under its own name, without
                    ' the '(NN)' counter that Reintentar needs. The rethrown exception skips the
                    ' rest of the method.
                    EscribirLogFicheros(FileName, "PGC defectuoso")

                    Dim NuevoNombrefile As String = PathAplicacion & "pgcKO\" & FileInfoOriginal.Name
                    System.IO.File.Move(FileName, NuevoNombrefile)

                    Throw New Exception("Exception PGC Corrupto")
                End Try

                Dim i As Integer
                Dim strLine As String
                Dim l As New List(Of String)
                Dim datosPgc As Object
                Dim Guardar As Boolean = False
                Dim BorrarOriginal As Boolean = False
                Dim contador As Integer = 0

                For i = 0 To direcciones.Length - 1
                    strLine = direcciones(i)
                    ' Example: address 'A.B.C.D' gives sFichero 'A.B.C'. IndexOf is a substring
                    ' test on the whole bookscopiado setting, so 'A.B.C' also matches a setting
                    ' that holds 'X.A.B.CD'.
                    Dim cadena As String() = {strLine.Split(".")(0), ".", strLine.Split(".")(1), ".", strLine.Split(".")(2)}
                    sFichero = Join(cadena, "")
                    ' Guardar records that at least one entry was found in bookscopiado, and
                    ' BorrarOriginal that at least one was not. Together they choose the ending
                    ' after the loop.
                    If My.Settings.bookscopiado.IndexOf(sFichero) <> -1 Then
                        l.Add(strLine)
                        Guardar = True

                    Else
                        BorrarOriginal = True
                    End If
                    ' Only the entries that are not books are split out one by one. The book
                    ' entries go together into the BOOKS file below.
                    If My.Settings.bookscopiado.IndexOf(sFichero) = -1 Then
                        Try
                            datosPgc = New Object()

                            EscribirLogFicheros(FileName, "ANTES DE PARTIR")
                            datosPgc = PgcSplitter.Save(strLine)

                            Dim PgcFile3 As EvmetixUtility.File
                            Dim id3 As New Guid("4A1BAAB4-326C-40B2-A26E-BDB906657FD5")
                            PgcFile3 = CreateObject("EvmetixUtility.File")
                            Dim id1 As Guid = Guid.NewGuid()
                            Dim suid As String = id1.ToString().ToUpper()
                            ' Up to the first 14 characters of the original name are kept. The
                            ' GUID keeps names unique across repeated splits of the same entry.
                            Dim sFichero3 As String = PathAplicacion + "pgcSplitter\" + FileInfoOriginal.Name.Substring(0, Math.Min(14, FileInfoOriginal.Name.Length)) + "-" + strLine + "-" + suid + ".pgc"
                            PgcFile3.Write(sFichero3, datosPgc)

                            EscribirLogFicheros(Format(Now, "yyyyMMddhhmmssttt") & " " & sFichero3, "GENERADO")
                            ' Each piece is queued and productor() is called at once, so sending
                            ' can start before the loop ends.
                            miCola.Enqueue(sFichero3)
                            EscribirLogFicheros(Format(Now, "yyyyMMddhhmmssttt") & " " & sFichero3, "FICHERO EN COLA PARA SER ENVIADO")

                            productor()

                            EscribirLogFicheros("", "Productor invocado")


                        Catch ex As Exception
                            ' A failure on one entry only shows a message box, which blocks while
                            ' BloqueoSplitter is held. The loop then goes on, and the original is
                            ' still moved to pgcOriginal.
                            MsgBox("Error escribiendo fichero" & ex.Message)
                        End Try
                    End If

                Next

                ' Mixed file: all found entries are saved together in one file in
                ' My.Settings.RutaEscucha, which is not put in miCola here. Example: A.B.C.1 and
                ' A.B.C.2 found, D.E.F.1 not, gives one piece for D.E.F.1 in pgcSplitter and one
                ' BOOKS file with the other two.
                If Guardar And BorrarOriginal Then
                    Try
                        datosPgc = New Object()
                        datosPgc = PgcSplitter.Save(l.ToArray)
                        Dim PgcFile2pgc As EvmetixUtility.File
                        Dim id2 As New Guid("4A1BAAB4-326C-40B2-A26E-BDB906657FD5")
                        PgcFile2pgc = CreateObject("EvmetixUtility.File")
                        Dim id1 As Guid = Guid.NewGuid()
                        Dim suid As String = id1.ToString().ToUpper()
                        PgcFile2pgc.Write(My.Settings.RutaEscucha & "BOOKS-" & suid & ".pgc", datosPgc)

                    Catch ex As Exception
                        MsgBox("Error escribiendo fichero" & ex.Message)
                    End Try
                End If


                ' Only found entries, so nothing has been written yet. SplitPGCCopiado reads
                ' FileName and must run before the move below. If its error path has already moved
                ' the file, that Move throws and the outer Catch logs it. An empty address array
                ' reaches neither branch, and the file is just moved.
                If Guardar And Not BorrarOriginal Then

                    SplitPGCCopiado(FileName)
                End If

                EscribirLogFicheros(FileName, "FICHERO A MOVERSE  " & PathAplicacion & "pgcOriginal\")
                FileInfoOriginal = New System.IO.FileInfo(FileName)

                System.IO.File.Move(FileName, PathAplicacion + "pgcOriginal\" + FileInfoOriginal.Name)
                Try
                    EscribirLogFicheros("", "Inicio Nothing PGCFILE ")
                    PgcFile1 = Nothing
                    EscribirLogFicheros("", "Inicio Nothing SPLITTER ")
                    PgcSplitter = Nothing
                    EscribirLogFicheros("", "Fin Nothing ")
                Catch ex As Exception
                    EscribirLogFicheros("", "Error Dipose ")
                End Try

            Catch ex As Exception
                EscribirLogFicheros(FileName, "Error splitPGC ")
                EscribirLogFicheros(ex.Message, "Excepcion " & If(ex.InnerException Is Nothing, "", ex.InnerException.ToString))
            End Try

        End SyncLock
    End Sub
    ''' <summary>
    ''' Splits a file by the number after '#' in each result of PgcSplitterEx.Insert. In this file
    ''' it is only called from SplitPGC, inside BloqueoSplitter. copiarPADs2Evmetix runs before the
    ''' Try, so a missing PADs folder throws to the caller and the Finally cleanup does not run.
    ''' </summary>
    Private Sub SplitPGCCopiado(ByVal FileName As String)
        EscribirLogFicheros(Format(Now, "yyyyMMddhhmmssttt"), "ANTES DE SYNCLOCK")

        Dim sFichero As String = ""


        EscribirLogFicheros(Format(Now, "yyyyMMddhhmmssttt"), "DESPUES DE SYNCLOCK")

        Dim pgcfileoriginal As EvmetixUtility.File
        Dim id As New Guid("4A1BAAB4-326C-40B2-A26E-BDB906657FD5")
        pgcfileoriginal = CreateObject("EvmetixUtility.File")

        'copiamos los pads a la carpeta de evmetix para poder sacar los .pgc a partir del .stf
        copiarPADs2Evmetix()
        EscribirLogFicheros(Format(Now, "yyyyMMddhhmmssttt"), "DESPUES DE COPIAR PADS EVMETIX")

        Try

            Dim v As Object = pgcfileoriginal.Read(FileName)


            Dim pgcsplitterEx As PgcSplitterEx

            id = New Guid("EE53A711-6D1F-4AF4-8D8B-0D3F4CD02030")
            pgcsplitterEx = CreateObject("EvmetixUtility.PgcSplitterEx")
            EscribirLogFicheros(FileName, "PGC LEIDO")
            Dim results_PgcSplitterEx As Object() = CType(pgcsplitterEx.Insert(v), Object())

            EscribirLogFicheros(FileName, "PGC DATOS INSERTADOS, LICENCIAS " & (results_PgcSplitterEx.Length - 1).ToString())
            Dim numeroinicio As Integer
            ' The first result sets the start: '...#0' starts at 0, '...#1' at 1. EndsWith checks
            ' only the last character, so '#10' also starts at 0.
            If results_PgcSplitterEx(0).ToString.EndsWith("0") Then
                numeroinicio = 0
            Else
                numeroinicio = 1
            End If
            'buscar el mayor número
            Dim mayor As Integer = 0
            ' Each result needs a number after its first '#'; otherwise CInt or the index throws
            ' and the whole file takes the error path. Example: results ending '#0', '#1', '#2'
            ' give mayor 2, so pieces 0, 1 and 2 are extracted.
            For l = 0 To results_PgcSplitterEx.Length - 1
                Dim strLine As String = ""
                strLine = results_PgcSplitterEx(l).ToString
                If CInt(strLine.Split("#")(1)) > mayor Then
                    mayor = strLine.Split("#")(1)
                End If
            Next

            Dim FileInfoOriginal As New System.IO.FileInfo(FileName)

            ' Every number from numeroinicio to mayor is extracted, including any number no result
            ' carried.
            For l = numeroinicio To mayor
                EscribirLogFicheros(Format(Now, "yyyyMMddhhmmssttt"), "ANTES DE PARTIR PGC")

                ' The pattern leaves all four address parts as wildcards and fixes only the number
                ' after '#'.
                Dim results_paginas As Object = pgcsplitterEx.Extract("*.*.*.*#" & l.ToString)

                Dim sFichero1 As String = l.ToString + ".pgc"


                ' Example: 'LOTE.pgc' with l = 2 becomes pgcSplitter\<timestamp>_2_LOTE-2.pgc.
                ' Replace removes every occurrence of the extension text, and the Substring call
                ' returns the whole string.
                Dim sFichero3 As String = FileInfoOriginal.Name.Replace(FileInfoOriginal.Extension, "")

                sFichero3 = sFichero3.Substring(0, sFichero3.Length)
                sFichero3 = PathAplicacion + "pgcSplitter\" + Format(Now, "yyyyMMddhhmmssttt") + "_" + l.ToString + "_" + sFichero3 + "-" + l.ToString + ".pgc"


                pgcfileoriginal.Write(sFichero3, results_paginas)
                EscribirLogFicheros(sFichero3, "GENERADO")

                miCola.Enqueue(sFichero3)



                productor()


            Next

        Catch ex As Exception
            ' On any failure the unsplit file is moved to pgcSplitter under its own name and
            ' queued, so it is sent whole. Pieces already queued stay queued.
            EscribirLogFicheros(FileName, "Error splitPGC: ")
            EscribirLogFicheros(ex.Message, "Excepcion ")
            Dim FileInfoOriginal As New System.IO.FileInfo(FileName)
            Dim NuevoNombrefile As String = PathAplicacion & "pgcSplitter\" & FileInfoOriginal.Name
            System.IO.File.Move(FileName, NuevoNombrefile)
            miCola.Enqueue(PathAplicacion & "pgcSplitter\" & FileInfoOriginal.Name)

            productor()
        Finally
            Try
                ' The PADs copied in are removed whether splitting worked or not. An error here,
                ' such as a missing folder, is only logged.
                borrarPADsEvmetix()

            Catch ex As Exception
                EscribirLogFicheros(FileName, "Error splitPGC: " & ex.Message)
            End Try
        End Try
    End Sub
    ''' <summary>
    ''' Throws when the Evmetix PADs folder under CommonApplicationData is missing. Each top-level
    ''' *.pad in the application's pad folder overwrites a file of the same name there. A failed
    ''' copy is skipped silently.
    ''' </summary>
    Private Sub copiarPADs2Evmetix()
        ' copia los PADs en las carpetas de evmetix para despues poder generar los .pgc apartir de los .stf 

        Dim carpetaDestino As String
        If System.IO.Directory.Exists(System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Evmetix\PADs\") Then
            carpetaDestino = System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Evmetix\PADs\"
        ElseIf System.IO.Directory.Exists(System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Evmetix\PADs\") Then
            carpetaDestino = System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Evmetix\PADs\"
        Else
            Throw New Exception("No existe la carpeta " & System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Evmetix\PADs\" & ", ni " & System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Evmetix\PADs\")
        End If

        For Each f As String In My.Computer.FileSystem.GetFiles(PathAplicacion & "pad", FileIO.SearchOption.SearchTopLevelOnly, "*.pad")
            Dim fichero As New IO.FileInfo(f)
            Try
                fichero.CopyTo(carpetaDestino & fichero.Name, True)
            Catch ex As Exception

            End Try

        Next
    End Sub

    ''' <summary>
    ''' Uses the same folder check and the same list of names as copiarPADs2Evmetix. A failed delete
    ''' is skipped silently, and a missing folder throws to the caller.
    ''' </summary>
    Private Sub borrarPADsEvmetix()
        ' borra los PADs copiados en las carpetas de evmetix

        Dim carpetaDestino As String
        If System.IO.Directory.Exists(System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Evmetix\PADs\") Then
            carpetaDestino = System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Evmetix\PADs\"
        ElseIf System.IO.Directory.Exists(System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Evmetix\PADs\") Then
            carpetaDestino = System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Evmetix\PADs\"
        Else
            Throw New Exception("No existe la carpeta " & System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Evmetix\PADs\" & ", ni " & System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Evmetix\PADs\")
        End If

        ' Only files named like those in the application's pad folder are deleted, so other PADs
        ' in the Evmetix folder stay.
        For Each f As String In My.Computer.FileSystem.GetFiles(PathAplicacion & "pad", FileIO.SearchOption.SearchTopLevelOnly, "*.pad")
            Dim fichero As New IO.FileInfo(f)
            Try
                Dim fic2borrar As New IO.FileInfo(carpetaDestino & fichero.Name)
                fic2borrar.Delete()
            Catch ex As Exception

            End Try

        Next
    End Sub

    ''' <summary>
    ''' The created path in e is unused and nothing is enqueued; the event only calls productor().
    ''' </summary>
    Private Sub FSW_Created(ByVal sender As Object, ByVal e As System.IO.FileSystemEventArgs) Handles FSW.Created

        productor()
    End Sub

    ''' <summary>
    ''' Moves failed files whose counter is under My.Settings.Reintentos from pgcKO back to
    ''' pgcSplitter and queues each one.
    ''' </summary>
    Private Sub Reintentar()
        Dim ReintentosActual As Integer = 0
        EscribirLogFicheros("RenmeVex.log", "-Reintentando ficheros ")
        For Each FileName As String In My.Computer.FileSystem.GetFiles(PathAplicacion & "pgcKO", FileIO.SearchOption.SearchTopLevelOnly, "*.pgc", "*.twacom", "*.stf2cifrado")
            Dim fic As New FileInfo(FileName)
            If fic.Name.IndexOf("(") > -1 And fic.Name.IndexOf(")") > -1 Then
                ' The last "(" in the name opens the two-digit counter, e.g. "(03)" reads as 3. A
                ' name without such a counter is left in pgcKO, as are files whose counter has
                ' reached Reintentos.
                If Integer.TryParse(fic.Name.Substring(fic.Name.LastIndexOf("(") + 1, 2), ReintentosActual) AndAlso ReintentosActual < My.Settings.Reintentos Then
                    fic.MoveTo(PathAplicacion & "pgcSplitter\" & fic.Name)
                    ' The queued string ends in '.Reintento', which the moved file's name does not
                    ' have. This sets these entries apart from the plain paths queued elsewhere.
                    miCola.Enqueue(PathAplicacion & "pgcSplitter\" & fic.Name & ".Reintento")
                    productor()
                End If

            End If
        Next

    End Sub

    ''' <summary>
    ''' Queues again what is left in pgcSplitter and everything in pgcKO, without the counter check
    ''' Reintentar makes.
    ''' </summary>
    Private Sub ReenviarPgcsFallidos()
        ' pgcKO names are listed first but moved only after the pgcSplitter scan, so each moved
        ' file is queued once, not twice.
        Dim afic As New System.Collections.ArrayList

        For Each FileName As String In My.Computer.FileSystem.GetFiles(PathAplicacion & "pgcKO", FileIO.SearchOption.SearchTopLevelOnly, "*.pgc", "*.twacom", "*.stf2cifrado")
            Dim fic As New FileInfo(FileName)
            afic.Add(fic.Name)
        Next
        ' pgcSplitter is rescanned only while BackgroundWorker2 is idle. The pgcKO files are moved
        ' and queued either way.
        If (Not BackgroundWorker2.IsBusy) Then

            For Each FileName As String In My.Computer.FileSystem.GetFiles(PathAplicacion & "pgcSplitter\", FileIO.SearchOption.SearchTopLevelOnly, "*.pgc", "*.twacom", "*.stf2cifrado")
                Dim fic As New FileInfo(FileName)
                miCola.Enqueue(PathAplicacion & "pgcSplitter\" & fic.Name)

                productor()
            Next
        End If

        For l = 0 To afic.Count - 1
            Dim fic As New FileInfo(PathAplicacion & "pgcKO\" & afic(l))
            ' MoveTo throws if pgcSplitter already holds that name. Nothing here catches it, so
            ' the remaining pgcKO files stay put.
            fic.MoveTo(PathAplicacion & "pgcSplitter\" & fic.Name)

            miCola.Enqueue(PathAplicacion & "pgcSplitter\" & fic.Name)

            productor()
        Next

    End Sub

    ''' <summary>
    ''' Off the UI thread it re-enters itself through Invoke, which waits until the UI thread has
    ''' run it. It starts oTimer, whose ticks blink the tray icon until ActualizarFormularioEnviado
    ''' stops it.
    ''' </summary>
    Private Sub ActualizarFormularioEnviando(ByVal nombre As String)
        If Me.InvokeRequired Then
            Dim actFormularioEnviando As New actualizarFormularioEnviandoD(AddressOf ActualizarFormularioEnviando)
            Me.Invoke(actFormularioEnviando, New Object() {nombre})
            Return
        End If

        Dim oFichero As New FileInfo(nombre)

        ToolStripStatusLabel1.Text = "Enviando " & oFichero.Name & " ..."
        oNotifyIcon.Icon = New System.Drawing.Icon(PathAplicacion & "imagenes\orange.ico")
        oTimer.Start()
    End Sub


    ''' <summary>
    ''' bColor flips each tick, alternating the dark green and orange icons. Each tick loads a new
    ''' Icon from the imagenes folder.
    ''' </summary>
    Private Sub oTimer_Tick(ByVal Sender As Object, ByVal e As EventArgs) Handles oTimer.Tick
        If Not bColor Then
            oNotifyIcon.Icon = New System.Drawing.Icon(PathAplicacion & "imagenes\darkgreen.ico")
            Me.Refresh()
            bColor = True
        Else
            oNotifyIcon.Icon = New System.Drawing.Icon(PathAplicacion & "imagenes\orange.ico")
            Me.Refresh()
            bColor = False
        End If

    End Sub

    ''' <summary>
    ''' Turns the server's reply for one file into a row of dt, moves the file to pgcOK or pgcKO and
    ''' saves dt. The reply's first three characters pick the case: '000', '002' and '003' count as
    ''' sent, '001' as pending.
    ''' </summary>
    Private Sub ActualizarFormularioEnviado(ByVal respuesta As String, ByVal nombre As String, Optional ByVal Reintento As Boolean = False)

        Dim ReintentosActual As Integer = 0
        Dim ReintentosNuevo As Integer = 0

        If Me.InvokeRequired Then
            Dim actFormularioEnviado As New actualizarFormularioEnviadoD(AddressOf ActualizarFormularioEnviado)
            Me.Invoke(actFormularioEnviado, New Object() {respuesta, nombre, Reintento})
            Return
        End If

        oTimer.Stop()

        Dim row As DataRow
        ' A retry reuses the last row whose Fichero equals nombre; this String.Compare is
        ' case-sensitive despite Option Compare Text. A new row gets ID = row count + 1, so 4 rows
        ' give 5.
        If Reintento Then

            For Each rowFila As DataRow In dt.Rows
                If String.Compare(rowFila("Fichero"), nombre) = 0 Then
                    row = rowFila

                End If


            Next
        Else
            If row Is Nothing Then
                row = dt.NewRow
                row("ID") = dt.Rows.Count + 1
            End If

        End If

        Dim oFichero As New FileInfo(nombre)

        row("FechaEnvio") = Format(Now, "dd/MM/yyyy HH:mm:ss")

        row("RespuestaCompleta") = respuesta & vbCrLf & "Fichero: " & oFichero.Name & vbCrLf & "URL:" & My.Settings.URL
        ' Example: '000Lote aceptado' becomes 'Enviado Correctamente Lote aceptado'. Replace
        ' removes every '000', not only the prefix.
        If respuesta.ToString.StartsWith("000") Then

            'OK
            respuesta = respuesta.Replace("000", "")
            respuesta = "Enviado Correctamente " & respuesta
            row("EnvioOK") = True


        Else
            If respuesta.ToString.StartsWith("002") Then

                'OK caso 2
                row("EnvioOK") = True
                ' A reply holding an http or https address opens it with the system's default
                ' handler, and the row text becomes a prompt. Otherwise '002' is stripped like
                ' '000'.
                Dim urlRespuesta As Uri = ObtenerUrlWeb(respuesta)
                If urlRespuesta IsNot Nothing Then
                    EscribirLogFicheros(respuesta.ToLower, "Respuesta recibida, lanzando página")
                    Process.Start(urlRespuesta.AbsoluteUri)
                    respuesta = "Enviado Correctamente. Pulse para visualizar"
                Else
                    respuesta = respuesta.Replace("002", "")
                    respuesta = "Enviado Correctamente " & respuesta
                End If


            End If

            ' After the '002' branch the text starts with 'Enviado', so this test and the '003'
            ' test cannot match it.
            If respuesta.ToString.StartsWith("001") Then

                row("EnvioOK") = False
                Try

                    ' The counter lives in the name: 'LOTE.pgc' becomes 'LOTE(00).pgc' with
                    ' Reintentos 0, and 'LOTE(03).pgc' becomes 'LOTE(04).pgc' with 4. The renamed
                    ' path is used from here on, so the file reaches pgcKO with the counter
                    ' Reintentar reads.
                    If oFichero.Name.EndsWith(")" & oFichero.Extension) Then

                        ReintentosActual = CInt(oFichero.Name.Substring(oFichero.Name.LastIndexOf("(") + 1, 2))
                        ReintentosNuevo = ReintentosActual + 1

                        System.IO.File.Move(nombre, nombre.Replace("(" & ReintentosActual.ToString.PadLeft(2, "0") & ")" & oFichero.Extension, "(" & ReintentosNuevo.ToString.PadLeft(2, "0") & ")" & oFichero.Extension))
                        nombre = nombre.Replace("(" & ReintentosActual.ToString.PadLeft(2, "0") & ")" & oFichero.Extension, "(" & ReintentosNuevo.ToString.PadLeft(2, "0") & ")" & oFichero.Extension)
                        oFichero = New FileInfo(nombre)
                    Else
                        System.IO.File.Move(nombre, nombre.Replace(oFichero.Extension, "(00)" & oFichero.Extension))
                        nombre = nombre.Replace(oFichero.Extension, "(00)" & oFichero.Extension)
                        oFichero = New FileInfo(nombre)
                    End If

                    row("Reintentos") = ReintentosNuevo

                Catch
                    ' If the rename fails, the file keeps its old name but Reintentos still takes
                    ' ReintentosNuevo.
                    row("Reintentos") = ReintentosNuevo

                End Try

                respuesta = "Envío pendiente"
            End If

            If respuesta.ToString.StartsWith("003") Then

                'OK
                row("EnvioOK") = True

                respuesta = respuesta.Replace("003", "")

                ' The message box blocks the UI thread until closed. When reached through Invoke,
                ' it also blocks the thread that reported the send.
                MsgBox(respuesta, MsgBoxStyle.Information)

                respuesta = "Enviado Correctamente. " & respuesta

            End If
        End If

        ' A reply with none of the four prefixes leaves EnvioOK unset here and keeps its raw text.
        ' A reused row keeps its earlier value, and a new row keeps the column's default.
        row("Respuesta") = respuesta
        row("Fichero") = nombre


        ToolStripStatusLabel1.Text = "Enviado " & respuesta

        ' Files not marked sent go to pgcKO, where Reintentar and ReenviarPgcsFallidos find them.
        ' The window is then shown and brought forward, but a maximized window stays maximized.
        If row("EnvioOK") = True Then
            Try
                'Movemos el fichero

                System.IO.File.Move(nombre, PathAplicacion & "pgcOK\" & oFichero.Name)
                oNotifyIcon.Icon = New System.Drawing.Icon(PathAplicacion & "imagenes\negro.ico")
            Catch ex As Exception
                EscribirLogFicheros(nombre, "-Error escribiendo pgcOK: ")
                EscribirLogFicheros(ex.Message, "Excepcion: ")
                ToolStripStatusLabel1.Text = "Error escribiendo pgcOK: " & oFichero.Name
            End Try
        Else
            Try
                'Movemos el fichero
                System.IO.File.Move(nombre, PathAplicacion & "pgcKO\" & oFichero.Name)
                ToolStripStatusLabel1.Text = "Hay Ficheros Sin Enviar. Pulse en Reenviar Pendientes"
                oNotifyIcon.Icon = New System.Drawing.Icon(PathAplicacion & "imagenes\red.ico")
                oNotifyIcon.ShowBalloonTip(1000, "Hay Ficheros Sin Enviar", "Pulse en Reenviar Pendientes", ToolTipIcon.Error)
                Me.Show()
                If Not Me.WindowState = FormWindowState.Maximized Then
                    Me.WindowState = FormWindowState.Normal
                    Me.BringToFront()
                End If


            Catch ex As Exception
                EscribirLogFicheros(nombre, "-Error escribiendo pgcKO: ")
                EscribirLogFicheros(ex.Message, "Excepcion: ")
                ToolStripStatusLabel1.Text = "Error escribiendo pgcKO: " & oFichero.Name
            End Try
        End If

        ' A reused row is already in dt, so only new rows are added.
        If Not Reintento Then
            dt.Rows.Add(row)
        End If


        ' The whole table is rewritten with its schema after every send, as Envios.xml in the
        ' startup folder.
        dt.WriteXml(PathAplicacion & "Envios.xml", XmlWriteMode.WriteSchema)

        BindingSource1.DataSource = dt

        dgv.DataSource = BindingSource1.DataSource
        dgv.Refresh()

    End Sub
    Public Function ValidateServerCertificate() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Everything from the first 'http', in any case, to the end of the text is trimmed and must
    ''' parse as an absolute http or https URI. Text after the address stays part of that candidate.
    ''' Text without 'http', or whose tail fails either test, gives Nothing.
    ''' </summary>
    Private Function ObtenerUrlWeb(ByVal texto As String) As Uri
        Dim inicio As Integer = texto.ToLower.IndexOf("http")
        If inicio < 0 Then Return Nothing
        Dim url As Uri = Nothing
        If Uri.TryCreate(texto.Substring(inicio).Trim(), UriKind.Absolute, url) AndAlso (url.Scheme = Uri.UriSchemeHttp OrElse url.Scheme = Uri.UriSchemeHttps) Then
            Return url
        End If
        Return Nothing
    End Function

End Class
