' Replacement for EU VIES's REST service (taxation_customs/vies/rest-api/ms/{country}/vat/{number}), from the
' <vies> elements of dane.xml: JSON as VIES answers it, isValid false for a number that it doesn't hold.
Module Vies
    Function Odpowiedz(ByVal czesci() As String) As String
        If czesci.Length <> 7 OrElse czesci(3) <> "ms" OrElse czesci(5) <> "vat" Then Return Nothing
        Dim firma As XElement = dane.Root.<vies>.FirstOrDefault(Function(f) f.@kraj.ToLower = czesci(4) AndAlso f.@numer.ToLower = czesci(6))
        Dim json = Function(tekst As String) """" & tekst.Replace("\", "\\").Replace("""", "\""").Replace(vbLf, "\n") & """"
        Return "{" & vbLf &
            "  ""isValid"" : " & (firma IsNot Nothing).ToString.ToLower & "," & vbLf &
            "  ""requestDate"" : " & json(Format(Now.ToUniversalTime, "yyyy-MM-ddTHH:mm:ss.fffZ")) & "," & vbLf &
            "  ""userError"" : " & json(If(firma Is Nothing, "INVALID", "VALID")) & "," & vbLf &
            "  ""name"" : " & json(If(firma Is Nothing, "---", firma.@nazwa)) & "," & vbLf &
            "  ""address"" : " & json(If(firma Is Nothing, "---", firma.@adres)) & "," & vbLf &
            "  ""vatNumber"" : " & json(czesci(6).ToUpper) & vbLf & "}"
    End Function
End Module
