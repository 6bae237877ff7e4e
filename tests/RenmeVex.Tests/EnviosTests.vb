Imports System.Data
Imports MySettings = RenmeVex.My.MySettings

''' <summary>The watched folder, the upload queue, the history and its retries.</summary>
Public Class EnviosTests

    ''' <summary>
    ''' A pgc text with two PAGE sections of one stroke each, using LF line ends. The tests cut it
    ''' or rename pages to get one-page or mixed files.
    ''' </summary>
    Private Const DosPaginas As String = "PGC 1" & vbLf & "SERIAL P1" & vbLf & "TIME 0 9" & vbLf &
        "PAGE 1.128.0.3" & vbLf & "STROKE 0 1 000000 1 1" & vbLf & "0 1 2 9" & vbLf &
        "PAGE 1.128.0.4" & vbLf & "STROKE 5 9 000000 1 1" & vbLf & "0 3 4 9" & vbLf

    <Fact>
    Public Sub PgcEnLaCarpeta_SeParteEnPaginasQueSeEnvianYSeAnotan()
        Using p As New Programa(Programa.Ajustes())
            ' tmp is the folder the started program listens on, so dropping a file there starts
            ' the split and the send.
            File.WriteAllText(Path.Combine(p.Dir, "tmp/20261215_boli01.pgc"), DosPaginas)
            ' Splitting Envios.xml on "<EnvioOK>true" gives 3 pieces when there are 2 matches,
            ' that is, 2 rows sent correctly.
            Programa.Esperar(Function() p.Ficheros("pgcOK").Length = 2 AndAlso p.Leer("Envios.xml").Split({"<EnvioOK>true"}, StringSplitOptions.None).Length = 3)
            Dim recibidos As String() = p.Recibidos()
            Assert.Equal(2, recibidos.Length)
            ' The body without page .4 holds page .3, which shows that each page went as its own
            ' body.
            Assert.Contains("PAGE 1.128.0.3", recibidos.First(Function(r) Not r.Contains("PAGE 1.128.0.4")))
            ' The file as dropped is kept in pgcOriginal.
            Assert.Contains("20261215_boli01.pgc", p.Ficheros("pgcOriginal"))
        End Using
    End Sub

    ''' <summary>With 1.129.0 in the books list, a page of another book before it is split out alone, and the
    ''' book's page goes only into the BOOKS file (a name under 14 characters is kept whole in the split's name).</summary>
    <Fact>
    Public Sub PgcConPaginasDeLibroYOtras_SoloLasOtrasSeEnvianSueltas()
        Using p As New Programa(Programa.Ajustes("bookscopiado", "1.129.0"))
            File.WriteAllText(Path.Combine(p.Dir, "tmp/mixto.pgc"), DosPaginas.Replace("PAGE 1.128.0.4", "PAGE 1.129.0.1"))
            ' The wait ends once pgcOriginal holds two files, pgcSplitter is empty and something
            ' has reached pgcOK.
            Programa.Esperar(Function() p.Ficheros("pgcOriginal").Length = 2 AndAlso p.Ficheros("pgcSplitter").Length = 0 AndAlso p.Ficheros("pgcOK").Length > 0)
            Assert.Equal({"mixto.pgc-1.128.0.3"}, p.Ficheros("pgcOK").Where(Function(f) f.StartsWith("mixto")).Select(Function(f) f.Substring(0, 19)))
        End Using
    End Sub

    <Fact>
    Public Sub EnvioFallido_SeReintentaHastaReintentosYQuedaEnPgcKO()
        Using p As New Programa(Programa.Ajustes("Reintentos", "2"))
            ' With a FAIL file in the receiver's store, the sends are expected to fail, with its
            ' text as the answer.
            File.WriteAllText(Path.Combine(p.Almacen, "FAIL"), "Servidor caido")
            ' A name with a parenthesis of its own gets its counter after it, and is retried as well.
            File.WriteAllText(Path.Combine(p.Dir, "tmp/boli (2) de hoy.pgc"), DosPaginas.Substring(0, DosPaginas.IndexOf("PAGE 1.128.0.4")))
            File.WriteAllText(Path.Combine(p.Dir, "tmp/20261215_boli02.pgc"), DosPaginas.Substring(0, DosPaginas.IndexOf("PAGE 1.128.0.4")))
            Programa.Esperar(Function() p.Ficheros("pgcKO").Count(Function(f) f.EndsWith("(02).pgc")) = 2)
            ' Two files times (1 first try + 2 retries) gives 6 bodies. The receiver keeps the
            ' body even of a send that fails.
            Assert.Equal(6, p.Recibidos().Length)
            Assert.Contains("<Reintentos>2</Reintentos>", p.Leer("Envios.xml"))
            ' "boli (2) de hoy" has 15 characters and is cut to its first 14, "boli (2) de ho",
            ' before the page number is added.
            Assert.Contains(p.Ficheros("pgcKO"), Function(f) f.StartsWith("boli (2) de ho-1.128.0.3-") AndAlso f.EndsWith("(02).pgc"))
        End Using
    End Sub

    <Fact>
    Public Sub SolicitudWacom_EnCarpetaConMayusculas_SeRenombraYSeAbre()
        ' The folder name has capitals, while the request is expected to be renamed to lowercase
        ' inside it.
        Dim escucha As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "RvEscucha-" & Guid.NewGuid().ToString("N"))).FullName
        Try
            Using p As New Programa(Programa.Ajustes("RutaEscucha", escucha & "\"))
                File.WriteAllText(Path.Combine(escucha, "Solicitud.wacom"), "Firme aquí")
                Programa.Esperar(Function() p.Leer("RenmeVex.log").Contains("LANZANDO FIRMA WACOM"))
                ' Single also proves that the capitalised original is gone, leaving only
                ' "solicitud" plus digits.
                Assert.Matches("^solicitud\d+\.wacom$", Path.GetFileName(Directory.GetFiles(escucha).Single()))
            End Using
        Finally
            ' Finally removes the folder even when the wait times out.
            Directory.Delete(escucha, True)
        End Try
    End Sub

    ''' <summary>The form run here on a copy of the program's folder, with the receiver of p.</summary>
    Private Shared Function Formulario(p As Programa) As Principal
        ' With no program started, this form plays the program's part on the copied folder.
        Dim f As Principal = SinCarga()
        Asignar(f, "PathAplicacion", p.Dir & "\")
        ' Programa.Dispose moves the current directory back out before it deletes this folder.
        Environment.CurrentDirectory = p.Dir
        ' Envios.xml, freshly copied from Envios.bak, gives dt its columns, so the seven-value
        ' Rows.Add calls below fit.
        CType(Campo(f, "dt"), DataTable).ReadXml(Path.Combine(p.Dir, "Envios.xml"))
        For Each c As String In {"pgcOK", "pgcKO", "pgcSplitter", "pgcOriginal", "ps"}
            Directory.CreateDirectory(Path.Combine(p.Dir, c))
        Next
        ' MySettings.Default is shared by every in-process test, so the URL is pointed at this
        ' run's receiver each time.
        MySettings.Default.URL = p.Url
        Return f
    End Function

    <Fact>
    Public Sub ReenviarPendientes_EnviaLosDePgcKO()
        ' conPrograma False means that only the in-process form acts on the folder.
        Using p As New Programa(Programa.Ajustes(), False), f As Principal = Formulario(p)
            File.WriteAllText(Path.Combine(p.Dir, "pgcKO/boli03-1.128.0.3(05).pgc"), DosPaginas)
            Llamar(f, "butReenviar_Click", f.butReenviar, EventArgs.Empty)
            ' The file keeps its name, counter included, when it moves from pgcKO to pgcOK.
            Programa.Esperar(Function() p.Ficheros("pgcOK").Contains("boli03-1.128.0.3(05).pgc"))
            Assert.Empty(p.Ficheros("pgcKO"))
            ' The body is the whole file, both pages, so a resend is not split again.
            Assert.Equal(DosPaginas, p.Recibidos().Single())
        End Using
    End Sub

    <Fact>
    Public Sub ReintentoYNuevoEnLaMismaCola_CadaUnoSeEnviaYSeAnota()
        Using p As New Programa(Programa.Ajustes(), False), f As Principal = Formulario(p)
            Dim reintento As String = p.Dir & "\pgcSplitter\boli05-1.128.0.3(00).pgc"
            Dim dt As DataTable = Campo(f, "dt")
            ' The retry already has its row. After both sends the table holds 2 rows, 1 existing
            ' and 1 added for the new file, so a retry must not add a row of its own.
            dt.Rows.Add(1, "15/12/2026 10:00:00", "Envío pendiente", "001", False, 0, reintento)
            File.WriteAllText(Path.Combine(p.Dir, "pgcSplitter/boli05-1.128.0.3(00).pgc"), DosPaginas)
            File.WriteAllText(Path.Combine(p.Dir, "pgcSplitter/boli06-1.128.0.3.pgc"), DosPaginas)
            ' The worker reaches the form through Invoke, which needs its handle.
            Dim ventana As IntPtr = f.Handle
            ' The ".Reintento" suffix on the queue entry marks it as a retry of the path before
            ' it.
            CType(Campo(f, "miCola"), Queue).Enqueue(reintento & ".Reintento")
            CType(Campo(f, "miCola"), Queue).Enqueue(p.Dir & "\pgcSplitter\boli06-1.128.0.3.pgc")
            Llamar(f, "productor")
            ' The wait ends only when both files are in pgcOK and the worker has finished, so the
            ' row count is final.
            Programa.Esperar(Function() p.Ficheros("pgcOK").Length = 2 AndAlso Not f.BackgroundWorker2.IsBusy)
            Assert.Equal(2, dt.Rows.Count)
        End Using
    End Sub

    <Fact>
    Public Sub LimpiarLista_BorraLosEnviadosYVaciaLaLista()
        Using p As New Programa(Programa.Ajustes(), False), f As Principal = Formulario(p)
            Dim dt As DataTable = Campo(f, "dt")
            dt.Rows.Add(1, "15/12/2026 10:00:00", "Enviado", "000", True, 0, "x.pgc")
            File.WriteAllText(Path.Combine(p.Dir, "pgcOK/x.pgc"), DosPaginas)
            ' The call runs with TiempoAlmacen at 0, and it is restored to 30 afterwards because
            ' the settings object outlives this test.
            MySettings.Default.TiempoAlmacen = 0
            Llamar(f, "butLimpiar_Click", f.butLimpiar, EventArgs.Empty)
            MySettings.Default.TiempoAlmacen = 30
            Assert.Empty(p.Ficheros("pgcOK"))
            Assert.Equal(0, dt.Rows.Count)
            ' Envios.xml is rewritten with no <Envios> element, that is, with no rows.
            Assert.DoesNotContain("<Envios>", p.Leer("Envios.xml"))
        End Using
    End Sub

    <Fact>
    Public Sub BorrarEnviosPendientes_Si_BorraLosDePgcKO()
        Using p As New Programa(Programa.Ajustes(), False), f As Principal = Formulario(p)
            MySettings.Default.RutaEscucha = Directory.CreateDirectory(Path.Combine(p.Dir, "tmp")).FullName & "\"
            File.WriteAllText(Path.Combine(p.Dir, "pgcKO/boli04-1.128.0.3(01).pgc"), DosPaginas)
            ' The question is answered Yes as it is shown.
            Dim si As New Timer With {.Interval = 200, .Enabled = True}
            AddHandler si.Tick, Sub() Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Text = "Limpiar").ToList().ForEach(Sub(x) x.DialogResult = DialogResult.Yes)
            Llamar(f, "butBorrarEnviosPendientes_Click", f.butBorrarEnviosPendientes, EventArgs.Empty)
            si.Dispose()
            Assert.Empty(p.Ficheros("pgcKO"))
        End Using
    End Sub

    <Fact>
    Public Sub DobleClicEnLaLista_MuestraLaRespuestaCompleta()
        Using p As New Programa(Programa.Ajustes(), False), f As Principal = Formulario(p)
            Dim dt As DataTable = Campo(f, "dt")
            dt.Rows.Add(1, "15/12/2026 10:00:00", "Envío pendiente", "001Servidor caido" & vbCrLf & "Fichero: x.pgc", False, 0, "x.pgc")
            f.dgv.DataSource = dt
            ' CreateControl builds the grid, so the bound row exists before the cell handler reads
            ' it.
            f.CreateControl()
            Llamar(f, "dgv_CellContentClick", f.dgv, New DataGridViewCellEventArgs(0, 0))
            Dim ventana As Form = Application.OpenForms.Cast(Of Form)().First(Function(x) x.Name = "verError")
            ' The window must show the full text, line break included.
            Assert.Equal("001Servidor caido" & vbCrLf & "Fichero: x.pgc", ventana.Controls("txtError").Text)
            ventana.Close()
        End Using
    End Sub

    <Fact>
    Public Sub DocumentoWord_SeConvierteAPdf()
        Using p As New Programa(Programa.Ajustes(), False), f As Principal = Formulario(p)
            ' A minimal RTF document is enough for the conversion.
            File.WriteAllText(Path.Combine(p.Dir, "Informe.rtf"), "{\rtf1\ansi Informe de prueba.\par}")
            f.WordToPdf(Path.Combine(p.Dir, "Informe.rtf"), Path.Combine(p.Dir, "Informe.pdf"))
            ' A PDF file begins with "%PDF-".
            Assert.StartsWith("%PDF-", File.ReadAllText(Path.Combine(p.Dir, "Informe.pdf")))
        End Using
    End Sub

End Class
