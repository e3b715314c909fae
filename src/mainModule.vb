Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Security.Cryptography
Imports System.Math
Imports System.Net
Imports System.Web
Imports System.Drawing
Imports System.Drawing.Graphics
Imports System.Drawing.Drawing2D

Module mainModule


    Dim nazwa_firmy_xxx As String
    Dim nip_kraj As String

    Dim regon As String

    Dim M_tatuaz As String ' tatuaż palca
    Dim plik_dbf As String
    Dim M_nr_rzezni As String ' Miejsce uboju
    Dim M_nr_id As String
    Dim M_data_dec As String ' Data Deklaracji 
    Dim M_nr_partii As String

    ''' <summary>
    ''' Sleep's Long argument is narrowed to the Integer overload of Thread.Sleep. A value outside
    ''' Int32 range throws OverflowException instead of sleeping.
    ''' </summary>
    Public Sub Sleep(ByVal dwMilliseconds As Long)
        Threading.Thread.Sleep(dwMilliseconds)
    End Sub
    Dim sciezka_do_pliku As String

    Dim rd As String ' czy umie czytać
    Dim nrd As String ' czy umie pisać
    Dim data As String
    Dim odb As String ' Typ odbiorcy
    Dim ilosc_poj As String

    Dim P00 As String
    Dim P01_1 As String
    Dim P01_2 As String
    Dim P01_3 As String
    Dim P01_4 As String
    Dim P01_5 As String

    Dim P02_1 As String
    Dim P02_2 As String
    Dim P02_3 As String
    Dim P02_4 As String
    Dim P02_5 As String

    Dim P03_1 As String
    Dim P03_2 As String

    Dim P04 As String
    Dim P05 As String
    Dim P06_01 As String
    Dim P06_02 As String
    Dim P06_03 As String
    Dim P06_04 As String
    Dim P06_05 As String
    Dim P06_06 As String
    Dim P06_07 As String
    Dim P06_08 As String
    Dim P06_09 As String
    Dim P06_10 As String
    Dim P06_11 As String
    Dim P06_12 As String
    Dim P111 As String
    Dim P13 As String
    Dim P15 As String
    Dim P16_1 As String
    Dim P16_2 As String
    Dim P18_1 As String
    Dim P18_2 As String

    Dim P21 As String
    Dim P22 As String


    Dim wartosc_razem, wartosc_netto, wartosc_zakupu ' stany magazynowe

    Public jaki_raport As String = ""
    Dim kolor1 As String = "216;228;248"
    Dim ilosc_kopii As String = "1"
    Public drukowac_na_drukarke As String = ""
    Dim druk_tylko_hdi As String = ""
    Public FirstPoint = 0
    Public FirstPoint2 = 0
    Dim szubryt As Boolean = False

    Dim yPosition As Single = 0
    Dim lp As Short = 0
    Dim strona As Short = 0
    Dim f As Short = 0
    Public demo As Boolean = False

    ''' <summary>
    ''' Entry point. It reads a command name and up to four arguments from the process command line
    ''' and routes them to wykonaj_polecenie. Results go to files or the console and nothing is
    ''' returned.
    ''' </summary>
    Sub Main(ByVal cmdArgs() As String)

        Dim par1 As String
        Dim par2 As String
        Dim par3 As String
        Dim par4 As String
        Dim par5 As String

        ' GetCommandLineArgs puts the executable path at element 0, so the counter below sees real
        ' arguments from nr = 2 onward.
        Dim cmdArgs2() As String = System.Environment.GetCommandLineArgs
        Dim parametr As String = ""
        Dim nr As Short = 0
        Dim param1 As String = "" ' nazwa tabeli
        For Each cmdArg2 As String In cmdArgs2
            nr += 1
            parametr = cmdArg2
            If nr = 2 Then par1 = parametr
            If nr = 3 Then par2 = parametr
            If nr = 4 Then par3 = parametr
            If nr = 5 Then par4 = parametr
            If nr = 6 Then par5 = parametr
            param1 = param1 & " " & parametr
        Next cmdArg2

        demo = False
        ' Demo mode switches on past a fixed cutoff date, or when a marker file exists under the
        ' startup folder. Today's date is formatted and re-parsed with CDate, so the comparison
        ' depends on how the current culture reads the "yyyy.MM.dd" text. Or evaluates both sides,
        ' so the file check runs every time.
        If CDate(Format(Now, "yyyy.MM.dd")) > Convert.ToDateTime("2027.09.30") Or IO.File.Exists(Application.StartupPath & "/27/10/as.dbf") = True Then demo = True

        ' firma.dbf is looked up relative to the current working directory, not the startup
        ' folder. Without it, or in demo mode, the program ends with no output and no message.
        If File.Exists("firma.dbf") = True And demo = False Then
            ' Lower-casing makes command names case-insensitive. A name not listed below falls
            ' through the Select and nothing happens.
            par1 = LCase(par1)
            Select Case par1
                Case "nip" : wykonaj_polecenie(par1, par2, par3, par4, par5)
                Case "waluta" : wykonaj_polecenie(par1, par2, par3, par4, par5)
                Case "czynny_nip" : wykonaj_polecenie(par1, par2, par3, par4, par5)
                Case "convertfiletobase64" : wykonaj_polecenie(par1, par2, par3, par4, par5)
                Case "imagetoraw" : wykonaj_polecenie(par1, par2, par3, par4, par5)
                Case "home" : wykonaj_polecenie(par1, par2, par3, par4, par5)
                Case "bank" : wykonaj_polecenie(par1, par2, par3, par4, par5)
                Case "aes_encrypt" : wykonaj_polecenie(par1, par2, par3, par4, par5)
            End Select
        Else
        End If

    End Sub
    ''' <summary>
    ''' Second dispatch on the same command name. The parameters are untyped Objects, so each branch
    ''' converts them as it needs (CStr, tylko_cyfry), and the output file name is usually par3.
    ''' </summary>
    Function wykonaj_polecenie(par1, par2, par3, par4, par5)
        Select Case par1.ToString.ToLower

            Case "nip"
                If Len(par2) > 0 Then
                    ' Only an upper-case first letter marks a foreign VAT number. Example
                    ' "DE-123456789": removing dashes gives "DE123456789", so the country is "DE"
                    ' and the number "123456789" goes to the EU VIES lookup. Anything else, e.g.
                    ' "123-456-32-18", is cut to the digits "1234563218" for the domestic register
                    ' lookup, where par4 is a bank account or "false".
                    If nalezy(Mid(par2, 1, 1), "QWERTYUIOPASDFGHJKLZXCVBNM") Then
                        Dim nip_kraj As String = Mid(par2.Replace("-", ""), 1, 2)
                        Dim nip As String = par2.Replace("-", "")
                        wyszukiwarka_vies(nip_kraj, Mid(nip, 3, Len(nip) - 2), par3)
                    Else
                        wyszukiwarka_nip(tylko_cyfry(par2), par3, par4)
                    End If
                End If
            Case "waluta"
                ' par2 is the currency code as it appears in the rate table (e.g. "EUR"), par3 the
                ' date as dd.MM.yyyy, and par4 the output file name relative to the startup
                ' folder.
                pobierz_kurs_z_neta(par2, par3, par4)
            Case "czynny_nip"
                nip_czynny(tylko_cyfry(par2), par3)
            Case "convertfiletobase64"
                ConvertFileToBase64(CStr(par2), CStr(par3))
            Case "imagetoraw"
                ' The image's encoded bytes are written to xxx.dat in the current directory; the
                ' returned array is discarded here.
                GetRawImageData(Image.FromFile(par2))
            Case "home"
                csv_to_jpk(CStr(par2))
            Case "bank"
                ' This is the only command that prints to standard output. The message is empty
                ' when the response contains neither marker.
                Console.WriteLine(Podatnik_Info_bank(CStr(par2), CStr(par3)))
            Case "aes_encrypt"
                AES_Encrypt(CStr(par2), CStr(par3), CStr(par4))
        End Select

    End Function


    ''' <summary>
    ''' Blocks the calling thread for five seconds and does nothing else.
    ''' </summary>
    Public Sub b1_click()

        Sleep(5000)


    End Sub

    ''' <summary>
    ''' Asks the public white-list API whether account nr_bank belongs to taxpayer sNIP on today's
    ''' date (yyyy-MM-dd), and maps the answer to a Polish message.
    ''' </summary>
    Function Podatnik_Info_bank(ByVal sNIP As String, ByVal nr_bank As String) As String

        Dim script As Object = CreateObject("MSScriptControl.ScriptControl")
        script.Language = "JScript"

        Dim url As String = adres_uslugi("https://wl-api.mf.gov.pl/api/check/nip/" + sNIP + "/bank-account/" + nr_bank + "?date=" + Format(Now, "yyyy-MM-dd"))

        ' WinHttp is opened synchronously (third argument False), so send returns only after the
        ' response has arrived, and WaitForResponse returns at once.
        Dim req As Object = CreateObject("WinHttp.WinHttpRequest.5.1")
        Dim sOut As String
        With req
            .Open("Get", url, False)
            .SetRequestHeader("User-Agent", "Mozilla/5.0 (Windows NT 10.0; Win64")
            .SetRequestHeader("Accept", "application/json")
            .send()
            .WaitForResponse()

            sOut = .ResponseText
        End With


        ' The test is a substring search over the whole upper-cased body, with "TAK" checked
        ' first. A body containing both strings yields the positive message; one with neither
        ' returns "".
        If sOut.ToUpper.Contains("TAK") Then Return "Numer bankowy znajduje się na białej liście"
        If sOut.ToUpper.Contains("NIE") Then Return "Numer bankowy NIE znajduje się na białej liście"
        Return ""

    End Function

    ''' <summary>
    ''' Writes its results to b.txt and c.txt in the current directory. First comes either the AES
    ''' ciphertext of the file's text or an RSA public-key XML; then, in every case, a six-hex-digit
    ''' check value of the key.
    ''' </summary>
    Public Function AES_Encrypt(filename As String, pass As String, base64 As String) As String
        Dim zawartosc As String = ""

        ' A missing input file leaves the content empty rather than failing.
        If IO.File.Exists(filename) Then zawartosc = IO.File.ReadAllText(filename)

        ' Earlier outputs are removed first, so a failure later in the method cannot leave the
        ' results of a previous run behind.
        If IO.File.Exists("b.txt") Then IO.File.Delete("b.txt")
        If IO.File.Exists("c.txt") Then IO.File.Delete("c.txt")
        ' Hex for 65537, the usual RSA public exponent.
        Dim exponent = "010001"

        Dim ciphertext As String

        ' Only the exact lower-case value "base64" selects AES; every other value takes the RSA
        ' branch.
        If base64 = "base64" Then
            ' AES-128 in ECB mode with zero padding. The key is pass read as hex, two digits per
            ' byte. Plaintext is filled with 0x00 up to a multiple of 16, so 20 input bytes give
            ' 32 bytes of ciphertext.
            Dim aes2 As New RijndaelManaged With {
            .BlockSize = 128, 'aes128
            .KeySize = 128,
            .Key = HexStringToBytes(pass),
            .Mode = CipherMode.ECB,
            .Padding = PaddingMode.Zeros
       }
            ' ASCII encoding turns any non-ASCII character of the file into '?' before encryption.
            Dim ttt As Byte() = Encoding.ASCII.GetBytes(zawartosc)

            Using encryptor = aes2.CreateEncryptor()
                ' The encryption takes place here
                Dim result = encryptor.TransformFinalBlock(ttt, 0, ttt.Length)
                ' The ciphertext goes from bytes to hex to Base64; the two steps together equal a
                ' direct Base64 encoding of the bytes.
                ciphertext = HexToBase64(BytesToHexString(result))
            End Using
            IO.File.WriteAllText("b.txt", ciphertext)
        Else
            Dim csp As New System.Security.Cryptography.RSACryptoServiceProvider(2048)

            ' The file content is taken as the hex modulus and wrapped, with the fixed exponent,
            ' into RSA key XML. Loading it replaces the 2048-bit key the constructor generated,
            ' and the public part is written back to b.txt.
            csp.FromXmlString(
           "<RSAKeyValue>" +
           "<Modulus>" + HexToBase64(CStr(toU32hex(zawartosc))) + "</Modulus>" +
           "<Exponent>" + HexToBase64(exponent) + "</Exponent>" +
           "</RSAKeyValue>"
    )
            Dim StringKey = HexStringToBytes(pass)

            IO.File.WriteAllText("b.txt", csp.ToXmlString(False))
        End If


        ' Same cipher settings as the Base64 branch, rebuilt here so the check value is computed
        ' in both modes.
        Dim aes As New RijndaelManaged With {
        .BlockSize = 128, 'aes128
        .KeySize = 128,
        .Key = HexStringToBytes(pass),
        .Mode = CipherMode.ECB,
        .Padding = PaddingMode.Zeros
        }

        ' The key is used to encrypt one all-zero block, and the first three bytes of the result
        ' (six hex digits) are kept. This is the common key check value (KCV) construction.
        Dim plaintext As Byte() = HexStringToBytes("00000000000000000000000000000000") ' plaintext with 16 bytes of zeroes

        Dim tt As String

        Using encryptor = aes.CreateEncryptor()
            ' The encryption takes place here
            Dim result = encryptor.TransformFinalBlock(plaintext, 0, plaintext.Length)
            tt = BytesToHexString(result)
        End Using
        IO.File.WriteAllText("c.txt", Mid(tt, 1, 6))
        If IO.File.Exists(filename) Then
        End If

    End Function
    ''' <summary>
    ''' Upper-case hex, two digits per byte: {0x0A, 0xFF} gives "0AFF".
    ''' </summary>
    Private Function BytesToHexString(bytes As Byte()) As String
        Dim hexString = New StringBuilder()
        For i = 0 To bytes.Length - 1
            hexString.Append(bytes(i).ToString("X2"))
        Next
        Return hexString.ToString()
    End Function
    ''' <summary>
    ''' Reads two hex digits per byte from the start. An odd-length string makes the final Substring
    ''' throw.
    ''' </summary>
    Private Function HexStringToBytes(hexString As String) As Byte()
        Dim bytes As List(Of Byte) = New List(Of Byte)()
        For i = 0 To hexString.Length - 1 Step 2
            bytes.Add(Convert.ToByte(hexString.Substring(i, 2), 16))
        Next
        Return bytes.ToArray()
    End Function
    ''' <summary>
    ''' The array holds n/2 bytes; CInt rounds half to even, so odd lengths are not rejected up
    ''' front. "0AFF" gives "Cv8=". Any parse error returns the string "-1" instead of throwing.
    ''' </summary>
    Private Function HexToBase64(strInput As String) As String
        Try
            Dim bytes = New Byte(CInt(strInput.Length / 2 - 1)) {}
            For i = 0 To bytes.Length - 1
                bytes(i) = Convert.ToByte(strInput.Substring(i * 2, 2), 16)
            Next
            Return Convert.ToBase64String(bytes)
        Catch ex As Exception
            Return "-1"
        End Try
    End Function


    ''' <summary>
    ''' Left-pads an odd-length string with one '0' before splitting it into bytes: "ABC" becomes
    ''' "0ABC", giving {0x0A, 0xBC}.
    ''' </summary>
    Private Function toByte(Shex As String) As List(Of Byte)
        Dim Lst As New List(Of Byte)
        Dim reszta As Integer = Shex.Length Mod 2
        If reszta <> 0 Then
            Shex = Shex.PadLeft((Shex.Length + 2) - reszta, "0"c)
        End If
        For i As Integer = 0 To Shex.Length - 1 Step 2
            Lst.Add(Convert.ToByte(Shex.Substring(i, 2), 16))
        Next
        Return Lst
    End Function
    ''' <summary>
    ''' Pads to a multiple of 8 hex digits, then reads big-endian 32-bit words: "12345" becomes
    ''' "00012345", one value 0x12345.
    ''' </summary>
    Private Function toU32(Shex As String) As List(Of UInt32)
        Dim Lst As New List(Of UInt32)
        Dim reszta As Integer = Shex.Length Mod 8
        If reszta <> 0 Then
            Shex = Shex.PadLeft((Shex.Length + 8) - reszta, "0"c)
        End If
        For i As Integer = 0 To Shex.Length - 1 Step 8
            Lst.Add(Convert.ToUInt32(Shex.Substring(i, 8), 16))
        Next
        Return Lst
    End Function
    ''' <summary>
    ''' Left-pads to an even length and returns the padded text rebuilt pair by pair, so "ABC"
    ''' returns "0ABC". An empty input returns Nothing, because wynik is never assigned.
    ''' </summary>
    Private Function toU32hex(Shex As String)
        Dim reszta As Integer = Shex.Length Mod 2
        If reszta <> 0 Then
            Shex = Shex.PadLeft((Shex.Length + 2) - reszta, "0"c)
        End If
        Dim wynik As String
        For i As Integer = 0 To Shex.Length - 1 Step 2
            wynik += Shex.Substring(i, 2)
        Next
        Return wynik
    End Function
    ''' <summary>
    ''' Same as toU32, but with 16 hex digits per 64-bit value.
    ''' </summary>
    Private Function toU64(Shex As String) As List(Of UInt64)
        Dim Lst As New List(Of UInt64)
        Dim reszta As Integer = Shex.Length Mod 16
        If reszta <> 0 Then
            Shex = Shex.PadLeft((Shex.Length + 16) - reszta, "0"c)
        End If
        For i As Integer = 0 To Shex.Length - 1 Step 16
            Lst.Add(Convert.ToUInt64(Shex.Substring(i, 16), 16))
        Next
        Return Lst
    End Function

    ''' <summary>
    ''' Same output as BytesToHexString, with the builder pre-sized to two characters per byte.
    ''' </summary>
    Private Function Bytes_To_String2(ByVal bytes_Input As Byte()) As String
        Dim x As System.Text.StringBuilder = New System.Text.StringBuilder(bytes_Input.Length * 2)
        For Each b As Byte In bytes_Input
            x.Append(b.ToString("X02"))
        Next
        Return x.ToString
    End Function
    ''' <summary>
    ''' Parses comma-separated decimal numbers, one byte each: "1,2,255" gives {1, 2, 255}. A value
    ''' above 255, or non-numeric text, makes CByte throw.
    ''' </summary>
    Private Function HexStringToByteArray(ByVal HexString As String) As Byte()
        Dim hexstr() As String = Split(HexString, ",")
        Dim barray(hexstr.Length - 1) As Byte
        For i As Integer = 0 To hexstr.Length - 1
            Dim byteval As Byte = CByte(hexstr(i))
            barray.SetValue(byteval, i)
        Next
        Return barray
    End Function

    ''' <summary>
    ''' Repeated division by 16 builds the digits right to left, using 48+v for 0-9 and 55+v for
    ''' A-F. For 255 this gives "F" then "F", so the result is "FF". Zero and negative inputs return
    ''' "0".
    ''' </summary>
    Private Function DecimalToHexadecimal(ByVal dec As Integer) As String
        If dec < 1 Then Return "0"
        Dim hex As String, value As Integer

        value = dec
        hex = String.Empty

        While dec > 0
            value = dec Mod 16

            If value < 10 Then
                hex = hex.Insert(0, Convert.ToChar(value + 48).ToString())
            Else
                hex = hex.Insert(0, Convert.ToChar(value + 55).ToString())
            End If

            ' Int floors the quotient before CInt, so for positive values this divides exactly
            ' like integer division.
            dec = CInt(Int(dec / 16))
        End While

        Return hex
    End Function

    ''' <summary>
    ''' Decrypts Base64 input with AES in ECB mode. The key is the raw ASCII bytes of pass, so a
    ''' legal key is 16, 24 or 32 characters, and padding stays at the RijndaelManaged default,
    ''' PKCS7. Any failure is swallowed, and the function then returns Nothing.
    ''' </summary>
    Function AES_Decrypt(ByVal input As String, ByVal pass As String) As String
        Dim AES As New System.Security.Cryptography.RijndaelManaged
        Dim Hash_AES As New System.Security.Cryptography.MD5CryptoServiceProvider
        Dim decrypted As String = ""
        Try
            AES.Key = System.Text.Encoding.ASCII.GetBytes(pass)
            AES.Mode = CipherMode.ECB
            Dim AESDecrypter As System.Security.Cryptography.ICryptoTransform = AES.CreateDecryptor
            Dim Buffer As Byte() = Convert.FromBase64String(input)
            decrypted = System.Text.Encoding.ASCII.GetString(AESDecrypter.TransformFinalBlock(Buffer, 0, Buffer.Length))
            Return decrypted
        Catch ex As Exception

        End Try
    End Function


    ''' <summary>
    ''' Converts a semicolon-separated export in the startup folder, whose first row is a header,
    ''' into a comma-separated, fully quoted file. The output is named "taxify_" plus the input name
    ''' and written as UTF-8 in the current directory. A missing input file jumps to NN and nothing
    ''' is written.
    ''' </summary>
    Private Function csv_to_jpk(ByVal plik_txt As String)
        If File.Exists(Application.StartupPath & "\" & plik_txt) Then
        Else
            GoTo NN
        End If

        Dim i As Integer = 0
        Dim s1 As String = ""
        Dim s2 As String = ""
        Dim s12 As String = ""
        Dim s13 As String = ""
        Dim s14 As String = ""
        Dim s15 As String = ""

        Dim par15 As String = ""
        Dim par16 As String = ""

        Dim c1 As String = ""
        Dim c2 As String = ""
        Dim c3 As String = ""
        Dim c4 As String = ""
        Dim c5 As String = ""
        Dim c6 As String = ""
        Dim c7 As String = ""
        Dim c8 As String = ""
        Dim c9 As String = ""
        Dim c10 As String = ""
        Dim c11 As String = ""
        Dim c12 As String = ""
        Dim c13 As String = ""
        Dim c14 As String = ""
        Dim c15 As String = ""
        Dim c16 As String = ""
        Dim c17 As String = ""
        Dim c18 As String = ""

        Dim x1 As String = ""

        ' The input is read in the system's ANSI code page.
        Dim fs As New System.IO.StreamReader(Application.StartupPath & "\" & plik_txt, System.Text.Encoding.Default)
        Dim C_me As New System.IO.FileStream("taxify_" & plik_txt, System.IO.FileMode.Create, System.IO.FileAccess.Write)
        Dim C_sw2 As New System.IO.StreamWriter(C_me, System.Text.Encoding.UTF8)
        ' Seventeen output columns; each data row below writes the same seventeen quoted fields,
        ' and some of them are always empty.
        C_sw2.Write("""Numer faktury"",""Data"",""Kierowca"",""Adres odbioru"",""Metoda płatności"",""Data przejazdu"",""Odbiorca"",""Adres odbiorcy"",""Numer REGON"",""NIP odbiorcy"",""Nazwa Firmy (Kierowca)"",""Adres firmy (Ulica, Numer, Kod pocztowy, Kraj)"",""REGON"",""NIP"",""Cena netto"",""VAT"",""Cena brutto""" & vbCrLf)


        Dim linia As String = fs.ReadLine
        ' The first ReadLine consumes the header; this second one fetches the first data row.
        linia = fs.ReadLine ' pomijam pierwszą linię

        Do Until linia Is Nothing

            Dim nn As Integer

            ' Each statement takes the text before the next ';' (at returns its 1-based position)
            ' and cuts the line just after it, so fields are consumed strictly left to right. The
            ' target variables follow the input column order, not the output order. When no ';' is
            ' left, at gives 0 and the variable keeps its value from the previous row.
            nn = at(";", linia) : If nn > 0 Then c1 = Mid(linia, 1, nn - 1) : linia = Mid(linia, nn + 1, Len(linia) - nn)
            ' zamien_daty reorders a timestamp such as "YYYY-MM-DD hh:mm:ss" into "DD.MM.YYYY
            ' hh:mm".
            nn = at(";", linia) : If nn > 0 Then c2 = CStr(zamien_daty(Mid(linia, 1, nn - 1))) : linia = Mid(linia, nn + 1, Len(linia) - nn)
            nn = at(";", linia) : If nn > 0 Then c6 = CStr(zamien_daty(Mid(linia, 1, nn - 1))) : linia = Mid(linia, nn + 1, Len(linia) - nn)
            nn = at(";", linia) : If nn > 0 Then s1 = Mid(linia, 1, nn - 1) : linia = Mid(linia, nn + 1, Len(linia) - nn)
            nn = at(";", linia) : If nn > 0 Then c7 = Mid(linia, 1, nn - 1) : linia = Mid(linia, nn + 1, Len(linia) - nn)
            nn = at(";", linia) : If nn > 0 Then s2 = Mid(linia, 1, nn - 1) : linia = Mid(linia, nn + 1, Len(linia) - nn)
            nn = at(";", linia) : If nn > 0 Then c8 = Mid(linia, 1, nn - 1) : linia = Mid(linia, nn + 1, Len(linia) - nn)
            nn = at(";", linia) : If nn > 0 Then s12 = Mid(linia, 1, nn - 1) : linia = Mid(linia, nn + 1, Len(linia) - nn)
            nn = at(";", linia) : If nn > 0 Then c13 = Mid(linia, 1, nn - 1) : linia = Mid(linia, nn + 1, Len(linia) - nn)
            nn = at(";", linia) : If nn > 0 Then c12 = Mid(linia, 1, nn - 1) : linia = Mid(linia, nn + 1, Len(linia) - nn)
            nn = at(";", linia) : If nn > 0 Then s14 = Mid(linia, 1, nn - 1) : linia = Mid(linia, nn + 1, Len(linia) - nn)
            nn = at(";", linia) : If nn > 0 Then s15 = Mid(linia, 1, nn - 1) : linia = Mid(linia, nn + 1, Len(linia) - nn)
            nn = at(";", linia) : If nn > 0 Then c9 = Mid(linia, 1, nn - 1) : linia = Mid(linia, nn + 1, Len(linia) - nn)
            nn = at(";", linia) : If nn > 0 Then c10 = Mid(linia, 1, nn - 1) : linia = Mid(linia, nn + 1, Len(linia) - nn)
            nn = at(";", linia) : If nn > 0 Then s2 = Mid(linia, 1, nn - 1) : linia = Mid(linia, nn + 1, Len(linia) - nn)
            nn = at(";", linia) : If nn > 0 Then c3 = Mid(linia, 1, nn - 1) : linia = Mid(linia, nn + 1, Len(linia) - nn)
            ' Only digits are kept from this column; it fills the NIP output column.
            nn = at(";", linia) : If nn > 0 Then c14 = CStr(tylko_cyfry(Mid(linia, 1, nn - 1))) : linia = Mid(linia, nn + 1, Len(linia) - nn)
            nn = at(";", linia) : If nn > 0 Then c4 = Mid(linia, 1, nn - 1) : linia = Mid(linia, nn + 1, Len(linia) - nn)
            nn = at(";", linia) : If nn > 0 Then c5 = Mid(linia, 1, nn - 1) : linia = Mid(linia, nn + 1, Len(linia) - nn)
            nn = at(";", linia) : If nn > 0 Then c15 = Mid(linia, 1, nn - 1) : linia = Mid(linia, nn + 1, Len(linia) - nn)
            nn = at(";", linia) : If nn > 0 Then c11 = Mid(linia, 1, nn - 1) : linia = Mid(linia, nn + 1, Len(linia) - nn)
            nn = at(";", linia) : If nn > 0 Then c16 = Mid(linia, 1, nn - 1) : linia = Mid(linia, nn + 1, Len(linia) - nn)
            nn = at(";", linia) : If nn > 0 Then par15 = Mid(linia, 1, nn - 1) : linia = Mid(linia, nn + 1, Len(linia) - nn)

            ' Amounts get decimal commas: "12.50" becomes "12,50".
            nn = at(";", linia) : If nn > 0 Then x1 = CStr(kropka_na_przecinek(Mid(linia, 1, nn - 1))) : linia = Mid(linia, nn + 1, Len(linia) - nn)

            nn = at(";", linia) : If nn > 0 Then par16 = Mid(linia, 1, nn - 1) : linia = Mid(linia, nn + 1, Len(linia) - nn)

            nn = at(";", linia) : If nn > 0 Then c17 = CStr(kropka_na_przecinek(Mid(linia, 1, nn - 1))) : linia = Mid(linia, nn + 1, Len(linia) - nn)

            ' The last column may have no trailing ';', so whatever remains of the line is taken
            ' whole.
            nn = at(";", linia) : If nn > 0 Then c18 = CStr(kropka_na_przecinek(Mid(linia, 1, nn - 1))) : linia = Mid(linia, nn + 1, Len(linia) - nn) Else c18 = CStr(kropka_na_przecinek(linia))

            ' Trim drops the spaces left by empty parts, so joining "" and "X" gives "X". Column 4
            ' combines c3, c4, c5 and c11, and column 8 repeats c4, c5 and c11. Columns 5, 9, 13
            ' and 14 are written empty.
            C_sw2.Write("""" & c1 & """,""" & c2 & """,""" & Trim(c7 & " " & c8) & """,""" & Trim(c3 & " " & c4 & " " & c5 & " " & c11) & """,""""," & """" & c6 & """,""" & Trim(c9 & " " & c10) & """,""" & Trim(c4 & " " & c5 & " " & c11) & """,""""," & """" & c14 & """,""" & c13 & """,""" & c12 & """,""""," & """""," & """" & x1 & """,""" & c17 & """,""" & c18 & """" & ControlChars.CrLf)

            i += 1
            linia = fs.ReadLine
        Loop

        fs.Close()
        ' Closing the writer also closes the underlying FileStream C_me; until then the output is
        ' buffered.
        C_sw2.Close()

NN:
    End Function

    ''' <summary>
    ''' Re-encodes the image in its source format (RawFormat), so the bytes are encoded file data,
    ''' not a pixel buffer. They are both written to xxx.dat and returned.
    ''' </summary>
    Private Function GetRawImageData(img As Image) As Byte()
        Using ms = New MemoryStream()
            img.Save(ms, img.RawFormat)
            IO.File.WriteAllBytes("xxx.dat", ms.ToArray)

            Return ms.ToArray()
        End Using

    End Function

    ''' <summary>
    ''' Downloads the central bank's index of rate tables for the requested year and finds the
    ''' newest table-A entry on or before the date, up to six days back. It then downloads that
    ''' table and writes the rate of currency xwaluta to par4. Any download failure jumps to ZZ1 and
    ''' no output file is created.
    ''' </summary>
    Function pobierz_kurs_z_neta(ByVal xwaluta, ByVal xdata_waluty, ByVal par4)
        ' The dd.MM.yyyy input is rearranged to yyyy.MM.dd for CDate. The resulting Date is stored
        ' as culture-formatted text, which DateAdd later parses again.
        Dim tdata_waluty As String = CDate(txt_to_date(xdata_waluty))
        Dim sdata_waluty As String = CStr(xdata_waluty)
        Dim plik_kursow As String = ""

        Dim XmlObject As System.Xml.XmlDocument
        Dim Node As System.Xml.XmlNode
        Dim NodeList As System.Xml.XmlNodeList
        Dim znaleziono As Boolean

        Directory.CreateDirectory("temp")

        Try
            Dim webClient1 As New System.Net.WebClient
            ' Characters 7-10 of dd.MM.yyyy are the year. The current year's index is dir.txt;
            ' earlier years use dirYYYY.txt.
            If Mid(sdata_waluty, 7, 4) = Format(Now, "yyyy") Then
                webClient1.DownloadFile(adres_uslugi("http://www.nbp.pl/Kursy/xml/dir.txt"), "temp/dir.txt")
            Else
                webClient1.DownloadFile(adres_uslugi("http://www.nbp.pl/Kursy/xml/dir" & Mid(sdata_waluty, 7, 4) & ".txt"), "temp/dir.txt")
            End If

        Catch ex As Exception

            GoTo ZZ1
        End Try

        Dim i As Integer
        ' Seven attempts, i = 0 to 6: the requested day, then each earlier day, so a weekend or
        ' holiday falls back to the last published table. sdata_waluty is rewritten on each pass
        ' and ends as the date actually used.
        For i = 0 To 6
            If File.Exists("temp/dir.txt") = True Then
                Dim fs As New System.IO.StreamReader("temp/dir.txt", System.Text.Encoding.Default)
                Dim linia As String = ""
                sdata_waluty = Format(DateAdd("d", i * -1, tdata_waluty), "dd.MM.yyyy")
                linia = fs.ReadLine
                Do Until linia Is Nothing
                    ' An index line qualifies when it starts with "a" and its characters 6-7, 8-9
                    ' and 10-11 equal the two-digit year, month and day. The loop continues after
                    ' a match, so the last qualifying line is kept.
                    If Mid(linia, 1, 1).ToLower = "a" And Mid(linia, 6, 2) = Mid(sdata_waluty, 9, 2) And Mid(linia, 8, 2) = Mid(sdata_waluty, 4, 2) And Mid(linia, 10, 2) = Mid(sdata_waluty, 1, 2) Then plik_kursow = linia
                    linia = fs.ReadLine
                Loop
                fs.Close()
            End If
            ' A found file name ends the search.
            If Len(plik_kursow) = 0 Then Else Exit For
        Next i

        If Len(plik_kursow) = 0 Then GoTo ZZ1


        Try
            Dim webClient2 As New System.Net.WebClient
            webClient2.DownloadFile(adres_uslugi("http://www.nbp.pl/kursy/xml/" & plik_kursow & ".xml"), "temp/" & plik_kursow & ".xml")

        Catch ex As Exception

            GoTo ZZ1
        End Try

        znaleziono = False
        Dim przelicznik As String
        Dim kurs As String = ""
        Dim kod_waluty As String
        Dim nazwa_waluty As String
        Try
            XmlObject = New System.Xml.XmlDocument

            Call XmlObject.Load("temp/" & plik_kursow & ".xml")

            ' Each pozycja is read by position: children 0 to 3 are taken as the name,
            ' przelicznik, code and rate. The rate is reformatted with six decimals when IsNumeric
            ' accepts it under the current culture.
            NodeList = XmlObject.SelectNodes("/tabela_kursow/pozycja")
            For Each Node In NodeList
                nazwa_waluty = Node.ChildNodes.Item(0).InnerText
                przelicznik = Node.ChildNodes.Item(1).InnerText
                kod_waluty = Node.ChildNodes.Item(2).InnerText
                kurs = Node.ChildNodes.Item(3).InnerText
                If IsNumeric(kurs) Then
                    kurs = Format(Convert.ToDouble(kurs), "N6")
                End If

                ' Exact, case-sensitive code match. A parse error ends the loop through the Catch,
                ' leaving znaleziono False.
                If kod_waluty = xwaluta Then
                    znaleziono = True
                    Exit For
                End If
            Next Node

        Catch ex As Exception

        End Try


        If znaleziono = True Then
            If IsNumeric(kurs) Then
                ' The output is written in code page 852. The first line is the rate; the second
                ' is the date of the table actually used, which may be earlier than the one
                ' requested.
                Dim fs1 As New System.IO.FileStream((Application.StartupPath & "\") + par4, System.IO.FileMode.Create, System.IO.FileAccess.Write)

                Dim Sw2 As New System.IO.StreamWriter(fs1, System.Text.Encoding.GetEncoding("ibm852"))

                Sw2.Write(kurs & vbCrLf)
                Sw2.Write(sdata_waluty & vbCrLf)
                Sw2.Close()
                fs1.Close()
            End If
        End If

        ' The temporary files are deleted; the temp folder itself stays.
        If File.Exists("temp/dir.txt") = True Then File.Delete("temp/dir.txt")
        If File.Exists("temp/" & plik_kursow & ".xml") = True Then File.Delete("temp/" & plik_kursow & ".xml")
ZZ1:
    End Function


    ''' <summary>
    ''' Queries the VAT status page of the tax e-services portal in three steps: a GET, then two
    ''' POSTs. Each response's Fast-Ver-Last header is passed into the next request, and the caption
    ''' text is then scraped. Returns that trimmed text, or Nothing if the caption is not found.
    ''' </summary>
    Public Function Check_NIP(ByVal nip As String) As String
        Dim Re As Object = CreateObject("vbscript.regexp")
        Re.MultiLine = True
        Re.Global = True
        Re.Pattern = "caption2_b-3.*?\>(.*?)<"
        Dim xmlhttp As Object = CreateObject("MSXML2.ServerXMLHTTP.6.0")
        ' Resolve, connect, send and receive timeouts are 5 seconds each.
        xmlhttp.SetTimeouts(5000, 5000, 5000, 5000)
        ' The request is opened asynchronously, so the WaitForResponse after each Send is what
        ' keeps the three requests in order.
        xmlhttp.Open("GET", adres_uslugi("https://ppuslugi.mf.gov.pl/_/"), True)
        xmlhttp.Send()
        xmlhttp.WaitForResponse()
        Dim fastverlast As String = xmlhttp.GetResponseHeader("Fast-Ver-Last")

        xmlhttp.Open("POST", adres_uslugi("https://ppuslugi.mf.gov.pl/_/ExecuteAction"), True)
        xmlhttp.Send("ACTION__=1005" & "&" & "FAST_VERLAST__=" & fastverlast)
        xmlhttp.WaitForResponse()

        fastverlast = xmlhttp.GetResponseHeader("Fast-Ver-Last")

        xmlhttp.Open("POST", adres_uslugi("https://ppuslugi.mf.gov.pl/_/EventOccurred"), True)
        ' The NIP goes in field b-7 and EVENT__ names b-8; the token from the previous step is
        ' sent as FAST_VERLAST__.
        xmlhttp.Send("b-6=NIP&b-7=" & nip & "&DOC_MODAL_ID__=0&EVENT__=b-8&FAST_VERLAST__=" & fastverlast)

        xmlhttp.WaitForResponse()

        ' The regex matches from caption2_b-3 up to the first '<' after a '>'. The code then cuts
        ' between the first '>' and the first '<' of the match, so "caption2_b-3 x>ABC<" yields
        ' "ABC".
        Dim Rx As System.Text.RegularExpressions.Regex = New System.Text.RegularExpressions.Regex("caption2_b-3.*?\>(.*?)<")
        Dim mtc As System.Text.RegularExpressions.Match = Rx.Match(xmlhttp.ResponseText)

        If mtc.Success Then

            Dim dddd As String = mtc.Value
            Dim pocz As Object = at(">", dddd)
            Dim koniec As Object = at("<", dddd)

            If pocz > 0 And koniec > 0 And koniec > pocz Then

                dddd = Mid(dddd, pocz + 1, koniec - pocz - 1)
                Check_NIP = Trim(dddd)
                Exit Function
            End If
        End If
        xmlhttp = Nothing
        Return Check_NIP
    End Function
    ''' <summary>
    ''' Same query, driven through a hidden Internet Explorer instance. It waits until the page is
    ''' loaded (ReadyState 4 is complete), types the NIP into b-7, clicks b-8, waits two seconds and
    ''' reads the first line of b-3's text.
    ''' </summary>
    Public Function Check_NIP_(ByVal Nipx)
        Dim retval
        Dim TypeA = Type.GetTypeFromProgID("internetexplorer.application")
        Dim obj As Object = Activator.CreateInstance(TypeA)
        obj.Visible = False      ' True to see what's going on.
        obj.Navigate("https://ppuslugi.mf.gov.pl/?link=VAT&")
        With obj
            Do While .Busy Or .ReadyState <> 4
                Call Sleep(100)
            Loop
            ' With Resume Next, any missing element or failed step is skipped, so retval can be
            ' returned empty.
            On Error Resume Next
            With .document
                Call Sleep(1000)
                .getElementById("b-7").Value = Nipx
                .getElementById("b-8").Click
                Call Sleep(2000)

                retval = Split(.getElementById("b-3").innertext, vbCrLf)(0)
                .getElementById("b-9").Click
            End With
            On Error GoTo 0
        End With
        On Error Resume Next
        ' Quit closes the browser process; errors are ignored here as well.
        obj.Quit
        obj = Nothing
        Return retval
    End Function
    ''' <summary>
    ''' Calls the SOAP checkVat operation of the EU VIES service. If the number is valid, it writes
    ''' five upper-cased lines in code page 852: name, street, city, country, postal line. r_kraj is
    ''' never filled, so the country line is always empty.
    ''' </summary>
    Public Sub wyszukiwarka_vies_OLD_2021(ByVal pNIP_KRAJ, ByVal pNIP, ByVal par3)

        Dim www As New Net.WebClient
        Dim adres_miasto As String = ""
        Dim adres_ulica As String = ""
        Dim adres_miasto_poczt As String = ""
        Dim r_kraj As String = ""

        Dim bbb As String = ""

        www.Headers.Add("Content-Type", "application/soap+xml; charset=utf-8")

        Dim response As String

        Dim eeeex As String = String.Empty

        eeeex += "<soapenv:Envelope xmlns:soapenv=""http://schemas.xmlsoap.org/soap/envelope/"" xmlns:urn=""urn:ec.europa.eu:taxud:vies:services:checkVat:types"">"

        eeeex = eeeex & "<soapenv:Header/>" & Environment.NewLine
        eeeex = eeeex & "<soapenv:Body>" & Environment.NewLine
        eeeex = eeeex & "<urn:checkVat>" & Environment.NewLine
        eeeex = eeeex & "<urn:countryCode>" & pNIP_KRAJ & "</urn:countryCode>" & Environment.NewLine
        eeeex = eeeex & "<urn:vatNumber>" & pNIP & "</urn:vatNumber>" & Environment.NewLine
        eeeex = eeeex & "</urn:checkVat>" & Environment.NewLine
        eeeex = eeeex & "</soapenv:Body>" & Environment.NewLine
        eeeex = eeeex & "</soapenv:Envelope>" & Environment.NewLine
        'pobieramy dane
        Dim blad = False

        Try
            response = www.UploadString("http://ec.europa.eu/taxation_customs/vies/services/checkVatService", eeeex)
        Catch ex As Exception
            blad = True
        End Try

        'sprawdzamy czy sa dane
        If response.Contains("<valid>true</valid>") Then
            Dim startHTMLTagName, endHTMLTagName As String
            Dim startIdx, endIdx As Integer

            startHTMLTagName = "<name>"
            endHTMLTagName = "</name>"
            startIdx = response.IndexOf(startHTMLTagName)
            endIdx = response.IndexOf(endHTMLTagName)
            If startIdx > -1 AndAlso endIdx > -1 Then
                ' IndexOf is 0-based and Mid is 1-based, hence the +1. For "<name>ABC</name>",
                ' start 0 and end 9 give Mid(response, 7, 3) = "ABC".
                bbb = Mid(response, startIdx + startHTMLTagName.Length + 1, endIdx - startIdx - startHTMLTagName.Length)
            End If

            startHTMLTagName = "<address>"
            endHTMLTagName = "</address>"
            startIdx = response.IndexOf(startHTMLTagName)
            endIdx = response.IndexOf(endHTMLTagName)
            If startIdx > -1 AndAlso endIdx > -1 Then
                adres_ulica = Mid(response, startIdx + startHTMLTagName.Length + 1, endIdx - startIdx - startHTMLTagName.Length)

                startHTMLTagName = vbLf
                ' The address is split at line feeds. The text before the first is the street, the
                ' text between the first and second is the city, and the rest, with line feeds
                ' removed, is the postal line.
                startIdx = adres_ulica.IndexOf(startHTMLTagName)
                If startIdx > -1 Then
                    Dim szzza = adres_ulica
                    adres_ulica = Mid(szzza, 1, startIdx)
                    adres_miasto = Mid(szzza, startIdx + 2, Len(szzza) - startIdx)

                    startHTMLTagName = vbLf
                    startIdx = adres_miasto.IndexOf(startHTMLTagName)
                    If startIdx > -1 Then
                        Dim szzza2 = adres_miasto
                        adres_miasto = Mid(szzza2, 1, startIdx)
                        adres_miasto_poczt = Mid(szzza2, startIdx + 2, Len(szzza2) - startIdx).Replace(vbLf, "")
                    End If

                End If
            End If

            bbb = bbb.ToUpper
            adres_ulica = adres_ulica.ToUpper
            r_kraj = r_kraj.ToUpper
            adres_miasto = adres_miasto.ToUpper
            adres_miasto_poczt = adres_miasto_poczt.ToUpper

            Dim fs1 As New System.IO.FileStream((Application.StartupPath & "\") + par3, System.IO.FileMode.Create, System.IO.FileAccess.Write)
            Dim Sw2 As New System.IO.StreamWriter(fs1, System.Text.Encoding.GetEncoding("ibm852"))

            Sw2.Write(bbb & vbCrLf)
            Sw2.Write(adres_ulica & vbCrLf)
            Sw2.Write(adres_miasto & vbCrLf)
            Sw2.Write(r_kraj & vbCrLf)
            Sw2.Write(adres_miasto_poczt & vbCrLf)
            Sw2.Close()
            fs1.Close()
        Else
            blad = True
        End If

    End Sub

    ''' <summary>
    ''' Queries the VIES REST endpoint and writes five upper-cased lines in code page 852: name part
    ''' 1, name part 2, postal code, city, street. Nothing is written when validation keeps failing.
    ''' </summary>
    Public Sub wyszukiwarka_vies(ByVal pNIP_KRAJ, ByVal pNIP, ByVal par3)

        Dim nazwa As String = ""

        Dim nazwa2 As String = ""
        Dim adres_kod As String = ""
        Dim adres_miasto As String = ""
        Dim adres_ulica As String = ""

        Dim blad = False
        Dim end_pos As Integer = 0
        Dim jsonText As String
        Dim script As Object = CreateObject("MSScriptControl.ScriptControl")
        script.Language = "JScript"
        Dim url As String = adres_uslugi("https://ec.europa.eu/taxation_customs/vies/rest-api/ms/" & pNIP_KRAJ & "/vat/" & pNIP & "")

        Dim req As Object = CreateObject("WinHttp.WinHttpRequest.5.1")
        Dim ii As Integer
        Dim id As String = ""
        ' Up to ten attempts, 300 ms apart. An attempt fails if "isValid" is missing or the text
        ' right after it contains "false".
        For ii = 1 To 10
            With req
                .Open("Get", url, False)
                .SetRequestHeader("User-Agent", "Mozilla/5.0 (Windows NT 10.0; Win64")
                .SetRequestHeader("Accept", "application/json")
                .send()
                .WaitForResponse()
                jsonText = .ResponseText
            End With
            blad = False
            id = ""
            end_pos = jsonText.IndexOf("isValid")
            If end_pos > 0 Then
                ' IndexOf is 0-based but Mid is 1-based, so the 18 characters start one position
                ' before "isValid", at its opening quote.
                id = Mid(jsonText, end_pos, 18)
                If nalezy("FALSE", id.ToUpper) Then blad = True
            Else
                blad = True
            End If
            If blad Then Sleep(300) Else Exit For
        Next ii

        If Not blad Then
            end_pos = jsonText.IndexOf("name")
            ' Same offset: 70 characters from the quote before "name". tnij then takes the text
            ' between the third and fourth double quote, which is the value. The name is split
            ' into two 30-character lines.
            If end_pos > 0 Then id = Mid(jsonText, end_pos, 70)
            Dim adres01 As String = tnij(id)
            nazwa = Mid(adres01, 1, 30)
            nazwa2 = Mid(adres01, 31, 30)
        End If

        If Not blad Then
            end_pos = jsonText.IndexOf("address")
            ' Address values keep JSON's literal "\n" escapes. The part before the first one is
            ' the street, and the next part holds the postal code and city.
            If end_pos > 0 Then id = Mid(jsonText, end_pos, 80)
            Dim adres02 As String = tnij(id)
            adres_ulica = tnij_ulica(adres02)
            adres_kod = tnij_kodp(adres02)
            end_pos = adres_kod.IndexOf(" ")
            ' The postal code is the text up to the first space and the city is everything after
            ' it; Mid clips the over-long length argument.
            If end_pos > 0 Then
                adres02 = adres_kod
                adres_kod = Mid(adres02, 1, end_pos)
                adres_miasto = Mid(adres02, end_pos + 2, Len(adres02) - 1)
            End If
            ' Inserts the dash: "12345" becomes "12-345" and "1234" becomes "12-34".
            If Len(adres_kod) = 5 Then adres_kod = Mid(adres_kod, 1, 2) & "-" & Mid(adres_kod, 3, 3)
            If Len(adres_kod) = 4 Then adres_kod = Mid(adres_kod, 1, 2) & "-" & Mid(adres_kod, 3, 2)
        End If

        If Not blad Then

            nazwa = nazwa.ToUpper
            nazwa2 = nazwa2.ToUpper
            adres_miasto = adres_miasto.ToUpper
            adres_kod = adres_kod.ToUpper
            adres_ulica = adres_ulica.ToUpper

            Dim fs1 As New System.IO.FileStream((Application.StartupPath & "\") + par3, System.IO.FileMode.Create, System.IO.FileAccess.Write)
            Dim Sw2 As New System.IO.StreamWriter(fs1, System.Text.Encoding.GetEncoding("ibm852"))

            Sw2.Write(nazwa & vbCrLf)
            Sw2.Write(nazwa2 & vbCrLf)
            Sw2.Write(adres_kod & vbCrLf)
            Sw2.Write(adres_miasto & vbCrLf)
            Sw2.Write(adres_ulica & vbCrLf)
            Sw2.Close()
            fs1.Close()
        Else
            blad = True
        End If

    End Sub
    ''' <summary>
    ''' Returns the text between the third and fourth double quote, so '"name": "ABC"' gives ABC.
    ''' With fewer than four quotes the input is returned unchanged.
    ''' </summary>
    Function tnij(ByVal xxx As String) As String

        Dim sss As String = xxx
        Dim ii As Integer = 0
        Dim pos1 As Integer = 0
        Dim pos2 As Integer = 0
        For i As Integer = 1 To Len(sss)
            If Mid(sss, i, 1) = Chr(34) Then
                ii += 1
                If ii = 3 Then pos1 = i
                If ii = 4 Then pos2 = i
            End If
        Next
        If pos1 > 0 And pos2 > 0 And pos2 > pos1 Then Return Mid(xxx, pos1 + 1, pos2 - pos1 - 1) Else Return xxx
    End Function

    ''' <summary>
    ''' Cuts at the first literal backslash-n pair (two characters, not a line feed). Without one,
    ''' the whole string is returned.
    ''' </summary>
    Function tnij_ulica(ByVal xxx As String) As String
        Dim sss As String = xxx

        For i As Integer = 1 To Len(sss)
            If Mid(sss, i, 2) = "\n" Then Return Mid(xxx, 1, i - 1)
        Next
        Return xxx
    End Function
    ''' <summary>
    ''' Returns the text between the first and second literal "\n", or from the first one to the end
    ''' when there is only one. "STREET 1\n12345 CITY" gives "12345 CITY"; with no marker the input
    ''' comes back unchanged.
    ''' </summary>
    Function tnij_kodp(ByVal xxx As String) As String
        Dim sss As String = xxx
        Dim ii As Integer = 0
        Dim pos1 As Integer = 0
        Dim pos2 As Integer = 0
        For i As Integer = 1 To Len(sss)
            If Mid(sss, i, 2) = "\n" Then
                ii += 1
                If ii = 1 Then pos1 = i
                If ii = 2 Then pos2 = i
            End If
        Next
        ' With a single marker pos2 is still 0, so it is moved just past the end of the string to
        ' take the rest.
        If pos1 > pos2 Then pos2 = Len(sss) + 1
        If pos1 > 0 And pos2 > 0 And pos2 > pos1 Then Return Mid(xxx, pos1 + 2, pos2 - pos1 - 2) Else Return xxx
    End Function

    ''' <summary>
    ''' Encodes the string with the system ANSI code page and decodes those same bytes as code page
    ''' 852, so each character is reinterpreted byte for byte between the two code pages.
    ''' </summary>
    Function from852(ByVal inString As String) As String
        Dim oEncoder As System.Text.Encoding
        oEncoder = System.Text.Encoding.GetEncoding("ibm852")

        Dim oBytes As Byte()
        oBytes = System.Text.Encoding.Default.GetBytes(inString)

        Return oEncoder.GetString(oBytes)
    End Function

    ''' <summary>
    ''' Looks up a domestic taxpayer in the REGON BIR SOAP service with four requests in this order:
    ''' login for a session id, search by NIP, full report for the REGON found, logout. The
    ''' extracted fields are written to par3 in the system ANSI encoding. Nothing is written if no
    ''' name is found or if one of the first three requests fails.
    ''' </summary>
    Public Sub wyszukiwarka_nip(ByVal pNIP, ByVal par3, ByVal par4)


        Dim sid As String = ""
        Dim regon As String = ""
        Dim www As System.Net.WebClient
        ' The RichTextBox only holds response text and splits it into lines through its Lines
        ' property.
        Dim rtbr As New Windows.Forms.RichTextBox
        Dim silos_id As String = ""

        If True Then
            ' Sets TLS 1.2 for the whole process before the first HTTPS request.
            System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12
            www = New System.Net.WebClient
            www.Headers.Add("Content-Type", "application/soap+xml; charset=utf-8")
            Dim data As String = String.Empty

            data = data & "<soap:Envelope xmlns:soap=""http://www.w3.org/2003/05/soap-envelope"" xmlns:ns=""http://CIS/BIR/PUBL/2014/07"">" & Environment.NewLine
            data = data & "<soap:Header xmlns:wsa=""http://www.w3.org/2005/08/addressing"">" & Environment.NewLine
            data = data & "<wsa:Action>http://CIS/BIR/PUBL/2014/07/IUslugaBIRzewnPubl/Zaloguj</wsa:Action>" & Environment.NewLine
            data = data & "<wsa:To>https://wyszukiwarkaregon.stat.gov.pl/wsBIR/UslugaBIRzewnPubl.svc</wsa:To>" & Environment.NewLine
            data = data & "</soap:Header>" & Environment.NewLine
            data = data & "<soap:Body>" & Environment.NewLine
            data = data & "<ns:Zaloguj>" & Environment.NewLine
            data = data & "<ns:pKluczUzytkownika>YOUR_BIR_API_KEY</ns:pKluczUzytkownika>" & Environment.NewLine
            data = data & "</ns:Zaloguj>" & Environment.NewLine
            data = data & "</soap:Body>" & Environment.NewLine
            data = data & "</soap:Envelope>" & Environment.NewLine


            Dim bytes As Byte() = System.Text.Encoding.ASCII.GetBytes(data)

            Dim resb As Byte()
            Try
                resb = www.UploadData(adres_uslugi("https://wyszukiwarkaregon.stat.gov.pl/wsBIR/UslugaBIRzewnPubl.svc"), "POST", bytes)
            Catch ex As Exception

                Return

            End Try
            ' The session id is the text between the ZalogujResult tags. If the tags are missing,
            ' sid stays empty and the later calls still run.
            rtbr.Text = System.Text.Encoding.ASCII.GetString(resb)
            Dim startHTMLTagName, endHTMLTagName As String
            Dim startIdx, endIdx As Integer
            startHTMLTagName = "<ZalogujResult>"
            endHTMLTagName = "</ZalogujResult>"
            startIdx = rtbr.Text.IndexOf(startHTMLTagName)
            endIdx = rtbr.Text.IndexOf(endHTMLTagName)
            If startIdx > -1 AndAlso endIdx > -1 Then
                sid = Mid(rtbr.Text, startIdx + startHTMLTagName.Length + 1, endIdx - startIdx - startHTMLTagName.Length)

                rtbr.Text = sid
            End If
        End If

        If True Then

            www = New System.Net.WebClient()
            www.Headers.Add("Content-Type", "application/soap+xml; charset=utf-8")
            ' Every later data call sends the session id in this sid header.
            www.Headers.Add("sid", sid)


            Dim data As String = String.Empty

            data = data & "<soap:Envelope xmlns:soap=""http://www.w3.org/2003/05/soap-envelope"" xmlns:ns=""http://CIS/BIR/PUBL/2014/07"" xmlns:dat=""http://CIS/BIR/PUBL/2014/07/DataContract"">" & Environment.NewLine
            data = data & "<soap:Header xmlns:wsa=""http://www.w3.org/2005/08/addressing"">" & Environment.NewLine
            data = data & "<wsa:Action>http://CIS/BIR/PUBL/2014/07/IUslugaBIRzewnPubl/DaneSzukaj</wsa:Action>" & Environment.NewLine
            data = data & "<wsa:To>https://wyszukiwarkaregon.stat.gov.pl/wsBIR/UslugaBIRzewnPubl.svc</wsa:To>" & Environment.NewLine
            data = data & "</soap:Header>" & Environment.NewLine
            data = data & "<soap:Body>" & Environment.NewLine
            data = data & "<ns:DaneSzukaj>" & Environment.NewLine
            data = data & "<ns:pParametryWyszukiwania>" & Environment.NewLine
            data = data & "<dat:Nip>" & pNIP & "</dat:Nip>" & Environment.NewLine
            data = data & "</ns:pParametryWyszukiwania>" & Environment.NewLine
            data = data & "</ns:DaneSzukaj>" & Environment.NewLine
            data = data & "</soap:Body>" & Environment.NewLine
            data = data & "</soap:Envelope>" & Environment.NewLine


            Dim bytes As Byte() = System.Text.Encoding.ASCII.GetBytes(data)

            Dim resb As Byte()
            Try
                resb = www.UploadData(adres_uslugi("https://wyszukiwarkaregon.stat.gov.pl/wsBIR/UslugaBIRzewnPubl.svc"), "POST", bytes)
            Catch ex As Exception


                Return

            End Try
            ' The search result arrives as escaped XML inside the SOAP body. HtmlDecode unescapes
            ' it, and the manual replacements below undo any second level of escaping.
            rtbr.Text = System.Web.HttpUtility.HtmlDecode(System.Text.Encoding.UTF8.GetString(resb))
            Dim startHTMLTagName, endHTMLTagName As String
            Dim startIdx, endIdx As Integer
            startHTMLTagName = "<DaneSzukajResult>"
            endHTMLTagName = "</DaneSzukajResult>"
            startIdx = rtbr.Text.IndexOf(startHTMLTagName)
            endIdx = rtbr.Text.IndexOf(endHTMLTagName)
            If startIdx > -1 AndAlso endIdx > -1 Then

                rtbr.Text = Mid(rtbr.Text, startIdx + startHTMLTagName.Length + 1, endIdx - startIdx - startHTMLTagName.Length)

            End If
            rtbr.Text = Replace(rtbr.Text, "&lt;", "<")
            rtbr.Text = Replace(rtbr.Text, "&gt;", ">")
            rtbr.Text = Replace(rtbr.Text, "&amp;", "&")

        End If


        Dim rrr As String
        Dim koniec As Integer
        Dim end_pos As Integer

        ' Each line is parsed as <tag>value</tag>: the name lies between the first '<' and the
        ' first '>', the value between the first '>' and the last '<'. "<Regon>123456789</Regon>"
        ' gives name "Regon" and value "123456789".
        For i As Integer = 0 To rtbr.Lines.Count - 1
            rrr = rtbr.Lines(i)
            Dim nazwa As String = ""
            Dim wartosc As String = ""
            koniec = rrr.IndexOf("<")
            end_pos = rrr.IndexOf(">")
            If koniec > -1 AndAlso end_pos > -1 Then

                nazwa = Mid(rrr, koniec + 2, end_pos - koniec - 1)

            End If

            koniec = rrr.IndexOf(">")
            end_pos = rrr.LastIndexOf("<")

            If koniec > -1 AndAlso end_pos > -1 Then
                If end_pos > koniec Then wartosc = Mid(rrr, koniec + 2, end_pos - koniec - 1)

            End If
            ' Removing '/' turns a closing-tag-only line such as "</dane>" into a plain name; it
            ' also drops any slash inside a value.
            nazwa = Trim(nazwa.Replace("/", ""))
            wartosc = Trim(wartosc.Replace("/", ""))

            ' SilosID values from several entries are concatenated, while Regon keeps the last one
            ' seen.
            If nazwa = "SilosID" Then silos_id &= wartosc
            If nazwa = "Regon" Then regon = wartosc
        Next i

        If Len(regon) > 0 Then

            Dim raport As String = "PublDaneRaportDzialalnoscFizycznejCeidg"

            If Len(silos_id) > 0 Then
                ' The Case expressions are Booleans from nalezy, compared against silos_id. When
                ' none matches, the default report name stays.
                Select Case silos_id
                    Case nalezy("1", silos_id) : raport = "PublDaneRaportDzialalnoscFizycznejCeidg"
                    Case nalezy("6", silos_id) : raport = "PublDaneRaportPrawna"
                    Case nalezy("2", silos_id) : raport = "PublDaneRaportDzialalnoscFizycznejRolnicza"
                    Case nalezy("3", silos_id) : raport = "PublDaneRaportDzialalnoscFizycznejPozostala"
                    Case nalezy("4", silos_id) : raport = "PublDaneRaportDzialalnoscFizycznejWKrupgn"
                End Select
            End If

            www = New System.Net.WebClient()
            www.Headers.Add("Content-Type", "application/soap+xml; charset=utf-8")
            www.Headers.Add("sid", sid)

            Dim data As String = String.Empty

            data = data & "<soap:Envelope xmlns:soap=""http://www.w3.org/2003/05/soap-envelope"" xmlns:ns=""http://CIS/BIR/PUBL/2014/07"">" & Environment.NewLine
            data = data & "<soap:Header xmlns:wsa=""http://www.w3.org/2005/08/addressing"">" & Environment.NewLine
            data = data & "<wsa:Action>http://CIS/BIR/PUBL/2014/07/IUslugaBIRzewnPubl/DanePobierzPelnyRaport</wsa:Action>" & Environment.NewLine
            data = data & "<wsa:To>https://wyszukiwarkaregon.stat.gov.pl/wsBIR/UslugaBIRzewnPubl.svc</wsa:To>" & Environment.NewLine
            data = data & "</soap:Header>" & Environment.NewLine
            data = data & "<soap:Body>" & Environment.NewLine
            data = data & "<ns:DanePobierzPelnyRaport>" & Environment.NewLine
            data = data & "<ns:pRegon>" & regon & "</ns:pRegon>" & Environment.NewLine
            data = data & "<ns:pNazwaRaportu>" & raport & "</ns:pNazwaRaportu>" & Environment.NewLine
            data = data & "</ns:DanePobierzPelnyRaport>" & Environment.NewLine
            data = data & "</soap:Body>" & Environment.NewLine
            data = data & "</soap:Envelope>" & Environment.NewLine


            Dim bytes As Byte() = System.Text.Encoding.ASCII.GetBytes(data)

            Dim resb As Byte()
            Try
                ' If this full-report request fails, the method returns without writing a file and
                ' without logging out.
                resb = www.UploadData(adres_uslugi("https://wyszukiwarkaregon.stat.gov.pl/wsBIR/UslugaBIRzewnPubl.svc"), "POST", bytes)
            Catch ex As Exception

                Return

            End Try
            Dim rtbr_pelny As New Windows.Forms.RichTextBox
            rtbr_pelny.Text = System.Web.HttpUtility.HtmlDecode(System.Text.Encoding.UTF8.GetString(resb))
            Dim startHTMLTagName, endHTMLTagName As String
            Dim startIdx, endIdx As Integer
            startHTMLTagName = "<DanePobierzPelnyRaportResult>"
            endHTMLTagName = "</DanePobierzPelnyRaportResult>"
            startIdx = rtbr_pelny.Text.IndexOf(startHTMLTagName)
            endIdx = rtbr_pelny.Text.IndexOf(endHTMLTagName)

            If startIdx > -1 AndAlso endIdx > -1 Then
                rtbr_pelny.Text = Mid(rtbr_pelny.Text, startIdx + startHTMLTagName.Length + 1, endIdx - startIdx - startHTMLTagName.Length)
                rtbr_pelny.Text = Replace(rtbr_pelny.Text, "&lt;", "<")
                rtbr_pelny.Text = Replace(rtbr_pelny.Text, "&gt;", ">")
                rtbr_pelny.Text = Replace(rtbr_pelny.Text, "&amp;", "&")
                ' The full report is appended to the search result, so the field loop below sees
                ' both.
                rtbr.Text = rtbr.Text & vbCrLf & rtbr_pelny.Text
            End If
        End If

        ' Logout carries the session id in the body rather than in a header. Its response and any
        ' error are ignored.
        If True Then
            Dim data As String = String.Empty

            www = New System.Net.WebClient
            www.Headers.Add("Content-Type", "application/soap+xml; charset=utf-8")
            data = data & "<soap:Envelope xmlns:soap=""http://www.w3.org/2003/05/soap-envelope"" xmlns:ns=""http://CIS/BIR/PUBL/2014/07"">" & Environment.NewLine
            data = data & "<soap:Header xmlns:wsa=""http://www.w3.org/2005/08/addressing"">" & Environment.NewLine
            data = data & "<wsa:Action>http://CIS/BIR/PUBL/2014/07/IUslugaBIRzewnPubl/Wyloguj</wsa:Action>" & Environment.NewLine
            data = data & "<wsa:To>https://wyszukiwarkaregon.stat.gov.pl/wsBIR/UslugaBIRzewnPubl.svc</wsa:To>" & Environment.NewLine
            data = data & "</soap:Header>" & Environment.NewLine
            data = data & "<soap:Body>" & Environment.NewLine
            data = data & "<ns:Wyloguj>" & Environment.NewLine
            data = data & "<ns:pIdentyfikatorSesji>" & sid & "</ns:pIdentyfikatorSesji>" & Environment.NewLine
            data = data & "</ns:Wyloguj>" & Environment.NewLine
            data = data & "</soap:Body>" & Environment.NewLine
            data = data & "</soap:Envelope>" & Environment.NewLine

            Dim bytes As Byte() = System.Text.Encoding.ASCII.GetBytes(data)

            Dim resb As Byte()
            Try
                resb = www.UploadData(adres_uslugi("https://wyszukiwarkaregon.stat.gov.pl/wsBIR/UslugaBIRzewnPubl.svc"), "POST", bytes)
            Catch ex As Exception

            End Try
        End If


        Dim adres01 As String = ""
        Dim adres02 As String = ""
        Dim adres03 As String = ""
        Dim adres04 As String = ""
        Dim adres05 As String = ""
        Dim adres_ulica As String = ""
        Dim adres_dodat1 As String = ""
        Dim adres_dodat2 As String = ""
        ' The fiz_ and praw_ variants of each field feed the same variable, and the last matching
        ' line wins.
        For i As Integer = 0 To rtbr.Lines.Count - 1
            Dim rrrr As String = rtbr.Lines(i)
            Dim nazwax As String = ""
            Dim wartoscx As String = ""

            Dim koniecx = rrrr.IndexOf("<")
            Dim end_posx = rrrr.IndexOf(">")
            If koniecx > -1 AndAlso end_posx > -1 Then
                nazwax = Mid(rrrr, koniecx + 2, end_posx - koniecx - 1)
            End If


            koniecx = rrrr.IndexOf(">")
            end_posx = rrrr.LastIndexOf("<")

            If koniecx > -1 AndAlso end_posx > -1 Then
                If end_posx > koniecx Then wartoscx = Mid(rrrr, koniecx + 2, end_posx - koniecx - 1)
            End If
            nazwax = Trim(nazwax.Replace("/", ""))
            wartoscx = Trim(wartoscx.Replace("/", ""))

            If nazwax = "fiz_nazwa" Or nazwax = "praw_nazwa" Then adres01 = wartoscx.ToString.ToUpper
            If nazwax = "fiz_adSiedzKodPocztowy" Or nazwax = "praw_adSiedzKodPocztowy" Then adres05 = wartoscx.ToString.ToUpper
            If nazwax = "fiz_adSiedzMiejscowosc_Nazwa" Or nazwax = "praw_adSiedzMiejscowosc_Nazwa" Then adres03 = wartoscx.ToString.ToUpper
            If nazwax = "fiz_adSiedzMiejscowoscPoczty_Nazwa" Or nazwax = "praw_adSiedzMiejscowoscPoczty_Nazwa" Then adres04 = wartoscx.ToString.ToUpper
            If nazwax = "fiz_adSiedzUlica_Nazwa" Or nazwax = "praw_adSiedzUlica_Nazwa" Then adres_ulica = wartoscx.ToString.ToUpper
            If nazwax = "fiz_adSiedzNumerNieruchomosci" Or nazwax = "praw_adSiedzNumerNieruchomosci" Then adres_dodat1 = wartoscx.ToString.ToUpper
            If nazwax = "fiz_adSiedzNumerLokalu" Or nazwax = "praw_adSiedzNumerLokalu" Then adres_dodat2 = wartoscx.ToString.ToUpper

        Next i

        If Len(adres01) > 0 Then

            ' A leading "UL. " is stripped from the street.
            If Mid(adres_ulica, 1, 4) = "UL. " Then adres_ulica = Mid(adres_ulica, 5, Len(adres_ulica) - 4)
            ' A five-character postal code gets its dash: "12345" becomes "12-345".
            If Len(adres05) = 5 Then adres05 = Mid(adres05, 1, 2) & "-" & Mid(adres05, 3, 3)

            ' A name over 50 characters is split at the last space within its first 50. cc is
            ' 0-based, so Mid(xpo, 1, cc) is the text before that space, and the second line takes
            ' up to 50 characters after it. Without such a space, the name stays on one line.
            If Len(adres01) > 50 Then
                Dim xpo As String = adres01
                Dim cc As Integer = Mid(adres01, 1, 50).LastIndexOf(" ")
                If cc <> -1 Then
                    adres01 = Trim(Mid(xpo, 1, cc))
                    adres02 = Trim(Mid(xpo, cc + 2, 50))
                End If
            End If

            ' Polish letters are mapped by Konwert_PL. The postal code holds only digits and a
            ' dash and is left as is.
            adres01 = Konwert_PL(adres01)
            adres02 = Konwert_PL(adres02)
            adres03 = Konwert_PL(adres03)
            adres04 = Konwert_PL(adres04)
            adres_ulica = Konwert_PL(adres_ulica)
            adres_dodat1 = Konwert_PL(adres_dodat1)
            adres_dodat2 = Konwert_PL(adres_dodat2)

            Dim status_vat As String = "" : Dim status_bank As String = ""
            Dim mmx As New Microsoft.VisualBasic.Devices.Computer
            Dim pppc As String = ""
            Try
                pppc = My.Computer.Info.OSFullName
            Catch ex As Exception

            End Try

            ' A par4 of "false" (any case) skips both extra checks. Otherwise the VAT status is
            ' queried, and a non-empty par4 is also checked as a bank account. Failures of either
            ' check are ignored and leave that status empty.
            If Convert.ToString(par4).ToLower = "false" Then
            Else
                Try
                    status_vat = Check_NIP(pNIP)
                Catch ex As Exception

                End Try
                If Len(par4) > 0 Then
                    Try
                        status_bank = Konwert_PL(Podatnik_Info_bank(pNIP, par4))
                    Catch ex As Exception

                    End Try
                End If
            End If
            ' Output order: name, name continuation, postal code, post-office town (or the
            ' locality when that is empty), then the street (or the locality) with building and
            ' "/flat" number, e.g. "STREET 5/2". The two status lines follow only when they are
            ' longer than 10 characters.
            Dim fs1 As New System.IO.FileStream((Application.StartupPath & "\") + par3, System.IO.FileMode.Create, System.IO.FileAccess.Write)

            Dim Sw2 As New System.IO.StreamWriter(fs1, System.Text.Encoding.Default)
            Sw2.Write(adres01 & vbCrLf)
            Sw2.Write(adres02 & vbCrLf)
            Sw2.Write(adres05 & vbCrLf)

            Sw2.Write(IIf(Len(adres04) > 0, adres04, adres03) + vbCrLf)
            Sw2.Write(IIf(Len(adres_ulica) > 0, adres_ulica, adres03) + " " + adres_dodat1 + IIf(Len(adres_dodat2) > 0, "/" & adres_dodat2, "") + vbCrLf)
            If Len(status_vat) > 10 Then Sw2.Write(status_vat & vbCrLf)
            If Len(status_bank) > 10 Then Sw2.Write(status_bank & vbCrLf)


            Sw2.Close()
            fs1.Close()

        Else
        End If

    End Sub

    ''' <summary>
    ''' Writes five empty lines and then the VAT status, so the status lands on the same sixth line
    ''' as in wyszukiwarka_nip's output. The status line is left out when it is 10 characters or
    ''' shorter.
    ''' </summary>
    Public Function nip_czynny(pNIP, par3)

        Dim status_vat As String = Check_NIP(pNIP)
        Dim fs1 As New System.IO.FileStream((Application.StartupPath & "\") + par3, System.IO.FileMode.Create, System.IO.FileAccess.Write)

        Dim Sw2 As New System.IO.StreamWriter(fs1, System.Text.Encoding.Default)
        Sw2.Write(vbCrLf)
        Sw2.Write(vbCrLf)
        Sw2.Write(vbCrLf)
        Sw2.Write(vbCrLf)
        Sw2.Write(vbCrLf)

        If Len(status_vat) > 10 Then Sw2.Write(status_vat & vbCrLf)

        Sw2.Close()
        fs1.Close()

    End Function
    ''' <summary>
    ''' Encodes the whole file as Base64 text, written with File.WriteAllText's default UTF-8
    ''' encoding; the function itself returns Nothing.
    ''' </summary>
    Public Function ConvertFileToBase64(ByVal fileName1 As String, ByVal fileName2 As String) As String
        Dim zawartosc As String = Convert.ToBase64String(IO.File.ReadAllBytes(fileName1))
        System.IO.File.WriteAllText(fileName2, zawartosc)
    End Function

    ''' <summary>
    ''' Substring test: True when ccc occurs anywhere in ccc2, checking each 1-based start position.
    ''' An empty ccc always matches, and a ccc longer than ccc2 never does.
    ''' </summary>
    Function nalezy(ByVal ccc, ByVal ccc2)
        For i As Integer = 1 To Len(ccc2) - Len(ccc) + 1
            If ccc = Mid(ccc2, i, Len(ccc)) Then Return True
        Next
        Return False
    End Function
    ''' <summary>
    ''' Removes every Chr(160) character, the non-breaking space, and keeps everything else
    ''' unchanged.
    ''' </summary>
    Function format_liczby(ByVal ccc)
        Dim npole As String = ""
        Dim k As Short = 0
        Dim znak As String = ""
        For i As Short = 1 To Len(ccc)
            znak = Mid(ccc, i, 1)
            Select Case znak

                Case Chr(160) : znak = ""

            End Select
            npole = npole + znak
        Next
        format_liczby = npole

    End Function

    ''' <summary>
    ''' Keeps only ASCII digits: "PL 123-456" gives "123456", and Nothing or empty input gives "".
    ''' </summary>
    Function tylko_cyfry(ByVal ccc)
        Dim npole As String = ""
        Dim znak As String = ""
        For i As Integer = 1 To Len(ccc)
            znak = Mid(ccc, i, 1)
            If nalezy(znak, "0123456789") Then npole = npole + znak
        Next
        tylko_cyfry = npole
    End Function


    ''' <summary>
    ''' Replaces each of the 18 Polish diacritic letters with a fixed Chr code and copies all other
    ''' characters. Callers then write the result with the system ANSI encoding.
    ''' </summary>
    Function Konwert_PL(ByVal ccc)
        Dim npole As String = ""
        Dim k As Integer = 0
        Dim znak As String = ""
        For i As Integer = 1 To Len(ccc)
            znak = Mid(ccc, i, 1)
            Select Case znak
                Case "Ą" : znak = Chr(164)
                Case "ą" : znak = Chr(165)
                Case "Ć" : znak = Chr(143)
                Case "ć" : znak = Chr(134)
                Case "Ę" : znak = Chr(168)
                Case "ę" : znak = Chr(169)
                Case "Ł" : znak = Chr(157)
                Case "ł" : znak = Chr(136)
                Case "Ń" : znak = Chr(227)
                Case "ń" : znak = Chr(228)
                Case "Ó" : znak = Chr(224)
                Case "ó" : znak = Chr(162)
                Case "Ś" : znak = Chr(151)
                Case "ś" : znak = Chr(152)
                Case "Ż" : znak = Chr(189)
                Case "ż" : znak = Chr(190)
                Case "Ź" : znak = Chr(141)
                Case "ź" : znak = Chr(171)
            End Select
            npole = npole + znak
        Next
        Konwert_PL = npole
    End Function

    ''' <summary>
    ''' A pure position shuffle with no validation: "DD.MM.YYYY" becomes "YYYY.MM.DD".
    ''' </summary>
    Function txt_to_date(ByVal txt)
        Dim aaa As String = ""
        aaa = Mid(txt, 7, 4) & "." & Mid(txt, 4, 2) & "." & Mid(txt, 1, 2)
        txt_to_date = aaa
    End Function


    ''' <summary>
    ''' Same rearrangement with dashes, giving "YYYY-MM-DD".
    ''' </summary>
    Function txt_to_date2(ByVal txt)
        Dim aaa As String = ""
        aaa = Mid(txt, 7, 4) & "-" & Mid(txt, 4, 2) & "-" & Mid(txt, 1, 2)
        txt_to_date2 = aaa
    End Function
    ''' <summary>
    ''' Returns the 1-based position of the first occurrence of ccc in ccc2, so at(";", "ab;c") is
    ''' 3. When nothing is found it returns False, which numeric comparisons treat as 0; callers
    ''' therefore test &gt; 0.
    ''' </summary>
    Function at(ByVal ccc, ByVal ccc2)
        For i As Integer = 1 To Len(ccc2) - Len(ccc) + 1
            If ccc = Mid(ccc2, i, Len(ccc)) Then Return i
        Next
        Return False
    End Function

    ''' <summary>
    ''' Every '.' becomes ',': "12.50" gives "12,50".
    ''' </summary>
    Function kropka_na_przecinek(ByVal ccc)
        Dim npole As String = ""
        Dim k As Short = 0
        Dim znak As String = ""
        For i As Short = 1 To Len(ccc)
            znak = Mid(ccc, i, 1)

            Select Case znak
                Case "." : znak = ","
            End Select

            npole = npole + znak
        Next
        kropka_na_przecinek = npole
    End Function


    ''' <summary>
    ''' Every ',' becomes '.': "12,50" gives "12.50".
    ''' </summary>
    Function przecinek_na_kropka(ByVal ccc)
        Dim npole As String = ""
        Dim k As Short = 0
        Dim znak As String = ""
        For i As Short = 1 To Len(ccc)
            znak = Mid(ccc, i, 1)

            Select Case znak
                Case "," : znak = "."
            End Select

            npole = npole + znak
        Next
        przecinek_na_kropka = npole


    End Function

    ''' <summary>
    ''' Inputs under 15 characters are returned unchanged. Otherwise characters are picked by
    ''' position (year 1-4, month 6-7, day 9-10, time 12-16), so "YYYY-MM-DDThh:mm:ss" becomes
    ''' "DD.MM.YYYY hh:mm".
    ''' </summary>
    Function zamien_daty(ByVal d1)
        If Len(d1) < 15 Then Return d1
        Dim data As String = Mid(d1, 9, 2) & "." & Mid(d1, 6, 2) & "." & Mid(d1, 1, 4) & " " & Mid(d1, 12, 5)
        Return data
    End Function

    Function adres_uslugi(ByVal adres As String) As String
        ' SERWER (np. http://127.0.0.1:8080) kieruje usługi na ten komputer: jego adres, a za nim ścieżka adresu
        Dim serwer As String = Environment.GetEnvironmentVariable("SERWER")
        If Len(serwer) = 0 Then Return adres
        ' Only the path and query of the original are kept; scheme, host and port are replaced by
        ' SERWER. Trailing slashes are trimmed from SERWER so the path's own leading slash is not
        ' doubled.
        Return serwer.TrimEnd("/"c) & New Uri(adres).PathAndQuery
    End Function

End Module
