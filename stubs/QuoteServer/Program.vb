' Stand-in for the outside quote and news servers that the program calls by name. It answers on
' 127.0.0.1, port 80, for each name that the hosts file given as its first argument maps there,
' and computes every answer from the data files in the folder given as its second argument:
'   daily/SYMBOL.csv     Date,Open,High,Low,Close,Volume,Adj Close, one row a trading day
'   intraday/SYMBOL.csv  Time,Close,High,Low,Open,Volume, one row a bar, the time in unix seconds
'   exchanges.csv        SYMBOL,exchange name
'   news.xml             <news><channel title=""><item title="" link="" date="" description=""/>
Imports System.Globalization

Module Program

    Private dataFolder As String
    Private ReadOnly Invariant As CultureInfo = CultureInfo.InvariantCulture

    Sub Main(ByVal args As String())
        dataFolder = args(1)
        Dim listener As New HttpListener()
        For Each line As String In File.ReadAllLines(args(0))
            Dim fields As String() = line.Split(New Char() {" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
            If fields.Length > 1 AndAlso fields(0) = "127.0.0.1" Then
                For Each name As String In fields.Skip(1)
                    listener.Prefixes.Add("http://" & name & ":80/")
                Next
            End If
        Next
        listener.Start()
        Console.WriteLine("QuoteServer: listening")
        Do
            Dim context As HttpListenerContext = listener.GetContext()
            Dim status As Integer = 200
            Dim body As String
            Try
                body = Answer(context.Request.Url.Host, context.Request.Url.AbsolutePath, Uri.UnescapeDataString(context.Request.RawUrl))
                If body Is Nothing Then status = 404 : body = "not found"
            Catch ex As Exception
                status = 500
                body = ex.Message
            End Try
            Dim bytes As Byte() = Text.Encoding.UTF8.GetBytes(body)
            context.Response.StatusCode = status
            context.Response.ContentLength64 = bytes.Length
            context.Response.OutputStream.Write(bytes, 0, bytes.Length)
            context.Response.Close()
        Loop
    End Sub

    ''' <summary>The answer to one request, or Nothing where there is no such data.</summary>
    Function Answer(ByVal host As String, ByVal path As String, ByVal raw As String) As String
        Select Case host.ToLowerInvariant()
            Case "ichart.finance.yahoo.com"
                ' Only the s parameter is read, and every row in the file is returned. The real
                ' daily-history download also took start and end date parameters and an interval,
                ' and returned only the rows in that range; here those parameters have no effect.
                Return DailyRows(Parameter(raw, "&s="))
            Case "download.finance.yahoo.com"
                ' Only the s parameter is read, and the fields and their order are always those
                ' built in LatestQuote. The real quote download chose its fields and their order
                ' by an f parameter, which this stub ignores.
                Return LatestQuote(Parameter(raw, "?s="))
            Case "query1.finance.yahoo.com"
                Dim symbol As String = path.Substring(path.LastIndexOf("/"c) + 1)
                Dim range As String = Parameter(raw, "&range=")
                Dim years As Integer = If(range = "", 0, CInt(range.TrimEnd("y"c)))
                Return IntradayRows(symbol, 17 + years, 10, "range," & years)
            Case "www.quotes.example"
                Dim name As String = Parameter(raw, "?file=")
                Return IntradayRows(name.Substring(0, name.Length - 4), 15, 8, "Times,Min,Max")
            Case "www.moneyam.com"
                If path.StartsWith("/feed/") Then Return Feed(CInt(path.Substring(6)))
                Return Channels()
        End Select
        Return Nothing
    End Function

    ''' <summary>The value of a query parameter that starts with key, up to the next '&amp;'.</summary>
    Function Parameter(ByVal raw As String, ByVal key As String) As String
        Dim start As Integer = raw.LastIndexOf(key)
        If start < 0 Then Return ""
        Dim value As String = raw.Substring(start + key.Length)
        Dim stop_ As Integer = value.IndexOf("&"c)
        Return If(stop_ < 0, value, value.Substring(0, stop_))
    End Function

    ''' <summary>The rows of a data file below its header, or Nothing when there is no file.</summary>
    Function Rows(ByVal folder As String, ByVal symbol As String) As List(Of String())
        Dim file As String = Path.Combine(dataFolder, folder, symbol & ".csv")
        If symbol = "" OrElse Not IO.File.Exists(file) Then Return Nothing
        Return IO.File.ReadAllLines(file).Skip(1).Where(Function(l) l.Trim() <> "").Select(Function(l) l.Split(","c)).ToList()
    End Function

    Function DailyRows(ByVal symbol As String) As String
        Dim days As List(Of String()) = Rows("daily", symbol)
        If days Is Nothing Then Return Nothing
        Dim lines As New List(Of String) From {"Date,Open,High,Low,Close,Volume,Adj Close"}
        lines.AddRange(days.OrderByDescending(Function(r) Date.Parse(r(0), Invariant)).Select(Function(r) String.Join(",", r)))
        Return String.Join(vbLf, lines) & vbLf
    End Function

    Function LatestQuote(ByVal symbol As String) As String
        Dim days As List(Of String()) = Rows("daily", symbol)
        If days Is Nothing OrElse days.Count < 2 Then Return Nothing
        days = days.OrderBy(Function(r) Date.Parse(r(0), Invariant)).ToList()
        Dim last As String() = days(days.Count - 1)
        Dim close As Double = Double.Parse(last(4), Invariant)
        Dim previous As Double = Double.Parse(days(days.Count - 2)(4), Invariant)
        Dim change As Double = Math.Round(close - previous, 2)
        Dim percent As Double = Math.Round(change / previous * 100, 2)
        Return String.Join(",", Date.Parse(last(0), Invariant).ToString("M/d/yyyy", Invariant), last(1), last(2), last(3), last(4), last(5), last(6),
                           previous.ToString(Invariant), change.ToString(Invariant), percent.ToString(Invariant), Exchange(symbol)) & vbLf
    End Function

    Function Exchange(ByVal symbol As String) As String
        Dim file As String = Path.Combine(dataFolder, "exchanges.csv")
        If IO.File.Exists(file) Then
            For Each line As String In IO.File.ReadAllLines(file)
                Dim fields As String() = line.Split(","c)
                If fields.Length > 1 AndAlso fields(0) = symbol Then Return fields(1)
            Next
        End If
        Return "Unknown exchange"
    End Function

    ''' <summary>
    ''' Intraday bars below header lines, of which the line numbered infoLine (from 1) holds info.
    ''' </summary>
    Function IntradayRows(ByVal symbol As String, ByVal headerLines As Integer, ByVal infoLine As Integer, ByVal info As String) As String
        Dim bars As List(Of String()) = Rows("intraday", symbol)
        If bars Is Nothing Then Return Nothing
        Dim lines As New List(Of String)
        For i As Integer = 1 To headerLines
            lines.Add(If(i = infoLine, info, "header " & i))
        Next
        lines.AddRange(bars.OrderBy(Function(r) Long.Parse(r(0))).Select(Function(r) String.Join(",", r)))
        Return String.Join(vbLf, lines) & vbLf
    End Function

    Function NewsData() As XElement
        Return XElement.Load(Path.Combine(dataFolder, "news.xml"))
    End Function

    Function Channels() As String
        Dim list As New XElement("channels")
        Dim n As Integer = 0
        For Each channel As XElement In NewsData().Elements("channel")
            list.Add(New XElement("channel", New XElement("title", CStr(channel.@title)), New XElement("link", "http://www.moneyam.com/feed/" & n)))
            n += 1
        Next
        Return list.ToString()
    End Function

    Function Feed(ByVal n As Integer) As String
        Dim channel As XElement = NewsData().Elements("channel").ElementAtOrDefault(n)
        If channel Is Nothing Then Return Nothing
        Dim rss As New XElement("channel", New XElement("title", CStr(channel.@title)))
        For Each item As XElement In channel.Elements("item")
            rss.Add(New XElement("item", New XElement("title", CStr(item.@title)), New XElement("link", CStr(item.@link)),
                                 New XElement("description", CStr(item.@description)), New XElement("pubDate", CStr(item.@date))))
        Next
        Return New XElement("rss", New XAttribute("version", "2.0"), rss).ToString()
    End Function

End Module
