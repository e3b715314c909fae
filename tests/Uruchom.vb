' Runs App.exe as the accounting program does: in a fresh folder holding a copy of the build output
' and an empty firma.dbf, as working folder, with LANG=pl_PL.UTF-8 and MONO_IOMAP=all.
Public Module Uruchom
    ' src/bin/<konfiguracja>/net48, beside this project's tests/bin/<konfiguracja>/net48
    Public ReadOnly Wyjscie As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "src", "bin",
        New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory).Parent.Name, "net48"))

    Public Function Folder(Optional ByVal z_firma As Boolean = True) As String
        Dim f As String = Path.Combine(Path.GetTempPath(), "app_" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(f)
        For Each plik As String In Directory.GetFiles(Wyjscie)
            File.Copy(plik, Path.Combine(f, Path.GetFileName(plik)))
        Next
        If z_firma Then File.WriteAllBytes(Path.Combine(f, "firma.dbf"), New Byte() {})
        Return f
    End Function

    ' Runs App.exe in the folder (SERWER for the replacement of the services, if given); gives its standard output.
    Public Function App(ByVal f As String, ByVal serwer As String, ParamArray argumenty() As String) As String
        Dim start As New ProcessStartInfo("mono", "App.exe " & String.Join(" ", argumenty)) With {
            .WorkingDirectory = f, .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True}
        start.EnvironmentVariables("LANG") = "pl_PL.UTF-8"
        start.EnvironmentVariables("MONO_IOMAP") = "all"
        If serwer IsNot Nothing Then start.EnvironmentVariables("SERWER") = serwer
        Using p As Process = Process.Start(start)
            Dim bledy = p.StandardError.ReadToEndAsync()
            Dim wynik As String = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Assert.True(p.ExitCode = 0, bledy.Result)
            Return wynik
        End Using
    End Function
End Module
