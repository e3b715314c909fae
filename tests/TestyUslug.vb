' The jobs that reach the public services, against their replacement in stubs/ (its data: stubs/dane.xml).
<Collection("uslugi")>
Public Class TestyUslug
    Private ReadOnly uslugi As Uslugi

    ''' <summary>
    ''' xUnit passes the one Uslugi fixture of the "uslugi" collection, so every test here talks to
    ''' the same Stubs process, whose state, such as GUS sessions and the Fast-Ver-Last counter,
    ''' carries over from test to test.
    ''' </summary>
    Public Sub New(ByVal u As Uslugi)
        uslugi = u
    End Sub

    ''' <summary>
    ''' Nothing for a missing file lets a theory expect Nothing where the job writes no file, as for
    ''' XYZ.
    ''' </summary>
    Private Function Plik(ByVal f As String, ByVal nazwa As String, ByVal kodowanie As Encoding) As String
        Dim sciezka As String = Path.Combine(f, nazwa)
        Return If(File.Exists(sciezka), File.ReadAllText(sciezka, kodowanie), Nothing)
    End Function

    ' a day with a table; a Saturday (Friday's table); an earlier year (dir2025.txt); a currency that no table holds
    <Theory>
    <InlineData("EUR", "10.12.2026", "4,215600" & vbCrLf & "10.12.2026" & vbCrLf)>
    <InlineData("EUR", "12.12.2026", "4,220100" & vbCrLf & "11.12.2026" & vbCrLf)>
    <InlineData("USD", "01.07.2025", "3,601100" & vbCrLf & "01.07.2025" & vbCrLf)>
    <InlineData("XYZ", "10.12.2026", Nothing)>
    Public Sub Waluta_pisze_kurs_sredni_i_date_tabeli(ByVal kod As String, ByVal dzien As String, ByVal oczekiwany As String)
        Dim f = Folder()
        App(f, uslugi.Adres, "waluta", kod, dzien, "kurs.txt")
        ' kurs.txt is read as code page 852 and holds the mid rate with six decimals after a
        ' comma, then the date of the table used, so 12.12.2026 yields 11.12.2026.
        Assert.Equal(oczekiwany, Plik(f, "kurs.txt", Encoding.GetEncoding(852)))
    End Sub

    Private Const Czynny As String = "Podmiot o podanym identyfikatorze podatkowym NIP jest zarejestrowany jako podatnik VAT czynny"
    ' "się", "białej", "liście" as Konwert_PL maps them
    Private ReadOnly NaLiscie As String = "znajduje si" & Chr(169) & " na bia" & Chr(136) & "ej li" & Chr(152) & "cie"

    <Fact>
    Public Sub Nip_osoby_prawnej_dzieli_dluga_nazwe_i_dopisuje_status_i_biala_liste()
        Dim f = Folder()
        ' The NIP may carry dashes; the long name fills two lines, then come postcode, town,
        ' street, the VAT status and the white-list line for the account given.
        App(f, uslugi.Adres, "nip", "521-300-00-01", "firma.txt", "12345678901234567890123456")
        Assert.Equal({"PRZEDSI" & Chr(168) & "BIORSTWO HANDLOWO-US" & Chr(157) & "UGOWE ZIELONA DOLINA",
                      "SP" & Chr(224) & Chr(157) & "KA Z OGRANICZON" & Chr(164) & " ODPOWIEDZIALNO" & Chr(151) & "CI" & Chr(164),
                      "00-950", "WARSZAWA", "MARSZA" & Chr(157) & "KOWSKA 10", Czynny, "Numer bankowy " & NaLiscie},
                     File.ReadAllLines(Path.Combine(f, "firma.txt")))
    End Sub

    <Fact>
    Public Sub Nip_przedsiebiorcy_z_lokalem_i_poczta_konta_spoza_listy()
        Dim f = Folder()
        App(f, uslugi.Adres, "nip", "6792000002", "firma.txt", "12345678901234567890123456")
        ' The name fits one line, so the second is empty; the account that is on the list for
        ' 5213000001 gives NIE here, so the check goes by NIP.
        Assert.Equal({"JAN KOWALSKI US" & Chr(157) & "UGI " & Chr(151) & "LUSARSKIE", "", "32-087", "KRAK" & Chr(224) & "W",
                      "D" & Chr(157) & "UGA 5/12", Czynny, "Numer bankowy NIE " & NaLiscie},
                     File.ReadAllLines(Path.Combine(f, "firma.txt")))
    End Sub

    <Fact>
    Public Sub Nip_z_false_bez_statusu_i_bialej_listy()
        Dim f = Folder()
        ' With false in place of an account, only the five name and address lines are written.
        App(f, uslugi.Adres, "nip", "9512000003", "firma.txt", "false")
        Assert.Equal({"FUNDACJA " & Chr(141) & "R" & Chr(224) & "D" & Chr(157) & "O", "", "80-001", "GDA" & Chr(227) & "SK", Chr(189) & "EGLARSKA 3"},
                     File.ReadAllLines(Path.Combine(f, "firma.txt")))
    End Sub

    ' a NIP that GUS BIR doesn't hold; an EU VAT number that VIES finds invalid, asked again 10 times
    <Theory>
    <InlineData("1111111111")>
    <InlineData("DE999999999")>
    Public Sub Nip_spoza_rejestru_nie_pisze_pliku(ByVal nip As String)
        Dim f = Folder()
        ' App still asserts exit code 0, so an unknown number must end the run normally and leave
        ' no firma.txt.
        App(f, uslugi.Adres, "nip", nip, "firma.txt")
        Assert.False(File.Exists(Path.Combine(f, "firma.txt")))
    End Sub

    <Theory>
    <InlineData("6792000002", Czynny)>
    <InlineData("1111111111", "Podmiot o podanym identyfikatorze podatkowym NIP nie jest zarejestrowany jako podatnik VAT")>
    Public Sub Czynny_nip_pisze_piec_pustych_linii_i_status(ByVal nip As String, ByVal status As String)
        Dim f = Folder()
        App(f, uslugi.Adres, "czynny_nip", nip, "status.txt")
        ' Unlike the nip job, an unregistered NIP still gets a file: five empty lines, then the
        ' status caption, read as UTF-8.
        Assert.Equal(String.Concat(Enumerable.Repeat(vbCrLf, 5)) & status & vbCrLf, Plik(f, "status.txt", Encoding.UTF8))
    End Sub

    <Theory>
    <InlineData("98765432109876543210987654", "Numer bankowy znajduje się na białej liście")>
    <InlineData("12345678901234567890123456", "Numer bankowy NIE znajduje się na białej liście")>
    Public Sub Bank_wypisuje_czy_konto_jest_na_bialej_liscie(ByVal konto As String, ByVal komunikat As String)
        ' The bank job writes its answer to standard output, which App returns, in plain Polish
        ' letters rather than through Konwert_PL's mapping.
        Assert.Equal(komunikat & Environment.NewLine, App(Folder(), uslugi.Adres, "bank", "6792000002", konto))
    End Sub

    <Fact>
    Public Sub Nip_unijny_z_vies_pisze_nazwe_po_30_znakow_i_adres()
        Dim f = Folder()
        App(f, uslugi.Adres, "nip", "CZ12345678", "firma.txt")
        ' A CZ number goes to VIES; the name is cut at exactly 30 characters, mid-word, and the
        ' address gives postcode, town and street on separate lines.
        Assert.Equal("STAVEBNÍ SPOLEČNOST NOVÁK A SY" & vbCrLf & "NOVÉ S.R.O." & vbCrLf & "11-000" & vbCrLf & "PRAHA 1" & vbCrLf & "DLOUHÁ 15" & vbCrLf,
                     Plik(f, "firma.txt", Encoding.GetEncoding(852)))
    End Sub

End Class
