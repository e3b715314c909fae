' Stand-ins for the Windows COM classes that App.exe makes with CreateObject, which finds them by their
' ProgId beside App.exe; just the members that it calls. WinHttp.WinHttpRequest.5.1 and
' MSXML2.ServerXMLHTTP.6.0 send the real HTTP request to the address given (Send waits for the answer);
' MSScriptControl.ScriptControl and vbscript.regexp only hold what is set on them.
Public MustInherit Class ZapytanieHttp
    Private metoda As String
    Private adres As String
    Protected ReadOnly naglowki As New Net.WebHeaderCollection
    Protected odpowiedz As Net.WebHeaderCollection
    Protected limit As Integer = 100000
    Public ResponseText As String

    Public Sub Open(ByVal metoda As String, ByVal adres As String, Optional ByVal async As Boolean = False)
        Me.metoda = metoda.ToUpper
        Me.adres = adres
        naglowki.Clear()
    End Sub

    Public Sub Send(Optional ByVal tresc As String = Nothing)
        Using www As New Klient With {.Encoding = Text.Encoding.UTF8, .limit = limit}
            www.Headers.Add(naglowki)
            If tresc Is Nothing AndAlso metoda = "GET" Then
                ResponseText = www.DownloadString(adres)
            Else
                ResponseText = www.UploadString(adres, metoda, If(tresc, ""))
            End If
            odpowiedz = www.ResponseHeaders
        End Using
    End Sub

    Public Function WaitForResponse(Optional ByVal sekundy As Integer = -1) As Boolean
        Return odpowiedz IsNot Nothing
    End Function

    Private Class Klient
        Inherits Net.WebClient
        Public limit As Integer

        Protected Overrides Function GetWebRequest(ByVal adres As Uri) As Net.WebRequest
            Dim zadanie As Net.WebRequest = MyBase.GetWebRequest(adres)
            zadanie.Timeout = limit
            Return zadanie
        End Function
    End Class
End Class

<Runtime.InteropServices.ProgId("WinHttp.WinHttpRequest.5.1")>
Public Class WinHttpRequest
    Inherits ZapytanieHttp

    Public Sub SetRequestHeader(ByVal nazwa As String, ByVal wartosc As String)
        naglowki(nazwa) = wartosc
    End Sub
End Class

<Runtime.InteropServices.ProgId("MSXML2.ServerXMLHTTP.6.0")>
Public Class ServerXMLHTTP
    Inherits ZapytanieHttp

    Public Sub SetTimeouts(ByVal rozwiazanie As Integer, ByVal polaczenie As Integer, ByVal wyslanie As Integer, ByVal odbior As Integer)
        limit = polaczenie + wyslanie + odbior
    End Sub

    Public Function GetResponseHeader(ByVal nazwa As String) As String
        Return odpowiedz(nazwa)
    End Function
End Class

<Runtime.InteropServices.ProgId("MSScriptControl.ScriptControl")>
Public Class ScriptControl
    Public Language As String
End Class

<Runtime.InteropServices.ProgId("vbscript.regexp")>
Public Class RegExp
    Public MultiLine As Boolean
    Public [Global] As Boolean
    Public Pattern As String
End Class
