Option Compare Text

Imports System.Net
Imports System.IO

Partial Public Class Principal
    Inherits System.Windows.Forms.Form

    ' SendMessage and ReleaseCapture are declared once, in Principal.vb.

    Private Sub productor()
        ' Calling RunWorkerAsync on a BackgroundWorker that is still busy throws, so the worker is
        ' started only when it is idle. A worker that is already running keeps re-reading
        ' miCola.Count in its loop, so files enqueued meanwhile are still sent without a second
        ' start.
        Try
            If Me.BackgroundWorker2.IsBusy = False Then
                Me.BackgroundWorker2.RunWorkerAsync()
            End If

        Catch ex As Exception
            EscribirLogFicheros("", "-Error en Productor: " & If(ex.InnerException Is Nothing, "", ex.InnerException.ToString) & " " & ex.Message)
            EscribirLogFicheros("", "-BackgroundWorker2.IsBusy: " & Me.BackgroundWorker2.IsBusy.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Runs on the UI thread. Any percentage above 100 from DoWork is capped at 100 before it is
    ''' assigned to the progress bar.
    ''' </summary>
    Private Sub backgroundWorker2_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles BackgroundWorker2.ProgressChanged
        If e.ProgressPercentage > 100 Then
            ToolStripProgressBar1.Value = 100
        Else
            ToolStripProgressBar1.Value = e.ProgressPercentage
        End If
    End Sub

    ''' <summary>
    ''' Runs on the UI thread after DoWork returns. When DoWork stopped at a response that carried
    ''' an attachment marker, iteracion_foto holds the URL built from the interaction headers and
    ''' elementoAfectado holds the file. The photo is then sent here, and its result is recorded
    ''' against that file. This happens before the cancel and error checks, so it runs in every
    ''' outcome.
    ''' </summary>
    Private Sub backgroundWorker2_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker2.RunWorkerCompleted
        Dim Respuesta As String
        Try
            'Actualizando estado del envío e imagen, si el envío es una foto
            If String.Compare(iteracion_foto, String.Empty) <> 0 Then

                Respuesta = enviarFoto(iteracion_foto)
                ActualizarFormularioEnviado(Respuesta, elementoAfectado, False)

            End If

            ' DoWork never sets e.Cancel, so this branch is reached only if that changes. e.Error
            ' carries any exception that escaped DoWork, including one thrown inside DoWork's own
            ' Catch block.
            If (e.Cancelled = True) Then
                MsgBox("Cancelado")
            ElseIf Not (e.Error Is Nothing) Then
                MsgBox("Error Background: " & e.Error.Message & If(e.Error.InnerException Is Nothing, "", e.Error.InnerException.ToString))
            Else
                ' Reintentar runs only on normal completion, and the progress bar and status label
                ' are reset after it.
                EscribirLogFicheros("RenmeVex.log", "-Llamando a Reintentar")
                Reintentar()
                ToolStripProgressBar1.Value = 0
                ToolStripStatusLabel1.Text = "Listo"

            End If

        Catch ex As Exception
            ' The inner exception's full text is logged when there is one; otherwise only the
            ' outer message is logged.
            EscribirLogFicheros("RenmeVex.log", "-Error en BackgroundWorker2: " & If(ex.InnerException Is Nothing, ex.Message, ex.InnerException.ToString))
        End Try

    End Sub
    '2. Consumidor
    Private Sub BackgroundWorker2_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker2.DoWork
        ' Consumer side of the queue. It runs on a worker thread and dequeues files one at a time.
        ' Each file is POSTed whole, then the response headers are scanned and any confirmation
        ' round-trips are followed. The final body or error text goes to
        ' ActualizarFormularioEnviado. The loop can end early through an attachment response or an
        ' unhandled exception.
        Dim fichero As String
        Dim Respuesta As String
        Dim Reintento As Boolean
        Dim iJobs As Integer
        Dim iJob As Integer
        iJob = 0

        Respuesta = ""
        Reintento = False
        fichero = ""
        ' Cleared at the start so a value left from the previous run cannot make
        ' RunWorkerCompleted send a photo again.
        iteracion_foto = ""
        Dim newEnvio As String = ""
        Dim reader As StreamReader

        ' Snapshot of the queue size, used as the denominator for progress.
        iJobs = miCola.Count

        Try
            ' The count is re-read on every pass, so entries added by LanzarPgcsRecibidos while
            ' the worker runs are processed in the same run.
            Do While miCola.Count > 0

                iJob = iJob + 1
                ' If the queue has grown past the current total, progress restarts on the new
                ' size. For example, with iJobs=3, one file dequeued leaves 2; if 4 more arrive,
                ' the count is 6, so iJobs becomes 6 and iJob goes back to 0.
                If iJobs < miCola.Count Then
                    iJobs = miCola.Count
                    iJob = 0
                End If

                'Informa al progresso do BackgroundWorker2
                sender.ReportProgress((iJob * 100) / (iJobs * 2))

                ' Each file reports progress twice, before and after sending, hence the iJobs*2
                ' denominator. With iJobs=4, the first file reports 100/8=12.5 before sending,
                ' rounded to an Integer, and 25 after.
                fichero = CStr(miCola.Dequeue)
                Reintento = False

                ' A ".pgc.Reintento" entry marks a retry. The suffix is stripped so the real .pgc
                ' is read, for example "a.pgc.Reintento" becomes "a.pgc", and the Reintento flag
                ' is passed on when the result is recorded.
                If fichero.EndsWith(".pgc.Reintento") Then
                    fichero = fichero.Replace(".pgc.Reintento", ".pgc")
                    Reintento = True
                End If

                'Actualiza la Toolstrip
                EscribirLogFicheros(fichero, "ENVIANDO")
                ActualizarFormularioEnviando(fichero)
                ' The whole file is loaded into memory, and its length becomes the exact
                ' ContentLength of the POST.
                Dim fileData() As Byte = System.IO.File.ReadAllBytes(fichero)

                Dim Usuario As String = Environment.UserName
                Dim Domi As String = Environment.UserDomainName

                ' ServicePointManager.ServerCertificateValidationCallback is process-wide, so this
                ' assignment governs certificate checks for every HTTPS request in the process,
                ' not only this one.
                System.Net.ServicePointManager.ServerCertificateValidationCallback = AddressOf ValidateServerCertificate

                'Creando el objeto Webrequest
                Dim http_request As HttpWebRequest
                'Añade una cabecera, válida solo para Twacom

                If fichero.EndsWith(".twacom") Then
                    ' .twacom files go to URLWacom with wacom=1 and the station id from settings
                    ' as query parameters; every other file goes to My.Settings.URL.
                    http_request = CType(HttpWebRequest.Create((My.Settings.URLWacom & "?wacom=1&idpuesto=" & My.Settings.IDPuesto)), HttpWebRequest)
                Else
                    http_request = CType(HttpWebRequest.Create(My.Settings.URL), HttpWebRequest)
                End If

                'Si el proxy está configurado, lo usamos, si no, se toma el predeterminado. Si se especifican, siempre se utilizan credenciales CURL.
                If String.Compare(txtUrlProxy.Text, String.Empty) <> 0 Then
                    Dim myProxy As New WebProxy
                    myProxy.Address = New Uri(txtUrlProxy.Text)
                    myProxy.Credentials = New NetworkCredential(txtUsuarioProxy.Text, txtPasswordProxy.Text)
                    http_request.Proxy = myProxy
                    http_request.ServicePoint.Expect100Continue = False
                Else
                    http_request.UseDefaultCredentials = True
                    http_request.Credentials = System.Net.CredentialCache.DefaultCredentials
                End If

                http_request.Method = "POST"
                http_request.ContentLength = fileData.Length
                ' Timeout (600000 ms, 10 minutes) covers GetRequestStream and GetResponse.
                ' ReadWriteTimeout (500000 ms, about 8.3 minutes) covers each read or write on the
                ' streams.
                http_request.Timeout = 600000
                'Para enviar ficheros muy grandes
                http_request.ReadWriteTimeout = 500000

                ' The station id sent in the header comes from the text box, while the .twacom
                ' query string uses the value from settings.
                http_request.Headers.Add("IDPUESTO", txtIDPuesto.Text)


                'ESCRIBIENDO EL STREAM_REQUEST
                Dim stream_request As IO.Stream = http_request.GetRequestStream()
                ' Exactly ContentLength bytes must be written, and the stream must be closed
                ' before GetResponse is called.
                stream_request.Write(fileData, 0, fileData.Length)
                stream_request.Close()

                'Obteniendo el Stream_response
                EscribirLogFicheros(fichero, "OBTENIENDO RESPUESTA")
                ' Declared as Nothing so the Catch block below can tell whether a response was
                ' obtained before closing it.
                Dim http_response As WebResponse = Nothing
                Try
                    Dim NewWebRequest As HttpWebRequest

                    ' GetResponse throws a WebException for error HTTP statuses, so those end up
                    ' in the Catch block as "001" followed by the message.
                    http_response = http_request.GetResponse()

                    Dim i As Integer = 0
                    Dim cabeceraDestino As String
                    Dim valorCabeceraDestino As String
                    Dim valorCabeceraRouterCommitMessage As String
                    Dim Interaccion As Boolean
                    Dim confirmacion As Boolean
                    Dim FICHERO_ADJUNTO As Boolean
                    ' Each pass scans the current response. When a header value equals
                    ' CONFIRMATION, the user is asked a question and an empty POST is sent to the
                    ' built URL. Its response is scanned on the next pass. The loop ends on the
                    ' first response without a CONFIRMATION value.
                    Do
                        'Debe de ruterar 1 sóla vez. Mientras el valor de la cabecera Router-Interaction-Actions
                        'No esté vacío, seguirá iterando 
                        Interaccion = False
                        cabeceraDestino = String.Empty
                        valorCabeceraDestino = String.Empty
                        confirmacion = False
                        FICHERO_ADJUNTO = False
                        valorCabeceraRouterCommitMessage = String.Empty
                        EscribirLogFicheros("", "Nº de Cabeceras " & http_response.Headers.Count.ToString)
                        i = 0
                        ' Header names are matched with String.Compare, which is case-sensitive.
                        ' FILEATTACH, IMACQ and CONFIRMATION are matched against header values,
                        ' not names.
                        While i <= (http_response.Headers.Count - 1)
                            EscribirLogFicheros("", "Cabecera " & http_response.Headers.Keys(i).ToString() & " " & http_response.Headers(i))

                            ' The follow-up URL is BaseURL followed by Actions, so BaseURL "B" and
                            ' Actions "A" give "BA". BaseURL is assigned with = and Actions is
                            ' appended, so the result depends on the order in which the headers
                            ' appear.
                            If String.Compare(http_response.Headers.Keys(i).ToString(), "Router-Interaction-BaseURL") = 0 Then
                                cabeceraDestino = http_response.Headers(i)
                            End If

                            If String.Compare(http_response.Headers.Keys(i).ToString(), "Router-Interaction-Actions") = 0 Then
                                cabeceraDestino += http_response.Headers(i)

                            End If

                            If String.Compare(http_response.Headers.Keys(i).ToString(), "Router-Commit-Message") = 0 Then
                                valorCabeceraRouterCommitMessage += http_response.Headers(i)
                            End If

                            If (String.Compare(http_response.Headers(i).ToString(), "FILEATTACH") = 0) Or (String.Compare(http_response.Headers(i).ToString(), "IMACQ") = 0) Then
                                FICHERO_ADJUNTO = True
                            End If

                            ' The Router-Interaction-Instruction value is the question text shown
                            ' in the Yes/No box.
                            If String.Compare(http_response.Headers.Keys(i).ToString(), "Router-Interaction-Instruction") = 0 Then
                                valorCabeceraDestino = http_response.Headers(i)
                            End If

                            If String.Compare(http_response.Headers(i).ToString(), "CONFIRMATION") = 0 Then
                                confirmacion = True
                            End If

                            i = i + 1
                        End While

                        ' The body is always decoded as Windows code page 1252, whatever charset
                        ' the response declares.
                        Dim encoding_reader As System.Text.Encoding = System.Text.Encoding.GetEncoding(1252)
                        reader = New StreamReader(http_response.GetResponseStream(), encoding_reader)
                        newEnvio = reader.ReadToEnd

                        ' After confirmation rounds, Respuesta holds the body of the last response
                        ' read.
                        Respuesta = newEnvio

                        ' The user's answer is appended as a parameter, so "BA" becomes
                        ' "BA&VALUE=YES" or "BA&VALUE=NO". The message box is shown from the
                        ' worker thread and blocks it until the user answers.
                        If confirmacion Then
                            If MessageBox.Show(valorCabeceraDestino, "Iteración", MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.Yes Then
                                cabeceraDestino += "&VALUE=YES"
                            Else
                                cabeceraDestino += "&VALUE=NO"
                            End If
                            ' The follow-up request repeats the proxy, credential and timeout
                            ' setup of the main request. With ContentLength 0 and no stream
                            ' written, it is an empty POST.
                            NewWebRequest = CType(HttpWebRequest.Create(cabeceraDestino), HttpWebRequest)

                            'Si el proxy está configurado, lo usamos, si no, se toma el predeterminado. Si se especifican, siempre se utilizan credenciales CURL.
                            If String.Compare(txtUrlProxy.Text, String.Empty) <> 0 Then
                                Dim myProxy As New WebProxy
                                myProxy.Address = New Uri(txtUrlProxy.Text)
                                myProxy.Credentials = New NetworkCredential(txtUsuarioProxy.Text, txtPasswordProxy.Text)
                                NewWebRequest.Proxy = myProxy
                                NewWebRequest.ServicePoint.Expect100Continue = False
                            Else
                                NewWebRequest.UseDefaultCredentials = True
                                NewWebRequest.Credentials = System.Net.CredentialCache.DefaultCredentials
                            End If

                            NewWebRequest.Method = "POST"
                            NewWebRequest.Timeout = 600000
                            'Para enviar ficheros muy grandes
                            NewWebRequest.ReadWriteTimeout = 500000
                            NewWebRequest.ContentLength = 0
                            http_response = NewWebRequest.GetResponse()

                        End If

                        ' Closing the reader also closes the response stream it wraps.
                        reader.Close()

                    Loop While confirmacion
                    http_response.Close()
                    ' FICHERO_ADJUNTO is reset on every pass, so only the last response counts.
                    ' Exit Do leaves the outer queue loop, not the finished confirmation loop.
                    ' DoWork then returns with the rest of miCola untouched, and
                    ' RunWorkerCompleted records this file through enviarFoto instead of the call
                    ' below.
                    If FICHERO_ADJUNTO Then
                        iteracion_foto = cabeceraDestino
                        elementoAfectado = fichero
                        'Se sale del bucle do while
                        Exit Do
                    Else
                        iteracion_foto = ""
                    End If

                Catch ex As Exception
                    ' Any failure during the response phase becomes a result string of "001" plus
                    ' the exception message. That string is recorded like a server reply, and the
                    ' loop continues with the next file.
                    If reader IsNot Nothing Then reader.Close()
                    If http_response IsNot Nothing Then http_response.Close()
                    Respuesta = "001" & ex.Message
                End Try

                'Informa al progresso do BackgroundWorker2
                iJob = iJob + 1
                sender.ReportProgress((iJob * 100) / (iJobs * 2))
                EscribirLogFicheros(fichero, "RESPUESTA OBTENIDA")
                ActualizarFormularioEnviado(Respuesta, fichero, Reintento)
                fileData = Nothing

                'Valorando si se ha acabado la cola para mostrar el balloontip
                If miCola.Count = 0 Then
                    If VerSiHayPGCsEnPgcKO() = 0 Then
                        Me.Invoke(New MethodInvoker(Sub() Me.oNotifyIcon.ShowBalloonTip(1000, "Envíos finalizados", "Envíos finalizados", ToolTipIcon.Info)))
                        Me.ToolStripStatusLabel1.Text = "Envíos finalizados"
                    Else
                        Me.Invoke(New MethodInvoker(Sub() Me.oNotifyIcon.ShowBalloonTip(1000, "Envíos finalizados", "Se finalizaron los envíos, pero algunos quedaron pendientes", ToolTipIcon.Error)))
                        Me.ToolStripStatusLabel1.Text = "Envíos pendientes"
                    End If
                End If
            Loop
        Catch ex As Exception
            ' Exceptions outside the inner Try end the whole loop, for example while reading the
            ' file, building the request or writing the body. The current file is recorded with
            ' "001", and the remaining entries stay in miCola.
            EscribirLogFicheros("RenmeVex.log", "-Error en NuevoEnvio: " & fichero & " " & ex.Message)
            Respuesta = "001" & ex.Message
            ActualizarFormularioEnviado(Respuesta, fichero, Reintento)
        End Try
    End Sub

    ''' <summary>
    ''' shiftActivo is set while Shift is held.
    ''' </summary>
    Private Sub Keydetect(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown, Pestañas.KeyDown
        If e.Shift Then
            shiftActivo = True
        End If
    End Sub

    Private Sub KeydetectUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp, Pestañas.KeyUp
        ' On KeyUp the flag is cleared only once Shift is no longer held.
        If Not e.Shift Then
            shiftActivo = False
        End If
    End Sub

    ''' <summary>
    ''' The cutoff is now minus iTiempoAlmacen days, so 7 deletes files created more than 7 days
    ''' ago. Three folders are swept: every file in "ps", *.pdf files in RutaEscucha, and *.pdf
    ''' files in pgcOK. A failure on one file is appended to RenmeVex.log and the sweep continues.
    ''' The paths are joined by plain concatenation, so PathAplicacion must end with a separator.
    ''' </summary>
    Private Sub BorrarPDFsViejos(ByVal iTiempoAlmacen As Integer)
        Dim fecha As DateTime
        fecha = New DateTime
        fecha = Now()
        fecha = fecha.AddDays(-1 * iTiempoAlmacen)
        EscribirLogFicheros("", "BORRANDO FICHEROS PS y PDF generados")
        For Each fichero As String In My.Computer.FileSystem.GetFiles((PathAplicacion & "ps"), FileIO.SearchOption.SearchTopLevelOnly, "*.*")
            Dim fic As FileInfo
            fic = New FileInfo(fichero)
            Try
                EscribirLogFicheros("Fichero", fichero)
                EscribirLogFicheros("Fecha creación fichero ", fic.CreationTime.ToString)
                ' Age is judged by CreationTime, not by the last write time.
                If fic.CreationTime < fecha Then
                    fic.Delete()
                    EscribirLogFicheros("Fichero Borrado", "")
                End If
            Catch ex As Exception
                Dim sw As New StreamWriter(PathAplicacion & "RenmeVex.log", True)
                sw.WriteLine(Now.ToString("yyyy/MM/dd-HH:mm") & "-Error borrando fichero " & fichero)
                sw.WriteLine(Now.ToString("yyyy/MM/dd-HH:mm") & "-excepcion: " & ex.Message)
                sw.Flush()
                sw.Close()
            End Try
        Next

        For Each fichero As String In My.Computer.FileSystem.GetFiles((My.Settings.RutaEscucha), FileIO.SearchOption.SearchTopLevelOnly, "*.pdf")
            Dim fic As FileInfo
            fic = New FileInfo(fichero)
            Try
                EscribirLogFicheros("Fichero", fichero)
                EscribirLogFicheros("Fecha creación fichero " & fic.CreationTime.ToString, "Fecha Actual " & fecha.ToString)
                If fic.CreationTime < fecha Then
                    fic.Delete()
                    EscribirLogFicheros("Fichero Borrado", "")
                End If
            Catch ex As Exception
                Dim sw As New StreamWriter(PathAplicacion & "RenmeVex.log", True)
                sw.WriteLine(Now.ToString("yyyy/MM/dd-HH:mm") & "-Error borrando fichero pdf: " & fichero)
                sw.WriteLine(Now.ToString("yyyy/MM/dd-HH:mm") & "-excepcion: " & ex.Message)
                sw.Flush()
                sw.Close()
            End Try
        Next

        For Each fichero As String In My.Computer.FileSystem.GetFiles((PathAplicacion & "pgcOK"), FileIO.SearchOption.SearchTopLevelOnly, "*.pdf")
            Dim fic As FileInfo
            fic = New FileInfo(fichero)
            Try
                If fic.CreationTime < fecha Then
                    fic.Delete()
                End If
            Catch ex As Exception
                Dim sw As New StreamWriter(PathAplicacion & "RenmeVex.log", True)
                sw.WriteLine(Now.ToString("yyyy/MM/dd-HH:mm") & "-Error borrando fichero pdf: " & fichero)
                sw.WriteLine(Now.ToString("yyyy/MM/dd-HH:mm") & "-excepcion: " & ex.Message)
                sw.Flush()
                sw.Close()
            End Try
        Next
    End Sub
    ''' <summary>
    ''' When no age is passed, If(iTiempoAlmacen, ...) falls back to My.Settings.TiempoAlmacen. For
    ''' example, ("pgcKO", 2) removes .pgc, .twacom, .stf2cifrado and .stf2 files in pgcKO that are
    ''' older than 2 days. Errors are logged per file and do not stop the sweep.
    ''' </summary>
    Private Sub BorrarPGCsViejos(ByVal carpetaPGC As String, Optional ByVal iTiempoAlmacen As Integer? = Nothing)
        Dim fecha As DateTime
        fecha = New DateTime
        fecha = Now()
        fecha = fecha.AddDays(-If(iTiempoAlmacen, My.Settings.TiempoAlmacen))
        EscribirLogFicheros(carpetaPGC, "BORRANDO FICHEROS PGC")
        Dim TipoDeFichero() As String = {"*.pgc", "*.twacom", "*.stf2cifrado", "*.stf2"}

        For Each fichero As String In My.Computer.FileSystem.GetFiles((PathAplicacion & carpetaPGC), FileIO.SearchOption.SearchTopLevelOnly, TipoDeFichero)
            Dim fic As FileInfo
            fic = New FileInfo(fichero)
            Try
                If fic.CreationTime < fecha Then
                    fic.Delete()
                End If
            Catch ex As Exception
                Dim sw As New StreamWriter(PathAplicacion & "RenmeVex.log", True)
                sw.WriteLine(Now.ToString("yyyy/MM/dd-HH:mm") & "-Error borrando fichero " & carpetaPGC & ": " & fichero)
                sw.WriteLine(Now.ToString("yyyy/MM/dd-HH:mm") & "-excepcion: " & ex.Message)
                sw.Flush()
                sw.Close()
            End Try
        Next

        ' The originals are kept for TiempoAlmacen days whatever age was asked for the pending files.
        fecha = Now().AddDays(-My.Settings.TiempoAlmacen)
        For Each fichero As String In My.Computer.FileSystem.GetFiles((PathAplicacion & "pgcOriginal"), FileIO.SearchOption.SearchTopLevelOnly, TipoDeFichero)
            Dim fic As FileInfo
            fic = New FileInfo(fichero)
            Try
                If fic.CreationTime < fecha Then
                    fic.Delete()
                End If
            Catch ex As Exception
                Dim sw As New StreamWriter(PathAplicacion & "RenmeVex.log", True)
                sw.WriteLine(Now.ToString("yyyy/MM/dd-HH:mm") & "-Error borrando fichero pgcOriginal: " & fichero)
                sw.WriteLine(Now.ToString("yyyy/MM/dd-HH:mm") & "-excepcion: " & ex.Message)
                sw.Flush()
                sw.Close()
            End Try
        Next
    End Sub

    ''' <summary>
    ''' dt is emptied, then written to Envios.xml together with its schema so it can be reloaded
    ''' with its columns, and the grid is rebound to it.
    ''' </summary>
    Private Sub BorrarDT()
        dt.Clear()
        dt.WriteXml(PathAplicacion & "Envios.xml", XmlWriteMode.WriteSchema)
        Me.dgv.DataSource = dt
    End Sub

    ''' <summary>
    ''' Clears the status text and refreshes the tray icon; the pending count returned is discarded.
    ''' </summary>
    Private Sub BorrarToolStripStatusLabel1()
        Me.ToolStripStatusLabel1.Text = ""
        VerSiHayPGCsEnPgcKO()
    End Sub

    ''' <summary>
    ''' Moves every pending file from pgcKO into pgcSplitter and enqueues everything found there. It
    ''' then runs SplitPGC on the .pgc files in FSWSplit.Path and starts the consumer. A failed
    ''' move, for example when the name already exists in pgcSplitter, is logged and that file stays
    ''' in pgcKO.
    ''' </summary>
    Private Sub LanzarPgcsRecibidos()

        Dim ficheros() As String = {"*.pgc", "*.twacom", "*.stf2cifrado"}
        For Each fichero As String In My.Computer.FileSystem.GetFiles((PathAplicacion & "pgcKO"), FileIO.SearchOption.SearchTopLevelOnly, ficheros)
            Dim fic As FileInfo
            fic = New FileInfo(fichero)
            Try
                fic.MoveTo(PathAplicacion & "pgcSplitter\" & fic.Name)
            Catch ex As Exception
                Dim sw As New StreamWriter(PathAplicacion & "RenmeVex.log", True)
                sw.WriteLine(Now.ToString("yyyy/MM/dd-HH:mm") & "-Error borrando fichero pgcOriginal: " & fichero)
                sw.WriteLine(Now.ToString("yyyy/MM/dd-HH:mm") & "-excepcion: " & ex.Message)
                sw.Flush()
                sw.Close()
            End Try
        Next

        ' Each name maps to itself, so the lookup below returns the same name. Names within one
        ' folder are unique, so Hashtable.Add does not meet a duplicate key here.
        Dim hash As Hashtable
        hash = New Hashtable()

        Dim alFicheros As ArrayList
        alFicheros = New ArrayList()

        For Each fichero As String In My.Computer.FileSystem.GetFiles((PathAplicacion & "pgcSplitter\"), FileIO.SearchOption.SearchTopLevelOnly, ficheros)
            Dim fic As New FileInfo(fichero)
            alFicheros.Add(fic.Name)
            hash.Add(fic.Name, fic.Name)

        Next

        'Mete en miCola los PGCs recibidos
        For i As Integer = 0 To (alFicheros.Count - 1)

            Try

                Dim fic As FileInfo = New FileInfo(CStr(hash(alFicheros(i))))
                ' The full path is rebuilt from the folder and the name, and files are queued in
                ' the order GetFiles listed them.
                miCola.Enqueue(PathAplicacion & "pgcSplitter\" & fic.Name)
            Catch ex As Exception

                Dim sw As New StreamWriter(PathAplicacion & "RenmeVex.log", True)

                sw.WriteLine(Now.ToString("yyyy/MM/dd-HH:mm") & "-excepcion: " & ex.Message)
                sw.Flush()
                sw.Close()

            End Try
        Next
        EscribirLogFicheros("Revisando pgcs pendientes", "PENDIENTE")

        ' A failure in SplitPGC for one file is logged, and the remaining files are still
        ' processed.
        For Each fichero As String In My.Computer.FileSystem.GetFiles((FSWSplit.Path), FileIO.SearchOption.SearchTopLevelOnly, "*.pgc")
            Dim fic As New FileInfo(fichero)
            Try
                EscribirLogFicheros(fic.FullName, "PENDIENTE")
                SplitPGC(fic.FullName)
            Catch ex As Exception
                Dim sw As New StreamWriter(PathAplicacion & "RenmeVex.log", True)
                sw.WriteLine(Now.ToString("yyyy/MM/dd-HH:mm") & "-Error en SplitPGC: " & fic.FullName)
                sw.WriteLine(Now.ToString("yyyy/MM/dd-HH:mm") & "-excepcion: " & ex.Message)
                sw.Flush()
                sw.Close()
            End Try

        Next

        ' Called last so the worker starts on the entries just queued; if it is already running,
        ' its loop picks them up.
        productor()
    End Sub

    'Cuando en el programa se hace el split, si es una foto, el nombre del fichero se cambia por el valor de la cabecera IDPETICION
    'Esta función busca un pgc en el dgw para extraer la cabeceraPETICION, a través del campo 'IDPeticionDocumento'
    Public Function BuscarFilaDGW(ByVal Columna As String, ByVal texto As String, ByVal BindingSource As BindingSource) As Integer
        ' Returns -1 without searching when BindingSource1 has no data source. Otherwise the
        ' trimmed column name is searched, and the found index becomes the current position.
        Try
            If BindingSource1.DataSource Is Nothing Then
                Return -1
            End If
            Dim PosicionFila As Integer = BindingSource.Find((Columna.Trim), texto)
            BindingSource.Position = PosicionFila
            Return PosicionFila
        Catch x As Exception
            ' Errors from Find, such as an unknown column or a list that cannot be searched, are
            ' shown and logged. Exit Try then falls through to Return -1.
            MsgBox(x.Message.ToString, MsgBoxStyle.Critical)
            Dim sw As New StreamWriter(PathAplicacion & "RenmeVex.log", True)
            sw.WriteLine(Now.ToString("yyyy/MM/dd-HH:mm") & "-Error en BuscarFilaDGW")
            sw.WriteLine(Now.ToString("yyyy/MM/dd-HH:mm") & "-excepcion: " & x.Message)
            sw.Flush()
            sw.Close()
            Exit Try
        End Try
        Return -1
    End Function

    ''' <summary>
    ''' When called off the UI thread, the function re-invokes itself there through the
    ''' VerSiHayPGCsEnPgcKOD delegate and returns that result. On the UI thread it counts only the
    ''' *.pgc files in pgcKO and sets the tray icon to red if any exist, black otherwise.
    ''' </summary>
    Private Function VerSiHayPGCsEnPgcKO() As Integer
        Dim iNumPGCs As Integer = 0
        If Me.InvokeRequired Then
            iNumPGCs = CInt(Me.Invoke(New VerSiHayPGCsEnPgcKOD(AddressOf VerSiHayPGCsEnPgcKO)))
        Else
            iNumPGCs = My.Computer.FileSystem.GetFiles((PathAplicacion & "pgcKO\"), FileIO.SearchOption.SearchTopLevelOnly, "*.pgc").Count
            Dim iconoAnterior As Icon = oNotifyIcon.Icon
            If iNumPGCs > 0 Then
                oNotifyIcon.Icon = New Icon(PathAplicacion & "imagenes\red.ico")
            Else
                oNotifyIcon.Icon = New Icon(PathAplicacion & "imagenes\negro.ico")
            End If
            ' The previous icon is disposed only after the new one is assigned, so the tray never
            ' holds a disposed icon.
            If iconoAnterior IsNot Nothing Then iconoAnterior.Dispose()
        End If

        Return (iNumPGCs)
    End Function

    Private Sub btnMinimizar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.WindowState = FormWindowState.Minimized

    End Sub

    ''' <summary>
    ''' Releasing the mouse capture and sending WM_NCLBUTTONDOWN with HTCAPTION makes Windows treat
    ''' the press as a title-bar click, so the user can drag the form from this surface.
    ''' </summary>
    Private Sub RenmeVex_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ReleaseCapture()
        SendMessage(Handle, WM_NCLBUTTONDOWN, HTCAPTION, 0)

    End Sub

    ''' <summary>
    ''' Same drag handling as above, applied to the background label so it does not swallow the
    ''' drag.
    ''' </summary>
    Private Sub lblFondo_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ReleaseCapture()
        SendMessage(Handle, WM_NCLBUTTONDOWN, HTCAPTION, 0)

    End Sub


End Class
