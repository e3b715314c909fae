Imports System.IO
Imports System.Text
Imports Xunit

' The jobs that reach the public services, against their replacement in stubs/ (its data: stubs/dane.xml).
<Collection("uslugi")>
Public Class TestyUslug
    Private ReadOnly uslugi As Uslugi

    Public Sub New(ByVal u As Uslugi)
        uslugi = u
    End Sub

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
        Assert.Equal(oczekiwany, Plik(f, "kurs.txt", Encoding.GetEncoding(852)))
    End Sub

End Class
