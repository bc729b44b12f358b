' A stand-in for the wFlow web service, which these machines cannot reach: an HTTP server on 127.0.0.1
' serving the program's requests (token, document list, document, export confirmation) on the documents
' of a data file. Run: WflowStub.exe <port> <data file .json>. The file is not written; changes stay in memory.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text.RegularExpressions
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Module Serwer

    Private Dane As JObject
    Private ReadOnly Tokeny As New HashSet(Of String)

    Sub Main(Argumenty As String())
        Using Czytnik As New JsonTextReader(File.OpenText(Argumenty(1))) With {.DateParseHandling = DateParseHandling.None}
            Dane = JObject.Load(Czytnik)
        End Using
        ' Plain HTTP over TCP, because HttpListener refuses a PUT without Content-Length, which the program sends.
        Dim Listener As New TcpListener(IPAddress.Loopback, CInt(Argumenty(0)))
        Listener.Start()
        Console.OutputEncoding = New Text.UTF8Encoding(False)
        Console.WriteLine("wFlow (zastępca) słucha na http://127.0.0.1:" & Argumenty(0) & "/")
        Do
            Using Klient As TcpClient = Listener.AcceptTcpClient(), Strumien As NetworkStream = Klient.GetStream(), Czytnik As New StreamReader(Strumien, Text.Encoding.UTF8)
                Dim Wiersz() As String = Czytnik.ReadLine().Split(" "c)
                Dim Naglowki As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
                Dim Linia As String = Czytnik.ReadLine()
                Do While Linia <> ""
                    Naglowki(Linia.Split(":"c)(0)) = Linia.Substring(Linia.IndexOf(":"c) + 1).Trim
                    Linia = Czytnik.ReadLine()
                Loop
                Dim Status As Integer = 200
                Dim Odpowiedz As String
                Try
                    If Naglowki.ContainsKey("Expect") Then Wyslij(Strumien, "HTTP/1.1 100 Continue" & vbCrLf & vbCrLf)
                    Dim Tresc(If(Naglowki.ContainsKey("Content-Length"), CInt(Naglowki("Content-Length")), 0) - 1) As Char
                    Czytnik.ReadBlock(Tresc, 0, Tresc.Length)
                    Odpowiedz = Obsluz(Wiersz(0).ToUpper, New Uri("http://127.0.0.1" & Wiersz(1)), Naglowki, New String(Tresc), Status)
                Catch ex As Exception
                    Status = 500
                    Odpowiedz = New JObject From {{"error", ex.Message}}.ToString
                End Try
                Dim Bajty() As Byte = Text.Encoding.UTF8.GetBytes(Odpowiedz)
                Wyslij(Strumien, "HTTP/1.1 " & Status & " " & CType(Status, HttpStatusCode).ToString & vbCrLf & "Content-Type: application/json; charset=utf-8" & vbCrLf & "Content-Length: " & Bajty.Length & vbCrLf & "Connection: close" & vbCrLf & vbCrLf)
                Strumien.Write(Bajty, 0, Bajty.Length)
            End Using
        Loop
    End Sub

    Private Sub Wyslij(Strumien As Stream, Tekst As String)
        Strumien.Write(Text.Encoding.ASCII.GetBytes(Tekst), 0, Tekst.Length)
    End Sub

    ''' <summary>"name=value" pairs joined by &amp;, as in a query string and a form body.</summary>
    Private Function Pary(Tekst As String) As Dictionary(Of String, String)
        Return Tekst.TrimStart("?"c).Split({"&"c}, StringSplitOptions.RemoveEmptyEntries).Select(Function(p) p.Split({"="c}, 2)).ToDictionary(Function(p) WebUtility.UrlDecode(p(0)), Function(p) WebUtility.UrlDecode(p.Last))
    End Function

    Private Function Obsluz(Metoda As String, Adres As Uri, Naglowki As Dictionary(Of String, String), Tresc As String, ByRef Status As Integer) As String
        Dim Zapytanie As Dictionary(Of String, String) = Pary(Adres.Query)
        If Metoda = "POST" And Adres.AbsolutePath = "/connect/token" Then
            Dim Pola As Dictionary(Of String, String) = Pary(Tresc)
            If Pola("client_id") = Dane("clientId").ToString And Pola("client_secret") = Dane("clientSecret").ToString Then
                Dim Token As String = Guid.NewGuid.ToString("N")
                Tokeny.Add(Token)
                Return New JObject From {{"access_token", Token}, {"expires_in", 3600}, {"token_type", "Bearer"}, {"scope", Pola("scope")}}.ToString
            End If
            Status = 400
            Return New JObject From {{"error", "invalid_client"}}.ToString
        End If

        ' /api/{organisation}/documents[/{id}[/task/Export/processed]]
        Status = 401
        If Not Naglowki.ContainsKey("Authorization") OrElse Not Tokeny.Contains(Naglowki("Authorization").Replace("Bearer ", "")) Then Return ""
        Status = 404
        Dim Sciezka() As String = Adres.AbsolutePath.Trim("/"c).Split("/"c)
        If Sciezka.Length < 3 OrElse Sciezka(0) <> "api" OrElse Sciezka(1) <> Dane("organisation").ToString OrElse Sciezka(2) <> "documents" Then Return ""
        If Sciezka.Length = 3 And Metoda = "GET" Then
            Dim Lista As List(Of JToken) = Dane("documents").Where(Function(d) Spelnia(d, Zapytanie("query"))).ToList
            Dim Rozmiar As Integer = Zapytanie("pageSize"), Strona As Integer = Zapytanie("page")
            Status = 200
            Return New JObject From {{"items", New JArray(Lista.Skip(Rozmiar * Strona).Take(Rozmiar).Select(Function(d) New JObject From {{"id", d("id")}, {"type", d("type")}, {"invoiceType", d("invoiceType")}, {"flowStatus", d("flowStatus")}}))}, {"totalCount", Lista.Count}}.ToString
        End If
        Dim Dokument As JToken = Dane("documents").FirstOrDefault(Function(d) Sciezka.Length > 3 AndAlso d("id").ToString = Sciezka(3))
        If Dokument Is Nothing Then Return ""
        Status = 200
        If Sciezka.Length = 4 And Metoda = "GET" Then Return Dokument.ToString
        If String.Join("/", Sciezka.Skip(4)) = "task/Export/processed" And Metoda = "PUT" Then
            If Zapytanie("success") = "true" Then Dokument("flowStatus") = "SentToERP"
            Console.WriteLine("Potwierdzenie " & Dokument("number").ToString & " (" & Sciezka(3) & "): success=" & Zapytanie("success") & ", message=" & Zapytanie("message"))
            Return "{}"
        End If
        Status = 404
        Return ""
    End Function

    ''' <summary>The query's conditions, such as issueDate >= "2024-01-01" And issueDate &lt;= "2024-01-31", compared as text.</summary>
    Private Function Spelnia(D As JToken, Zapytanie As String) As Boolean
        For Each m As Match In Regex.Matches(Zapytanie & "", "(\w+)\s*(>=|<=|=|>|<)\s*""([^""]*)""")
            Dim c As Integer = String.CompareOrdinal(CStr(D(m.Groups(1).Value)), m.Groups(3).Value)
            If Not (c > 0 And m.Groups(2).Value.Contains(">") Or c < 0 And m.Groups(2).Value.Contains("<") Or c = 0 And m.Groups(2).Value.Contains("=")) Then Return False
        Next
        Return True
    End Function

End Module
