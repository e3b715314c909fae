' Replacement for GUS BIR, the REGON register's SOAP 1.2 service (wsBIR/UslugaBIRzewnPubl.svc), from the
' <firma> elements of dane.xml: Zaloguj, DaneSzukaj by Nip, DanePobierzPelnyRaport, Wyloguj.
' Each result comes HTML-escaped inside its ...Result element, one element a line.
Module Gus
    Private ReadOnly sesje As New List(Of String)

    Function Odpowiedz(ByVal zadanie As Net.HttpListenerRequest, ByVal tresc As String) As String
        Dim koperta As XElement = XElement.Parse(tresc)
        Dim pole = Function(nazwa As String) (From e In koperta.Descendants() Where e.Name.LocalName = nazwa Select e.Value).FirstOrDefault()
        Dim akcja As String = pole("Action").Substring(pole("Action").LastIndexOf("/") + 1)
        Dim zalogowany As Boolean = sesje.Contains(zadanie.Headers("sid"))
        Dim wynik As String = ""
        Select Case akcja
            Case "Zaloguj"
                ' Any non-empty user key opens a session in this stub; the real service gives an
                ' empty result for a key it doesn't know.
                If pole("pKluczUzytkownika") <> "" Then
                    wynik = Guid.NewGuid.ToString("N").Substring(0, 20)
                    sesje.Add(wynik)
                End If
            Case "DaneSzukaj"
                ' Only Nip is searched here; the real DaneSzukaj can also search by Regon or Krs.
                Dim firma As XElement = Szukaj("nip", pole("Nip"))
                If zalogowany AndAlso firma IsNot Nothing Then
                    wynik = Wiersze({New XElement("Regon", firma.@regon), New XElement("Nip", firma.@nip),
                                  New XElement("Nazwa", firma.<raport>.@nazwa), New XElement("SilosID", firma.@silos)})
                End If
            Case "DanePobierzPelnyRaport"
                Dim firma As XElement = Szukaj("regon", pole("pRegon"))
                Dim przedrostek As String = If(pole("pNazwaRaportu") = "PublDaneRaportPrawna", "praw_", "fiz_")
                If zalogowany AndAlso firma IsNot Nothing AndAlso (firma.@silos = "6") = (przedrostek = "praw_") Then
                    wynik = Wiersze(From a In firma.<raport>.Attributes() Select New XElement(przedrostek & a.Name.LocalName, a.Value))
                End If
            Case "Wyloguj"
                wynik = sesje.Remove(pole("pIdentyfikatorSesji")).ToString.ToLower
        End Select
        Dim soap As XNamespace = "http://www.w3.org/2003/05/soap-envelope"
        Dim bir As XNamespace = "http://CIS/BIR/PUBL/2014/07"
        Return New XElement(soap + "Envelope", New XElement(soap + "Body",
            New XElement(bir + (akcja & "Response"), New XElement(bir + (akcja & "Result"), wynik)))).ToString(SaveOptions.DisableFormatting)
    End Function

    Function Szukaj(ByVal atrybut As String, ByVal wartosc As String) As XElement
        Return dane.Root.<firma>.FirstOrDefault(Function(f) f.Attribute(atrybut).Value = wartosc)
    End Function

    ' <root><dane>, then one element a line; nothing where the register holds no dane
    Private Function Wiersze(ByVal pola As IEnumerable(Of XElement)) As String
        Return "<root>" & vbLf & "<dane>" & vbLf & String.Concat(From p In pola Select p.ToString() & vbLf) & "</dane>" & vbLf & "</root>"
    End Function
End Module
