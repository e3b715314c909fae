' Starts the replacement for the public services (stubs/, Stubs.exe beside App.exe) on a free port
' of 127.0.0.1, for the tests of the "uslugi" collection; Adres is what SERWER gets.
Public Class Uslugi
    Implements IDisposable

    Public ReadOnly Adres As String
    Private ReadOnly serwer As Process

    Public Sub New()
        Dim wolny As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        wolny.Start()
        Dim port As Integer = CType(wolny.LocalEndpoint, Net.IPEndPoint).Port
        wolny.Stop()
        serwer = Process.Start(New ProcessStartInfo("mono", "Stubs.exe " & port) With {
            .WorkingDirectory = Wyjscie, .UseShellExecute = False, .RedirectStandardOutput = True})
        Assert.Equal("gotowy", serwer.StandardOutput.ReadLine())
        Adres = "http://127.0.0.1:" & port
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        serwer.Kill()
        serwer.WaitForExit()
    End Sub
End Class

<CollectionDefinition("uslugi")>
Public Class KolekcjaUslug
    Implements ICollectionFixture(Of Uslugi)
End Class
