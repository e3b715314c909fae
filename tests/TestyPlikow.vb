' The jobs that need no service: convertfiletobase64, imagetoraw, home, aes_encrypt; and the gate in Main.
Public Class TestyPlikow

    <Fact>
    Public Sub Convertfiletobase64_pisze_base64_pliku()
        ' Of the five bytes, 00 01 02 give AAEC, and FA FF, padded with a zero byte, give +v8 and
        ' one '=', so the expected text checks both the '+' of the standard alphabet and the
        ' padding.
        Dim f = Folder()
        File.WriteAllBytes(Path.Combine(f, "we.bin"), New Byte() {0, 1, 2, 250, 255})
        App(f, Nothing, "convertfiletobase64", "we.bin", "wy.txt")
        Assert.Equal("AAEC+v8=", File.ReadAllText(Path.Combine(f, "wy.txt")))
    End Sub

    <Theory>
    <InlineData(False, "")>
    <InlineData(True, "27/10/as.dbf")>
    Public Sub Bez_firmy_albo_w_demo_nic_nie_pisze(ByVal z_firma As Boolean, ByVal znacznik As String)
        ' App asserts exit code 0, so both cases must end normally yet write no wy.txt: the first
        ' has no firma.dbf, the second has one plus an empty 27/10/as.dbf.
        Dim f = Folder(z_firma)
        If znacznik <> "" Then
            Directory.CreateDirectory(Path.Combine(f, "27", "10"))
            File.WriteAllBytes(Path.Combine(f, znacznik), New Byte() {})
        End If
        File.WriteAllText(Path.Combine(f, "we.txt"), "abc")
        App(f, Nothing, "convertfiletobase64", "we.txt", "wy.txt")
        Assert.False(File.Exists(Path.Combine(f, "wy.txt")))
    End Sub

    <Fact>
    Public Sub Imagetoraw_zapisuje_obraz_do_xxx_dat()
        Dim f = Folder()
        Using obraz As New Drawing.Bitmap(7, 5)
            obraz.Save(Path.Combine(f, "obraz.png"), Drawing.Imaging.ImageFormat.Png)
        End Using
        App(f, Nothing, "imagetoraw", "obraz.png")
        ' Reading xxx.dat back with Image.FromFile means it must hold an image that GDI+ can
        ' decode, still 7 by 5.
        Using obraz = Drawing.Image.FromFile(Path.Combine(f, "xxx.dat"))
            Assert.Equal(New Drawing.Size(7, 5), obraz.Size)
        End Using
    End Sub

    ' A published vector (NIST AESAVS, KeySbox, AES-128): under the key 10a58869d74be5a374cf867cfb473859
    ' a zero block encrypts to 6d251e6944b051e04eaa6fb4dbf78465.
    <Fact>
    Public Sub Aes_encrypt_base64_szyfruje_tekst_pliku_kluczem()
        Dim f = Folder()
        ' New Byte(15) is 16 zero bytes, one AES block; the expected base64 decodes to 16 bytes,
        ' so no padding block is added, and c.txt holds the first three ciphertext bytes as
        ' upper-case hex.
        File.WriteAllBytes(Path.Combine(f, "dane.txt"), New Byte(15) {})
        App(f, Nothing, "aes_encrypt", "dane.txt", "10a58869d74be5a374cf867cfb473859", "base64")
        Assert.Equal("bSUeaUSwUeBOqm+02/eEZQ==", File.ReadAllText(Path.Combine(f, "b.txt")))
        Assert.Equal("6D251E", File.ReadAllText(Path.Combine(f, "c.txt")))
    End Sub

    <Fact>
    Public Sub Aes_encrypt_rsa_daje_klucz_publiczny_z_modulu()
        Dim f = Folder()
        ' 128 hex digits make a 64-byte modulus C0 55…55 0E: C0 55 55 gives wFVV, the next 60
        ' bytes of 55 give 80 V, and the lone 0E gives Dg==, hence 82 V in all; c.txt stays 6D251E
        ' though the input is no zero block.
        File.WriteAllText(Path.Combine(f, "modul.txt"), "C0" & New String("5"c, 124) & "0E")
        App(f, Nothing, "aes_encrypt", "modul.txt", "10a58869d74be5a374cf867cfb473859", "rsa")
        Assert.Equal("<RSAKeyValue><Modulus>wF" & New String("V"c, 82) & "Dg==</Modulus><Exponent>AQAB</Exponent></RSAKeyValue>",
                     File.ReadAllText(Path.Combine(f, "b.txt")))
        Assert.Equal("6D251E", File.ReadAllText(Path.Combine(f, "c.txt")))
    End Sub

    <Fact>
    Public Sub Home_zamienia_kropki_na_przecinki_takze_w_ostatniej_kolumnie()
        Dim f = Folder()
        Dim pola As String = String.Join(";", Enumerable.Range(1, 23).Select(Function(i) "p" & i))
        ' The header has 27 fields and each row 23 text fields plus four values, the first row
        ' with a trailing ';'; both rows must end with the three numbers quoted, dots turned to
        ' commas, and the x column not among them.
        File.WriteAllLines(Path.Combine(f, "jazdy.csv"), {String.Join(";", Enumerable.Range(1, 27)),
            pola & ";10.00;x;2.30;12.30;", pola & ";20.50;x;4.71;25.21"})
        App(f, Nothing, "home", "jazdy.csv")
        Dim linie = File.ReadAllLines(Path.Combine(f, "taxify_jazdy.csv"))
        Assert.Equal(3, linie.Length)
        Assert.EndsWith("""10,00"",""2,30"",""12,30""", linie(1))
        Assert.EndsWith("""20,50"",""4,71"",""25,21""", linie(2))
    End Sub

End Class
