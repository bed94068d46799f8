Imports System.IO

' Runs the built program as its users start it: mono, MONO_IOMAP=all, the test's own folder as the
' working folder and the record file's name as the argument.
Public Class ArranqueTests

    Private ReadOnly Carpeta As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())

    Public Sub New()
        Directory.CreateDirectory(Carpeta)
    End Sub

    ' Starts the program on a file holding sLinea, clicks OK on the box titled sTitulo and waits
    ' for the program to end.
    Private Sub Ejecutar(ByVal sLinea As String, ByVal sTitulo As String)
        File.WriteAllText(Path.Combine(Carpeta, "registro.txt"), sLinea & vbLf)
        Dim Info As New ProcessStartInfo("mono", """" & GetType(frmPrincipal).Assembly.Location & """ registro.txt")
        Info.UseShellExecute = False
        Info.WorkingDirectory = Carpeta
        Info.EnvironmentVariables("MONO_IOMAP") = "all"
        Using Programa As Process = Process.Start(Info)
            Assert.True(Xdotool("search --sync --onlyvisible --name ""^" & sTitulo & "$""") <> "", "no box titled " & sTitulo)
            Xdotool("mousemove --window " & Xdotool("search --sync --onlyvisible --name ""^OK$""") & " 5 5 click 1")
            Assert.True(Programa.WaitForExit(30000), "the program did not end")
        End Using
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
    Public Sub UnRegistroIncorrectoMuestraElAviso()
        Ejecutar("X@2026-12-15@100@", "Informe del Sistema")
    End Sub

End Class
