' Replacement for NBP's exchange rate tables (www.nbp.pl/kursy/xml/), from the <tabela> elements of dane.xml:
' dir.txt lists this year's tables, dirYYYY.txt that year's, one a line; <name>.xml gives one table.
Module Nbp
    Function Odpowiedz(ByVal czesci() As String) As String
        If czesci.Length <> 3 OrElse czesci(1) <> "xml" Then Return Nothing
        Dim plik As String = czesci(2)
        If plik.StartsWith("dir") AndAlso plik.EndsWith(".txt") Then
            Dim rok As String = plik.Substring(3, plik.Length - 7)
            If rok = "" Then rok = CStr(Now.Year)
            Return String.Concat(From t In dane.Root.<tabela> Where t.@data.StartsWith(rok & "-") Select Nazwa(t) & vbCrLf)
        End If
        For Each t As XElement In dane.Root.<tabela>
            If Nazwa(t) & ".xml" = plik Then
                Return <tabela_kursow typ=<%= t.@typ.ToUpper %>>
                           <numer_tabeli><%= t.@numer & "/" & t.@typ.ToUpper & "/NBP/" & t.@data.Substring(0, 4) %></numer_tabeli>
                           <data_publikacji><%= t.@data %></data_publikacji>
                           <%= From kurs In t.<kurs> Select
                               <pozycja>
                                   <nazwa_waluty><%= kurs.@nazwa %></nazwa_waluty>
                                   <przelicznik><%= kurs.@przelicznik %></przelicznik>
                                   <kod_waluty><%= kurs.@kod %></kod_waluty>
                                   <kurs_sredni><%= kurs.@sredni %></kurs_sredni>
                               </pozycja> %>
                       </tabela_kursow>.ToString()
            End If
        Next
        Return Nothing
    End Function

    ' NBP's name of a table: its type, number, 'z' and the date as yymmdd (a241z261210)
    Function Nazwa(ByVal t As XElement) As String
        Return t.@typ & t.@numer & "z" & t.@data.Substring(2).Replace("-", "")
    End Function
End Module
