''' <summary>
''' Runs the built program as a separate mono process with /Install, then checks the firewall rule
''' it leaves in a rules file, or the error it prints when that file can't be written. Instalar
''' passes the rules path in FIREWALL_RULES and returns the exit code along with everything written
''' to standard error. Each test then reads that file or that text.
''' </summary>
Public Class InstallTests
    ''' <summary>
    ''' Runs the program with /Install as a user who is not elevated, with the firewall's
    ''' stand-in keeping its rules in Reglas; returns the exit code and what it showed.
    ''' </summary>
    Private Shared Function Instalar(ByVal Reglas As String, ByRef Mostrado As String) As Integer
        Dim Inicio As New ProcessStartInfo("mono", Path.Combine(Banco.Carpeta, "DalnolixVibraCHECKAplication.exe") + " /Install")
        Inicio.UseShellExecute = False
        Inicio.RedirectStandardError = True
        Inicio.EnvironmentVariables("FIREWALL_RULES") = Reglas
        ' Removing STUB_ELEVATED makes the run start without it, whatever the test process
        ' inherited.
        Inicio.EnvironmentVariables.Remove("STUB_ELEVATED")
        Using Programa As Process = Process.Start(Inicio)
            ' Standard error is read to its end before WaitForExit, because waiting first could
            ' stall once the pipe's buffer fills.
            Mostrado = Programa.StandardError.ReadToEnd()
            Programa.WaitForExit()
            Return Programa.ExitCode
        End Using
    End Function

    <Fact>
    Public Sub InstallAddsTheRuleThroughItsElevatedCopy()
        Dim Reglas As String = Path.GetTempFileName()
        Dim Mostrado As String = Nothing
        ' Only the unique path is kept, so the rule the program writes is the file's single line.
        File.Delete(Reglas)
        Assert.Equal(0, Instalar(Reglas, Mostrado))
        Assert.Equal("", Mostrado)
        Dim Regla() As String = File.ReadAllLines(Reglas).Single().Split(ControlChars.Tab)
        Assert.Equal({"VibraCHECK Update", Path.Combine(Banco.Carpeta, "DalnolixVibraCHECKAplication.exe"), "1", "1", "True"}, Regla.Take(5).ToArray())
        File.Delete(Reglas)
    End Sub

    <Fact>
    Public Sub InstallShowsCode2000WhenTheElevatedCopyIsRefusedToo()
        Dim Mostrado As String = Nothing
        Assert.Equal(0, Instalar(Path.Combine(Path.GetTempPath(), "no-such-folder", "rules.txt"), Mostrado))
        Assert.Contains("VibraCHECK Update 10.0: No se pudo configurar el firewall adecuadamente", Mostrado)
        Assert.Contains("Codigo de error: 2000", Mostrado)
    End Sub
End Class
