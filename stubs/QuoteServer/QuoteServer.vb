' Stand-in for the servers StockWatch calls that can't be had: the quote CSV
' (finance.yahoo.com/d/quotes.csv), the RSS headlines (finance.yahoo.com/rss/headline) and the
' company-info SOAP service (www.stockservice.example/sr/stockWatchWS.asmx). StockWatch reaches it
' as its HTTP proxy (http_proxy); it answers from its own moving quotes and from companies.txt.
Imports System.Net
Imports System.Net.Sockets
Imports System.Globalization
Imports System.Text.RegularExpressions

Module QuoteServer

#Region "Quotes"

    ''' <summary>
    ''' One symbol's quotes as given so far, prices in cents. The first price given is the open;
    ''' the newest ten quotes are kept for the headlines.
    ''' </summary>
    Private Class CQuote
        Public Symbol As String
        Public Price, Open, High, Low, Volume As Long
        Public Times As New ArrayList
        Public Prices As New ArrayList
    End Class

    Private m_Quotes As New Hashtable
    Private m_Random As New Random
    Private m_Companies() As String
    Private Const SoapNs As String = "http://tempuri.org/srWebService/Service1"

    ''' <summary>
    ''' The first request starts the symbol at a price made from its name (10.00 to 99.99); each
    ''' later one moves it by up to 1% either way, never by nothing.
    ''' </summary>
    Private Function NextQuote(ByVal Symbol As String) As CQuote
        Dim q As CQuote = m_Quotes(Symbol)
        If q Is Nothing Then
            Dim h As Integer = 0
            For Each ch As Char In Symbol
                h = (h * 31 + AscW(ch)) Mod 9000
            Next
            q = New CQuote
            q.Symbol = Symbol
            q.Price = 1000 + h
            q.Open = q.Price : q.High = q.Price : q.Low = q.Price
            q.Volume = 100000 + h * 100
            m_Quotes(Symbol) = q
        Else
            Dim m As Long = Math.Round(q.Price * (m_Random.NextDouble() * 0.02 - 0.01))
            If m = 0 Then m = If(m_Random.Next(2) = 0, -1, 1)
            q.Price = Math.Max(1, q.Price + m)
            q.High = Math.Max(q.High, q.Price)
            q.Low = Math.Min(q.Low, q.Price)
            q.Volume += m_Random.Next(100, 10000)
        End If
        q.Times.Add(Date.Now)
        q.Prices.Add(q.Price)
        If q.Times.Count > 10 Then
            q.Times.RemoveAt(0)
            q.Prices.RemoveAt(0)
        End If
        Return q
    End Function

    Private Function Money(ByVal Cents As Long, Optional ByVal Fmt As String = "0.00") As String
        Return (Cents / 100).ToString(Fmt, CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' One field of a quote line by its format code: s symbol, l1 last, d1 date, t1 time,
    ''' c1 change from the open, o open, h high, g low, v volume, b bid, a ask.
    ''' </summary>
    Private Function Field(ByVal q As CQuote, ByVal Code As String) As String
        Dim t As Date = q.Times(q.Times.Count - 1)
        Select Case Code
            Case "s" : Return """" & q.Symbol & """"
            Case "l1" : Return Money(q.Price)
            Case "d1" : Return """" & t.ToString("M/d/yyyy", CultureInfo.InvariantCulture) & """"
            Case "t1" : Return """" & t.ToString("h:mmtt", CultureInfo.InvariantCulture).ToLower() & """"
            Case "c1" : Return Money(q.Price - q.Open, "+0.00;-0.00;0.00")
            Case "o" : Return Money(q.Open)
            Case "h" : Return Money(q.High)
            Case "g" : Return Money(q.Low)
            Case "v" : Return q.Volume.ToString(CultureInfo.InvariantCulture)
            Case "b" : Return Money(Math.Max(1, q.Price - 1))
            Case "a" : Return Money(q.Price + 1)
            Case Else : Return "N/A"
        End Select
    End Function

    ''' <summary>
    ''' One CRLF-ended line per symbol (joined with "+"), fields in the order of the f codes.
    ''' </summary>
    Private Function Quotes(ByVal Format As String, ByVal Symbols As String) As String
        Dim sb As New Text.StringBuilder
        SyncLock m_Quotes
            For Each s As String In Symbols.Split(New Char() {"+"c, " "c}, StringSplitOptions.RemoveEmptyEntries)
                Dim q As CQuote = NextQuote(s.ToUpperInvariant())
                Dim f As New ArrayList
                For Each m As Match In Regex.Matches(Format, "[a-z][0-9]?")
                    f.Add(Field(q, m.Value))
                Next
                sb.Append(Join(f.ToArray(), ",") & vbCrLf)
            Next
        End SyncLock
        Return sb.ToString()
    End Function

#End Region

#Region "Headlines and company info"

    ''' <summary>
    ''' An RSS 2.0 document with one item per kept quote of the symbol, newest first. A symbol
    ''' with no quotes yet is quoted once.
    ''' </summary>
    Private Function Headlines(ByVal Symbol As String) As String
        Dim sym As String = System.Security.SecurityElement.Escape(Symbol.ToUpperInvariant())
        Dim link As String = "http://finance.yahoo.com/q?s=" & sym
        Dim sb As New Text.StringBuilder
        sb.Append("<?xml version=""1.0"" encoding=""utf-8""?>" & vbCrLf & "<rss version=""2.0""><channel>")
        sb.Append("<title>Headlines for " & sym & "</title><link>" & link & "</link><description>Quote headlines for " & sym & "</description>")
        SyncLock m_Quotes
            Dim q As CQuote = m_Quotes(Symbol.ToUpperInvariant())
            If q Is Nothing Then q = NextQuote(Symbol.ToUpperInvariant())
            For i As Integer = q.Times.Count - 1 To 0 Step -1
                Dim t As Date = q.Times(i)
                Dim p As Long = q.Prices(i)
                Dim c As Long = p - q.Open
                Dim title As String = sym & If(c > 0, " up " & Money(c), If(c < 0, " down " & Money(-c), " unchanged")) & " at " & Money(p)
                Dim desc As String = sym & " traded at " & Money(p) & " at " & t.ToString("h:mmtt", CultureInfo.InvariantCulture).ToLower() & _
                    ", " & Money(c * 10000 \ q.Open, "+0.00;-0.00;0.00") & "% on the open of " & Money(q.Open) & "."
                If i > 0 Then desc &= " The quote before was " & Money(q.Prices(i - 1)) & "."
                sb.Append("<item><pubDate>" & t.ToUniversalTime().ToString("r") & "</pubDate><title>" & title & "</title><link>" & link & "</link><description>" & desc & "</description></item>")
            Next
        End SyncLock
        sb.Append("</channel></rss>")
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Answers getCompanyInfo(ticker, pwd): the companies.txt records whose ticker or name holds
    ''' the text between the "%" marks (any case), joined with "%%%", as a document/literal reply.
    ''' </summary>
    Private Function CompanyInfo(ByVal Body As String) As String
        Dim doc As New Xml.XmlDocument
        doc.LoadXml(Body)
        Dim s As String = doc.GetElementsByTagName("ticker", SoapNs)(0).InnerText.Trim("%"c)
        Dim found As New ArrayList
        For Each r As String In m_Companies
            Dim f() As String = Split(r, "###")
            If f.Length = 5 AndAlso (f(0).IndexOf(s, StringComparison.OrdinalIgnoreCase) >= 0 OrElse f(1).IndexOf(s, StringComparison.OrdinalIgnoreCase) >= 0) Then found.Add(r)
        Next
        Return "<?xml version=""1.0"" encoding=""utf-8""?><soap:Envelope xmlns:soap=""http://schemas.xmlsoap.org/soap/envelope/""><soap:Body>" & _
            "<getCompanyInfoResponse xmlns=""" & SoapNs & """><getCompanyInfoResult>" & System.Security.SecurityElement.Escape(Join(found.ToArray(), "%%%")) & _
            "</getCompanyInfoResult></getCompanyInfoResponse></soap:Body></soap:Envelope>"
    End Function

#End Region

#Region "HTTP"

    Private Function Param(ByVal u As Uri, ByVal Name As String) As String
        For Each p As String In u.Query.TrimStart("?"c).Split("&"c)
            If p.StartsWith(Name & "=") Then Return Uri.UnescapeDataString(p.Substring(Name.Length + 1))
        Next
        Return ""
    End Function

    ''' <summary>
    ''' Reads one request (headers, then a Content-Length body), answers it by method, host and
    ''' path, and closes the connection.
    ''' </summary>
    Private Sub Serve(ByVal State As Object)
        Dim client As TcpClient = State
        Try
            Dim ns As NetworkStream = client.GetStream()
            ns.ReadTimeout = 10000
            ' Byte by byte up to the empty line, so the body stays in the stream.
            Dim head As New Text.StringBuilder
            Do While head.Length < 4 OrElse head.ToString(head.Length - 4, 4) <> vbCrLf & vbCrLf
                Dim b As Integer = ns.ReadByte()
                If b < 0 Then Exit Sub
                head.Append(ChrW(b))
            Loop
            Dim lines() As String = Split(head.ToString(), vbCrLf)
            Dim req() As String = lines(0).Split(" "c)
            Dim host As String = "", len As Integer = 0
            For i As Integer = 1 To lines.Length - 1
                Dim k As Integer = lines(i).IndexOf(":"c)
                If k < 1 Then Continue For
                Dim v As String = lines(i).Substring(k + 1).Trim()
                Select Case lines(i).Substring(0, k).Trim().ToLowerInvariant()
                    Case "host" : host = v
                    Case "content-length" : len = Integer.Parse(v)
                    Case "expect" : If v.ToLowerInvariant() = "100-continue" Then ns.Write(Text.Encoding.ASCII.GetBytes("HTTP/1.1 100 Continue" & vbCrLf & vbCrLf), 0, 25)
                End Select
            Next
            Dim body(len - 1) As Byte
            Dim n As Integer = 0
            Do While n < len
                Dim r As Integer = ns.Read(body, n, len - n)
                If r <= 0 Then Exit Do
                n += r
            Loop

            Dim status As String = "200 OK", mime As String = "text/xml; charset=utf-8", reply As String
            Try
                Dim u As New Uri(If(req(1).StartsWith("/"), "http://" & host & req(1), req(1)))
                Select Case req(0) & " " & (u.Host & u.AbsolutePath).ToLowerInvariant()
                    Case "GET finance.yahoo.com/d/quotes.csv"
                        reply = Quotes(Param(u, "f"), Param(u, "s"))
                        mime = "text/csv"
                    Case "GET finance.yahoo.com/rss/headline"
                        reply = Headlines(Param(u, "s"))
                    Case "POST www.stockservice.example/sr/stockwatchws.asmx"
                        reply = CompanyInfo(Text.Encoding.UTF8.GetString(body, 0, n))
                    Case Else
                        status = "404 Not Found" : mime = "text/plain" : reply = "Not found"
                End Select
            Catch ex As Exception
                status = "500 Internal Server Error" : mime = "text/plain" : reply = ex.Message
            End Try
            Dim data() As Byte = Text.Encoding.UTF8.GetBytes(reply)
            Dim hdr() As Byte = Text.Encoding.ASCII.GetBytes("HTTP/1.1 " & status & vbCrLf & "Content-Type: " & mime & vbCrLf & _
                "Content-Length: " & data.Length & vbCrLf & "Connection: close" & vbCrLf & vbCrLf)
            ns.Write(hdr, 0, hdr.Length)
            ns.Write(data, 0, data.Length)
        Catch ex As Exception
            Console.Error.WriteLine("QuoteServer: " & ex.Message)
        Finally
            client.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Usage: QuoteServer.exe [port] (8642 by default). Listens on 127.0.0.1 until killed.
    ''' </summary>
    Sub Main(ByVal args() As String)
        Dim port As Integer = 8642
        If args.Length > 0 Then port = Integer.Parse(args(0))
        m_Companies = IO.File.ReadAllLines(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "companies.txt"))
        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Console.WriteLine("QuoteServer listening on 127.0.0.1:" & port)
        Do
            Threading.ThreadPool.QueueUserWorkItem(AddressOf Serve, listener.AcceptTcpClient())
        Loop
    End Sub

#End Region

End Module
