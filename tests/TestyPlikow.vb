Imports System.IO
Imports Xunit

' The jobs that need no service: convertfiletobase64, imagetoraw, home, aes_encrypt; and the gate in Main.
Public Class TestyPlikow

    <Fact>
    Public Sub Convertfiletobase64_pisze_base64_pliku()
        Dim f = Folder()
        File.WriteAllBytes(Path.Combine(f, "we.bin"), New Byte() {0, 1, 2, 250, 255})
        App(f, Nothing, "convertfiletobase64", "we.bin", "wy.txt")
        Assert.Equal("AAEC+v8=", File.ReadAllText(Path.Combine(f, "wy.txt")))
    End Sub

    <Theory>
    <InlineData(False, "")>
    <InlineData(True, "27/10/as.dbf")>
    Public Sub Bez_firmy_albo_w_demo_nic_nie_pisze(ByVal z_firma As Boolean, ByVal znacznik As String)
        Dim f = Folder(z_firma)
        If znacznik <> "" Then
            Directory.CreateDirectory(Path.Combine(f, "27", "10"))
            File.WriteAllBytes(Path.Combine(f, znacznik), New Byte() {})
        End If
        File.WriteAllText(Path.Combine(f, "we.txt"), "abc")
        App(f, Nothing, "convertfiletobase64", "we.txt", "wy.txt")
        Assert.False(File.Exists(Path.Combine(f, "wy.txt")))
    End Sub

End Class
