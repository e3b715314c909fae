' Replacement, for tries and tests on this machine, for the public services that the jobs reach:
' NBP's tables (Nbp.vb), GUS BIR (Gus.vb), the MF VAT status page and the MF white list (Mf.vb), EU VIES (Vies.vb).
' Listens on 127.0.0.1 at the port given and computes each answer from the request and dane.xml.
' Start: mono Stubs.exe <port>, then App.exe with SERWER=http://127.0.0.1:<port>
Module Serwer
    Public dane As XDocument

    Sub Main(ByVal args() As String)
        dane = XDocument.Load(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "dane.xml"))
        Dim sluchacz As New Net.HttpListener
        sluchacz.Prefixes.Add("http://127.0.0.1:" & args(0) & "/")
        sluchacz.Start()
        Console.WriteLine("gotowy")
        Do
            Dim k As Net.HttpListenerContext = sluchacz.GetContext()
            Dim tresc As String = New IO.StreamReader(k.Request.InputStream, Text.Encoding.UTF8).ReadToEnd()
            Dim czesci() As String = k.Request.Url.AbsolutePath.ToLower.Trim("/"c).Split("/"c)
            Dim odpowiedz As String = Nothing
            Try
                Select Case czesci(0)
                    Case "kursy" : odpowiedz = Nbp.Odpowiedz(czesci)
                    Case "wsbir" : odpowiedz = Gus.Odpowiedz(k.Request, tresc)
                    Case "_" : odpowiedz = Mf.StatusVat(k, If(czesci.Length > 1, czesci(1), ""), tresc)
                    Case "api" : odpowiedz = Mf.BialaLista(czesci)
                    Case "taxation_customs" : odpowiedz = Vies.Odpowiedz(czesci)
                End Select
            Catch ex As Exception
                Console.Error.WriteLine(ex)
            End Try
            If odpowiedz Is Nothing Then k.Response.StatusCode = 404 : odpowiedz = ""
            Dim bajty() As Byte = Text.Encoding.UTF8.GetBytes(odpowiedz)
            k.Response.OutputStream.Write(bajty, 0, bajty.Length)
            k.Response.Close()
        Loop
    End Sub
End Module
