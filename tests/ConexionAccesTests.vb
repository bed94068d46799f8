Imports System.IO
Imports Mono.Data.Sqlite

' Each test works in a fresh folder holding a database made from stubs/articulos.sql. The jobs that
' start with the program run the built exe as its users start it (mono, MONO_IOMAP=all, the folder
' as the working folder, the record file's name as the argument); the others call a frmPrincipal.
Public Class ConexionAccesTests

    Private Const Alta As String = "A@2026-12-15@100@Coca Cola 1L@1@2.5@2.75@0@S@Coca@10@2@20@50@1.8@21@2.4@2.18@30@E1@1@1@0@N@"
    Private ReadOnly Carpeta As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Private ReadOnly Base As String = Path.Combine(Carpeta, "DATOS version.mdb")

    Public Sub New()
        Directory.CreateDirectory(Carpeta)
        Consultar(File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "articulos.sql")))
    End Sub

    ' Runs sSql on the folder's database; returns the first row's columns joined by @, or Nothing.
    Private Function Consultar(ByVal sSql As String) As String
        Using Conn As New SqliteConnection("Data Source=" & Base)
            Conn.Open()
            Using Cmd As SqliteCommand = Conn.CreateCommand()
                Cmd.CommandText = sSql
                Using Lector As SqliteDataReader = Cmd.ExecuteReader()
                    If Not Lector.Read() Then Return Nothing
                    Return String.Join("@", Enumerable.Range(0, Lector.FieldCount).Select(Function(i) CStr(Lector(i))))
                End Using
            End Using
        End Using
    End Function

    ' Starts the program on sArchivo after writing sLinea to registro.txt. Where a box is expected,
    ' waits for one titled sTitulo and clicks its OK; then waits for the program to end.
    Private Sub Ejecutar(ByVal sLinea As String, Optional ByVal sTitulo As String = Nothing, Optional ByVal sArchivo As String = "registro.txt")
        File.WriteAllText(Path.Combine(Carpeta, "registro.txt"), sLinea & vbLf)
        Dim Info As New ProcessStartInfo("mono", """" & GetType(frmPrincipal).Assembly.Location & """ " & sArchivo)
        Info.UseShellExecute = False
        Info.WorkingDirectory = Carpeta
        Info.EnvironmentVariables("MONO_IOMAP") = "all"
        Using Programa As Process = Process.Start(Info)
            If sTitulo IsNot Nothing Then CerrarCaja(sTitulo)
            Assert.True(Programa.WaitForExit(30000), "the program did not end")
            Assert.Equal(0, Programa.ExitCode)
        End Using
    End Sub

    Private Sub CerrarCaja(ByVal sTitulo As String)
        Assert.True(Xdotool("search --sync --onlyvisible --name ""^" & sTitulo & "$""") <> "", "no box titled " & sTitulo)
        Xdotool("mousemove --window " & Xdotool("search --sync --onlyvisible --name ""^OK$""") & " 5 5 click 1")
    End Sub

    Private Function Xdotool(ByVal sArgumentos As String) As String
        Dim Info As New ProcessStartInfo("timeout", "30 xdotool " & sArgumentos)
        Info.UseShellExecute = False
        Info.RedirectStandardOutput = True
        Using Herramienta As Process = Process.Start(Info)
            Dim sSalida As String = Herramienta.StandardOutput.ReadToEnd()
            Herramienta.WaitForExit()
            Return sSalida.Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).FirstOrDefault()
        End Using
    End Function

    <Fact>
    Public Sub UnaAltaInsertaLaFila()
        Ejecutar(Alta)
        Assert.Equal(CStr(#12/15/2026#) & Alta.Substring(12).TrimEnd("@"c), Consultar("select * from articulos"))
    End Sub

    <Fact>
    Public Sub UnaModificacionCambiaLaFilaSalvoImprime()
        Ejecutar(Alta)
        Ejecutar("M@2026-12-16@100@Coca Cola 2L@2@3.5@3.75@1@N@Coca2@11@3@21@51@1.9@10.5@2.5@2.19@31@E2@2@2@S@")
        Assert.Equal(CStr(#12/16/2026#) & "@100@Coca Cola 2L@2@3.5@3.75@1@N@Coca2@11@3@21@51@1.9@10.5@2.5@2.19@31@E2@1@2@2@S",
                     Consultar("select * from articulos"))
    End Sub

    <Fact>
    Public Sub UnRegistroIncorrectoMuestraElAvisoYNoEscribe()
        Ejecutar("a" & Alta.Substring(1), "Informe del Sistema")
        Assert.Equal("0", Consultar("select count(*) from articulos"))
    End Sub

    <Fact>
    Public Sub LosErroresSeMuestranYNoEscriben()
        ' A missing file: Err.Number 53 is the box's caption.
        Ejecutar(Alta, "53", "falta.txt")
        Assert.Equal("0", Consultar("select count(*) from articulos"))
        ' A PLU already in the table: SQLite's error shows in fInsertar's box and the row stays.
        Ejecutar(Alta)
        Ejecutar(Alta.Replace("Coca Cola 1L", "Otro"), "")
        Assert.Equal("Coca Cola 1L", Consultar("select Detalle from articulos"))
    End Sub

    <Fact>
    Public Sub Button1ModificaElPlu150000()
        Ejecutar(Alta.Replace("@100@", "@150000@"))
        Dim Caja As Task = Task.Run(Sub() CerrarCaja(""))
        Environment.CurrentDirectory = Carpeta
        ' The form is never shown (its Load ends the program), so PerformClick would not click.
        Dim Boton As Button = CType(New frmPrincipal().Controls("Button1"), Button)
        GetType(Button).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Boton, {EventArgs.Empty})
        Caja.Wait()
        Assert.Equal("Prueba producto@1", Consultar("select Detalle, Imprime from articulos where PLU = '150000'"))
    End Sub

    <Fact>
    Public Sub FModificarArchivosPoneVentaEnElPlu100()
        Ejecutar(Alta)
        Environment.CurrentDirectory = Carpeta
        Assert.True(New frmPrincipal().fModificarArchivos())
        Assert.Equal("1.25", Consultar("select Venta from articulos where PLU = '100'"))
    End Sub

    <Fact>
    Public Sub SAbrirArchivoEscribeCadaLinea()
        File.WriteAllText(Path.Combine(Carpeta, "lineas.txt"), "uno" & vbLf & vbLf & "tres" & vbLf)
        Dim Salida As New StringWriter()
        Dim Anterior As TextWriter = Console.Out
        Environment.CurrentDirectory = Carpeta
        Console.SetOut(Salida)
        Console.SetIn(New StringReader(""))
        Try
            Call New frmPrincipal().sAbrirArchivo("lineas.txt")
        Finally
            Console.SetOut(Anterior)
        End Try
        Assert.Equal("uno" & vbLf & vbLf & "tres" & vbLf, Salida.ToString().Replace(vbCrLf, vbLf))
    End Sub

End Class
