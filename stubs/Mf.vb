' Replacement for two services of the Polish Ministry of Finance, from the <firma> elements of dane.xml:
' the VAT status page (ppuslugi.mf.gov.pl/_/, each answer with the next Fast-Ver-Last, which the next
' request must send back) and the white list of bank accounts (wl-api.mf.gov.pl/api/check/nip/.../bank-account/...).
Module Mf
    Private wersja As Integer = 0

    Function StatusVat(ByVal k As Net.HttpListenerContext, ByVal akcja As String, ByVal tresc As String) As String
        Dim pola As Dictionary(Of String, String) = tresc.Split("&"c).Where(Function(p) p.Contains("=")).ToDictionary(
            Function(p) p.Substring(0, p.IndexOf("=")), Function(p) Uri.UnescapeDataString(p.Substring(p.IndexOf("=") + 1)))
        Dim wynik As String = "<html><body>Sesja wygasła</body></html>"
        If akcja = "" OrElse pola.ContainsKey("FAST_VERLAST__") AndAlso pola("FAST_VERLAST__") = CStr(wersja) Then
            Select Case akcja
                Case "" : wynik = "<html><body>e-Urząd Skarbowy</body></html>"
                Case "executeaction" : wynik = "{""ACTION__"":""" & pola("ACTION__") & """}"
                Case "eventoccurred"
                    Dim firma As XElement = Gus.Szukaj("nip", pola("b-7"))
                    Dim status As String = If(firma Is Nothing OrElse firma.@vat = "",
                        "nie jest zarejestrowany jako podatnik VAT", "jest zarejestrowany jako podatnik VAT " & firma.@vat)
                    wynik = "<span class=""caption"" id=""caption2_b-3"">Podmiot o podanym identyfikatorze podatkowym NIP " & status & "</span>"
            End Select
        End If
        wersja += 1
        k.Response.Headers.Add("Fast-Ver-Last", CStr(wersja))
        Return wynik
    End Function

    ' api/check/nip/{nip}/bank-account/{account}
    Function BialaLista(ByVal czesci() As String) As String
        If czesci.Length <> 6 OrElse czesci(1) <> "check" OrElse czesci(4) <> "bank-account" Then Return Nothing
        Dim firma As XElement = Gus.Szukaj("nip", czesci(3))
        Dim jest As Boolean = firma IsNot Nothing AndAlso firma.@konta.Split(" "c).Contains(czesci(5))
        Return "{""result"":{""accountAssigned"":""" & If(jest, "TAK", "NIE") & """,""requestDateTime"":""" & Format(Now, "dd-MM-yyyy HH:mm:ss") & """}}"
    End Function
End Module
