' Downloads a price history and a latest quote over HTTP for the name passed as addr. Both are
' kept in module-level lists of strings that the getters read by index. FetchQuotes refills the
' history lists and the time range, and FetchLatestQuote refills the latest-quote lists with one
' entry each. Every getter catches and discards exceptions, so it returns Nothing when its index
' is out of range or its list is empty. The max and min getters sort the values numerically, so
' the stored strings must convert with CDbl.
Imports System.Collections
Imports System.Net
Imports System.IO

Module QuoteSeries
    ''' <summary>
    ''' Set by FetchQuotes from the second and third comma fields of the header line it keeps, and
    ''' read by GetMinTime and GetMaxTime.
    ''' </summary>
    Dim timemin, timemax As String
    ''' <summary>
    ''' FetchQuotes fills these history lists row by row in step, so index n in each refers to the
    ''' same row. endList repeats the close column.
    ''' </summary>
    Dim dateList As New ArrayList, openList As New ArrayList, highList As New ArrayList, lowList As New ArrayList, closeList As New ArrayList, endList As New ArrayList, volList As New ArrayList
    ''' <summary>
    ''' Latest-quote lists, each holding one entry after a successful FetchLatestQuote.
    ''' </summary>
    Dim dateLast As New ArrayList, openLast As New ArrayList, highLast As New ArrayList, lowLast As New ArrayList, closeLast As New ArrayList, endLast As New ArrayList, volLast As New ArrayList, prevopen As New ArrayList, chng As New ArrayList, perchg As New ArrayList
    Dim timeList As New ArrayList, timeLast As New ArrayList


    ''' <summary>
    ''' Returns the HTTP status code, or Nothing if the request or parsing throws. The history lists
    ''' are cleared first, so a failed call leaves them empty or partly filled.
    ''' </summary>
    Public Function FetchQuotes(ByVal addr As String)

        Dim responceCode, i As Integer : i = 0

        Dim responceHTTP As HttpWebResponse
        Dim requestHTTP As WebRequest

        Dim readStream As StreamReader

        Dim arr As String

        Dim baseInfo, timeInfo As String
        Dim t() As String
        dateList.Clear()
        openList.Clear()
        highList.Clear()
        lowList.Clear()
        closeList.Clear()
        volList.Clear()
        endList.Clear()
        Try
            ' Apostrophes in addr are replaced before it is placed in the request string, followed
            ' by .txt.
            addr = addr.Replace("'", "&İȷ")
            requestHTTP = WebRequest.Create("http://www.quotes.example/quotedb/emailhist.asp?file=" & addr & ".txt")
            requestHTTP.Proxy = Nothing
            ' Timeout is in milliseconds, so 15 seconds.
            requestHTTP.Timeout = 15000

            responceHTTP = CType(requestHTTP.GetResponse(), HttpWebResponse)
            If Not responceHTTP Is Nothing Then
                responceCode = responceHTTP.StatusCode
            End If
            ' Any other status that reaches here skips parsing and is returned with the lists
            ' empty.
            If responceCode = 200 Then


                readStream = New StreamReader(responceHTTP.GetResponseStream())
                arr = readStream.ReadLine()

                ' After the first line, 15 more are read. The one read when i is 6, the eighth
                ' line of the response, is kept as the header holding the time range.
                For i = 0 To 14
                    arr = readStream.ReadLine
                    If (i = 6) Then
                        baseInfo = arr
                    End If

                Next
                ' Semicolons in the header become hyphens before the comma split. If fewer than
                ' eight lines arrived, baseInfo is Nothing and Replace throws into the Catch.
                timeInfo = baseInfo.Replace(";", "-")
                t = timeInfo.Split(",")
                timemin = t(1)
                timemax = t(2)


                ' The first pass parses the last line read by the header loop, the sixteenth line,
                ' so that line is kept as a row if it has six fields.
                While Not arr Is Nothing
                    Dim arr1() As String = arr.Split(",")
                    ' Rows with fewer than six comma fields are skipped. Columns are taken as
                    ' date, close, high, low, open and volume, in that order.
                    If arr1.Length >= 6 Then
                    dateList.Add(arr1(0))
                    closeList.Add(arr1(1))
                    endList.Add(arr1(1))
                    highList.Add(arr1(2))
                    lowList.Add(arr1(3))
                    openList.Add(arr1(4))
                    volList.Add(arr1(5))
                    End If
                    arr = readStream.ReadLine
                End While
            End If
            responceHTTP.Close()
            requestHTTP.Abort()
            Return responceCode
        Catch ex As Exception
            ' Only closes the response; the function then returns Nothing.
            If responceHTTP IsNot Nothing Then responceHTTP.Close()
        End Try
    End Function
    ''' <summary>
    ''' Reads only the first line of the response, a comma-separated record of at least ten fields,
    ''' and has no Return, so it yields Nothing. On failure the latest lists stay cleared or partly
    ''' filled.
    ''' </summary>
    Public Function FetchLatestQuote(ByVal addr As String)


        prevopen.Clear()
        chng.Clear()
        perchg.Clear()
        dateLast.Clear()
        openLast.Clear()
        highLast.Clear()
        lowLast.Clear()
        closeLast.Clear()
        volLast.Clear()
        endLast.Clear()

        Dim responceHTTP As HttpWebResponse
        Dim requestHTTP As WebRequest

        Dim readStream As StreamReader

        Dim arr As String

        Dim listOfLastInfo(), lastDate, lastDate2(), newLastDate As String
        Try
            addr = addr.Replace("'", "&İȷ")

            requestHTTP = WebRequest.Create("http://www.quotes.example/quotedb/emaillast.asp?file=" & addr & ".txt")
            requestHTTP.Proxy = Nothing
            responceHTTP = CType(requestHTTP.GetResponse(), HttpWebResponse)

            readStream = New StreamReader(responceHTTP.GetResponseStream())
            arr = readStream.ReadLine


            listOfLastInfo = arr.Split(",")
            ' The date field loses its # marks, and its slash-separated parts a/b/c are stored as
            ' c,a,b.
            lastDate = listOfLastInfo(0).Replace("#", "")
            lastDate2 = lastDate.Split("/")
            newLastDate = lastDate2(2) & "," & lastDate2(0) & "," & lastDate2(1)
            dateLast.Add(newLastDate)
            ' Fields 1 to 9 map to open, high, low, close, volume, end, previous open, change and
            ' percent change, and the last has its # marks removed.
            openLast.Add(listOfLastInfo(1))
            highLast.Add(listOfLastInfo(2))
            lowLast.Add(listOfLastInfo(3))
            closeLast.Add(listOfLastInfo(4))
            volLast.Add(listOfLastInfo(5))
            endLast.Add(listOfLastInfo(6))
            prevopen.Add(listOfLastInfo(7))
            chng.Add(listOfLastInfo(8))
            perchg.Add(listOfLastInfo(9).Replace("#", ""))
            responceHTTP.Close()
            requestHTTP.Abort()

        Catch ex As Exception
            If responceHTTP IsNot Nothing Then responceHTTP.Close()

        End Try
    End Function
    ''' <summary>
    ''' Counts closeList, which FetchQuotes fills in step with every other history list, so the
    ''' count serves as the bar count for all of them.
    ''' </summary>
    Public Function GetCount()
        Try
            Dim totalItems As Integer
            totalItems = closeList.Count

            Return totalItems
        Catch ex As Exception

        End Try
    End Function
    Public Function GetDate(ByVal intPa As Integer)
        Try
            Dim datePos As Object
            datePos = dateList(intPa)
            Return datePos
        Catch ex As Exception

        End Try
    End Function
    Public Function GetVolume(ByVal intPa As Integer)
        Try
            Dim volPos As Object
            volPos = volList(intPa)
            Return volPos
        Catch ex As Exception

        End Try
    End Function
    Public Function GetMaxVolume()
        Try
            Dim maxOfVol As Object
            ' CDbl converts each stored string so the sort is numeric. GetCount() − 1 is the last
            ' index because volList and closeList have equal length.
            Dim sorted = volList.Cast(Of Object)().OrderBy(Function(v) CDbl(v)).ToList()
            maxOfVol = sorted(GetCount() - 1)
            Return maxOfVol
        Catch ex As Exception

        End Try
    End Function
    Public Function GetMinVolume()
        Try
            Dim minOfVol As Object
            Dim sorted = volList.Cast(Of Object)().OrderBy(Function(v) CDbl(v)).ToList()
            minOfVol = sorted(0)
            Return minOfVol
        Catch ex As Exception

        End Try
    End Function
    ''' <summary>
    ''' different is the start index and lengths the item count. A range past the end throws and
    ''' yields Nothing.
    ''' </summary>
    Public Function GetDateRange(ByVal different As Integer, ByVal lengths As Integer)
        Try
            Dim rangeOfVol As ArrayList
            rangeOfVol = dateList.GetRange(different, lengths)
            Return rangeOfVol
        Catch ex As Exception

        End Try
    End Function
    Public Function GetClose(ByVal intPa As Integer)
        Try
            Dim closePos As Object
            closePos = closeList(intPa)
            Return closePos
        Catch ex As Exception

        End Try
    End Function

    Public Function GetMinEnd()
        Try
            Dim minOfEn As Object
            ' endList holds the close column, so this getter and GetMaxEnd return the lowest and
            ' highest close.
            Dim sorted = endList.Cast(Of Object)().OrderBy(Function(v) CDbl(v)).ToList()
            minOfEn = sorted(0)
            Return minOfEn
        Catch ex As Exception

        End Try
    End Function
    Public Function GetMaxEnd()
        Try
            Dim maxOfEn As Object
            Dim sorted = endList.Cast(Of Object)().OrderBy(Function(v) CDbl(v)).ToList()
            maxOfEn = sorted(GetCount() - 1)
            Return maxOfEn
        Catch ex As Exception

        End Try

    End Function
    Public Function GetMaxTime()
        Try
            Dim tmax As String

            tmax = timemax

            Return tmax
        Catch ex As Exception

        End Try
    End Function
    Public Function GetMinTime()
        Try
            Dim tmin As String

            tmin = timemin

            Return tmin
        Catch ex As Exception

        End Try
    End Function
    Public Function GetLatestClose(ByVal intPa As Integer)
        Try
            Dim lastCl As Object

            lastCl = closeLast(intPa)

            Return lastCl
        Catch ex As Exception

        End Try
    End Function
    Public Function GetLatestOpen(ByVal intPa As Integer)
        Try
            Dim lastOp As Object

            lastOp = openLast(intPa)

            Return lastOp
        Catch ex As Exception

        End Try
    End Function
    Public Function GetLatestHigh(ByVal intPa As Integer)
        Try

            Dim lasthi As Object
            lasthi = highLast(intPa)

            Return lasthi
        Catch ex As Exception

        End Try
    End Function
    Public Function GetLatestLow(ByVal intPa As Integer)
        Try
            Dim lastlo As Object

            lastlo = lowLast(intPa)

            Return lastlo
        Catch ex As Exception

        End Try
    End Function
    Public Function GetFirstPreviousOpen()
        Try
            Dim prevopn As Object

            prevopn = prevopen(0)


            Return prevopn
        Catch ex As Exception

        End Try
    End Function

    Public Function GetFirstChange()
        Try
            Dim changel As Object

            changel = chng(0)
            Return changel

        Catch ex As Exception

        End Try
    End Function
    Public Function GetFirstPercentChange()
        Try
            Dim perc As Object

            perc = perchg(0)
            Return perc

        Catch ex As Exception

        End Try
    End Function
    Public Function GetFirstLatestEnd()
        Try
            Dim endLast1 As Object

            endLast1 = endLast(0)

            Return endLast1
        Catch ex As Exception

        End Try
    End Function
    ''' <summary>
    ''' FetchLatestQuote stores one entry per list, so these last-index getters read the same entry
    ''' as index 0.
    ''' </summary>
    Public Function GetLastLatestEnd()
        Try
            Dim endLast1 As Object

            endLast1 = endLast(endLast.Count - 1)

            Return endLast1
        Catch ex As Exception

        End Try
    End Function
    Public Function GetLastLatestDate()
        Try
            Dim lastD As Object
            lastD = dateLast(dateLast.Count - 1)
            Return lastD
        Catch ex As Exception

        End Try
    End Function
    Public Function GetLastLatestClose()
        Try
            Dim closeL As Object

            closeL = closeLast(closeLast.Count - 1)

            Return closeL
        Catch ex As Exception

        End Try
    End Function
    Public Function GetOpen(ByVal i As Integer)
        Try
            Dim openl As Object

            openl = openList(i)
            Return openl
        Catch ex As Exception

        End Try
    End Function
    Public Function GetFormattedTime()
        Try
            Dim timeLas As String
            Dim timeLastF As String
            timeLas = timeLast(timeLast.Count - 1)
            ' A five-character time gets a leading 1, then ; is inserted at positions 2 and 5 and
            ' ! at the front. For example, 93015 becomes 193015, then 19;3015, then 19;30;15, then
            ' !19;30;15.
            If timeLas.Length = 5 Then
                timeLas = timeLas.Insert(0, "1")
            End If
            timeLas = timeLas.Insert(2, ";")
            timeLas = timeLas.Insert(5, ";")
            timeLas = timeLas.Insert(0, "!")
            timeLastF = timeLas

            Return timeLastF
        Catch ex As Exception

        End Try
    End Function

End Module
