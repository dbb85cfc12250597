' Downloads daily price rows for a symbol over HTTP into seven parallel module-level lists, one
' per column, where one index is one row. FetchHistory clears and refills them from a multi-row
' reply, reverses them so the last index is treated as the newest day, and trims that row through
' TrimIncompleteRows; FetchLatestQuote can then append one more row when the stored latest day is
' not today. The other functions read the shared lists, mostly at the last index, so a fetch must
' run first. Exceptions are swallowed throughout, leaving results Nothing.
Imports System.Text.RegularExpressions

Module PriceDataLoader
    Dim dateList As New ArrayList
    Dim openList As New ArrayList
    Dim highList As New ArrayList
    Dim lowList As New ArrayList
    Dim closeList As New ArrayList
    Dim volList As New ArrayList
    Dim endList As New ArrayList
    Function FetchHistory(ByVal symbol As String, ByVal period As Integer)
        Dim statuscode As Integer = 0
        Dim moneydate As Double = Date.Today.ToOADate
        Dim y As Integer
        Dim nowday = Date.Today.DayOfYear
        Dim m As Integer
        Dim d As Integer
        Dim postedYear As Integer
        Dim postedMonth As Integer
        Dim postedDay As Integer
        y = Date.Today.Year
        ' Calendar days back to the start of the request, subtracted from the OLE Automation date
        ' number; period 20 asks for 139 days.
        Dim daysAgo As Object = 120 + period - 1
        Dim whichDate As Object = moneydate - daysAgo
        Dim tempDate As Date = Date.FromOADate(whichDate)
        postedYear = tempDate.Year
        ' Months are sent zero-based, so the first month is 0; m below follows the same rule.
        postedMonth = tempDate.Month - 1
        postedDay = tempDate.Day
        y = Date.Today.Year
        m = Date.Today.Month - 1
        d = Date.Today.Day
        dateList.Clear()
        openList.Clear()
        highList.Clear()
        lowList.Clear()
        closeList.Clear()
        volList.Clear()
        endList.Clear()
        Try


            ' One decoded substring in the symbol is swapped for another while the address is
            ' built, then swapped back. The address joins the end day, the start day, then the
            ' symbol.
            symbol = symbol.Replace(StringDecoder.DecodeString("'"), StringDecoder.DecodeString("&İȷ"))
            Dim wr As Net.WebRequest = Net.WebRequest.Create(StringDecoder.DecodeString("") & m & StringDecoder.DecodeString("%ŧȼ") & d & StringDecoder.DecodeString("%Ťȼ") & y & StringDecoder.DecodeString("") & postedMonth & StringDecoder.DecodeString("%Šȼ") & postedDay & StringDecoder.DecodeString("%šȼ") & postedYear & StringDecoder.DecodeString("") & symbol)
            symbol = symbol.Replace(StringDecoder.DecodeString("&İȷ"), StringDecoder.DecodeString("'"))

            ' No proxy is used, and the request gives up after 15 seconds.
            wr.Proxy = Nothing
            wr.Timeout = 15000

            Dim response As Net.HttpWebResponse = wr.GetResponse
            If Not response Is Nothing Then
                statuscode = CInt(response.StatusCode)
            End If

            If statuscode = 200 Then
                Dim sr As New IO.StreamReader(response.GetResponseStream())
                Dim q As String
                Dim s() As String
                Dim dateString As String
                ' The first line is discarded as a header; the second is the first data row.
                q = sr.ReadLine
                q = sr.ReadLine
                Do While Not q Is Nothing
                    s = q.Split(",")
                    ' Shorter rows are skipped; kept values stay as raw strings for callers to
                    ' convert.
                    If s.Length >= 7 Then
                    dateString = s(0).Replace(StringDecoder.DecodeString("#"), "")
                    dateList.Add(dateString)

                    openList.Add(s(1))
                    highList.Add(s(2))
                    lowList.Add(s(3))
                    closeList.Add(s(4))
                    volList.Add(s(5))
                    endList.Add(s(6))
                    End If
                    q = sr.ReadLine
                Loop

                ' All seven lists are reversed together to stay index-aligned.
                dateList.Reverse()
                openList.Reverse()
                highList.Reverse()
                lowList.Reverse()
                closeList.Reverse()
                volList.Reverse()
                endList.Reverse()
                TrimIncompleteRows()

                ' Fewer than 100 usable rows is reported as 500 although the request returned 200.
                If closeList.Count < 100 Then
                    statuscode = 500
                End If
            End If
            response.Close()
            wr.Abort()

            ' Result is the HTTP status, 500 for too little data, or Nothing when any step throws.
            Return statuscode
        Catch ex As Exception
        End Try

    End Function
    ''' <summary>
    ''' Does nothing when the stored last date is today; otherwise reads only the first line of the
    ''' reply as one row.
    ''' </summary>
    Function FetchLatestQuote(ByVal symbol As String)
        Dim moneydate As Double = Date.Today.ToOADate
        Try
            Dim myDate As Date = dateList(closeList.Count - 1)
            If myDate.ToOADate <> moneydate Then
                symbol = symbol.Replace(StringDecoder.DecodeString("'"), StringDecoder.DecodeString("&İȷ")) ' Changes special characters(e.g.&) to .Net readable chraacters.
                Dim wr As Net.WebRequest = Net.WebRequest.Create(StringDecoder.DecodeString("") & symbol & StringDecoder.DecodeString("")) 'Retrieves the online csv 
                symbol = symbol.Replace(StringDecoder.DecodeString("&İȷ"), StringDecoder.DecodeString("'"))
                wr.Proxy = Nothing
                wr.Timeout = 15000
                Dim response As Net.HttpWebResponse = wr.GetResponse
                Dim sr As New IO.StreamReader(response.GetResponseStream())
                Dim q As String = sr.ReadLine
                Dim dateString As String
                Dim s() As String = q.Split(",")
                Dim newdate As String
                Dim newdate2() As String
                dateString = s(0).Replace(StringDecoder.DecodeString("#"), "") ' Remove weird character thtat streamreader adds
                ' Parts a/b/c are reordered as c, a, b joined by a decoded separator.
                newdate2 = dateString.Split("/")
                newdate = newdate2(2) & StringDecoder.DecodeString(",") & newdate2(0) & StringDecoder.DecodeString(",") & newdate2(1)
                If CDbl(s(4)) > 0 Then 'If close price greater than zero then add to arraylists
                    dateList.Add(newdate)
                    openList.Add(s(1))
                    highList.Add(s(2))
                    lowList.Add(s(3))
                    closeList.Add(s(4))
                    volList.Add(s(5))
                    endList.Add(s(6))
                End If

                response.Close()
                wr.Abort()
                ' Drops the appended row again if its date does not advance or its volume is zero.
                TrimIncompleteRows()
            End If
        Catch ex As Exception

        End Try

    End Function
    ''' <summary>
    ''' Removes the last row when its date is not later than the one before, then removes the new
    ''' last row when its volume equals zero, so at most two rows go per call.
    ''' </summary>
    Function TrimIncompleteRows()
        Try
            ' With fewer than two rows or a date that will not convert, the exception skips both
            ' checks.
            Dim latestDate As Date = dateList(closeList.Count - 1)
            Dim previousDate As Date = dateList(closeList.Count - 2)
            If latestDate.ToOADate <= previousDate.ToOADate Then
                ' closeList is removed last because every index comes from closeList.Count;
                ' shrinking it first would shift the index and remove the wrong entries.
                dateList.RemoveAt(closeList.Count - 1)
                openList.RemoveAt(closeList.Count - 1)
                highList.RemoveAt(closeList.Count - 1)
                lowList.RemoveAt(closeList.Count - 1)
                volList.RemoveAt(closeList.Count - 1)
                endList.RemoveAt(closeList.Count - 1)
                closeList.RemoveAt(closeList.Count - 1)
            End If
            If volList(closeList.Count - 1) = 0 Then
                dateList.RemoveAt(closeList.Count - 1)
                openList.RemoveAt(closeList.Count - 1)
                highList.RemoveAt(closeList.Count - 1)
                lowList.RemoveAt(closeList.Count - 1)
                volList.RemoveAt(closeList.Count - 1)
                endList.RemoveAt(closeList.Count - 1)
                closeList.RemoveAt(closeList.Count - 1)

            End If

        Catch ex2 As Exception

        End Try
    End Function
    Function GetClosePriceRange(ByVal start As Integer, ByVal count As Integer)
        Try
            Dim roll As ArrayList = closeList.GetRange(start, count)
            Return roll
        Catch ex As Exception

        End Try
    End Function
    Function GetClosePrice(ByVal index As Integer)
        Try

            Return closeList(index)
        Catch ex As Exception

        End Try
    End Function
    Function GetRowCount()
        ' All seven lists grow and shrink together, so endList gives the row count.
        Dim rolltotal As Integer = endList.Count
        Try
            Return rolltotal
        Catch ex As Exception

        End Try
    End Function
    Function GetLastDate()
        Try
            If IsDate(dateList(endList.Count - 1)) Then
                ' CallByName invokes a member named by a decoded string on the stored date string
                ' and expects a string array; parts 1, 2 and 0 are joined with a decoded
                ' separator.
                Dim dayString() As String = CallByName(dateList(endList.Count - 1), StringDecoder.DecodeString("VŴɯͫѵ"), CallType.Get, StringDecoder.DecodeString(","))
                Dim whatDate As String = dayString(1) & StringDecoder.DecodeString(".") & dayString(2) & StringDecoder.DecodeString(".") & dayString(0)
                Return whatDate
            Else
                ' When the stored value is not a date, today's Date is returned rather than a
                ' string.
                Dim mystuff As Date = Date.Now
                Return mystuff.Date
            End If
        Catch ex As Exception

        End Try
    End Function
    Function GetLastClosePrice() ' Gets latest close of the known price list.
        Try

            Return closeList(endList.Count - 1)
        Catch ex As Exception

        End Try
    End Function
    Function GetMarketStatus(ByVal symbol As String)
        Dim moneydate As Double = Date.Today.ToOADate
        Dim dateCheck As Date
        Dim dateMatch As Match
        Dim dateMatch2 As Match
        Try
            Dim regex1 As New Regex(StringDecoder.DecodeString("-Ōɒ"))
            Dim regex2 As New Regex(StringDecoder.DecodeString("-ŀɎ"))
            ' Matching starts at the symbol's second character; a match from either pattern
            ' returns 2 without reading stored data.
            dateMatch = regex1.Match(symbol, 1)
            dateMatch2 = regex2.Match(symbol, 1)
            If dateMatch.Success Or dateMatch2.Success Then
                Return 2
            Else
                ' Otherwise 1 means the stored latest day is not today, 2 that it is.
                dateCheck = dateList(closeList.Count - 1)
                If dateCheck.ToOADate <> moneydate Then
                    Return 1
                Else
                    Return 2
                End If
            End If
        Catch ex As Exception

        End Try

    End Function
    Function GetVolumeStatus()
        Dim volcheck As Object
        Try
            ' Returns 0 only when the combined last three volumes compare equal to zero, else 1;
            ' fewer than three rows give Nothing.
            volcheck = (volList(closeList.Count - 1) + volList(closeList.Count - 2) + volList(closeList.Count - 3))
            If volcheck = 0 Then
                Return 0
            Else
                Return 1
            End If

        Catch ex As Exception

        End Try

    End Function

End Module
