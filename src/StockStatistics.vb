''' <summary>
''' Each list is indexed like the price history. 1.79E+308 fills the slots that have no value yet,
''' so index x always refers to close x.
''' </summary>
Module StockStatistics
    Private fasto As New ArrayList
    Private slosto As New ArrayList
    Private fasto143 As New ArrayList
    Private slosto143 As New ArrayList
    ''' <summary>
    ''' j is the look-back length and k the smoothing length. Any exception is swallowed and leaves
    ''' the lists partly filled.
    ''' </summary>
    Public Function ComputeIndicators(ByVal j As Integer, ByVal k As Integer)
        Dim lc As Integer = 0
        Dim m As Integer = 0
        Dim n As Object
        Dim maxoma As Integer, minoma As Double
        Dim oma
        Dim x As Integer = 0
        maxoma = 0
        minoma = 0
        Dim high As New ArrayList
        Dim low As New ArrayList
        Dim max As Double = 100000000
        Dim min As Double = 0
        Try
            ' All four lists are cleared, so computing one variant discards the other.
            fasto.Clear()
            slosto.Clear()
            fasto143.Clear()
            slosto143.Clear()

            ' The first slow value, at index j + k - 2, averages fast indices j - 1 through j + k
            ' - 2.
            oma = j - 1
            If j = 14 Then
                Do While lc < 13
                    high.Add(1.79E+308)
                    low.Add(1.79E+308)
                    lc += 1
                Loop
                ' m stays 13 behind lc, so each 14-close window ends on the index it is stored at.
                ' high receives the lowest close and low the highest.
                While lc < PriceHistory.GetCount()
                    For Each z In PriceHistory.GetCloseRange(m, 14)
                        max = Math.Min(max, CDbl(z))
                        min = Math.Max(min, CDbl(z))
                    Next
                    high.Add(max)
                    low.Add(min)
                    ' Reset the seeds so windows share no extremes. Closes above 100000000 or
                    ' below 0 are clipped to the seed.
                    max = 100000000
                    min = 0
                    m += 1
                    lc += 1
                End While
                Do While x < 13
                    fasto143.Add(1.79E+308)
                    x += 1
                Loop
                Do While x < PriceHistory.GetCount()
                    ' Example: lowest 10, highest 20, close 15 gives 100 * 5 / 10 = 50. A flat
                    ' window gives 0 / 0.
                    n = ((100 * (PriceHistory.GetClose(x) - high(x))) / (low(x) - high(x)))
                    fasto143.Add(n)
                    x += 1
                Loop
                ' Fifteen equals j + k - 2 only when k is 3.
                Do While maxoma < 15
                    slosto143.Add(1.79E+308)
                    maxoma += 1
                Loop
                While maxoma < PriceHistory.GetCount()
                    ' On the last pass oma is count - k, so the range ends exactly at the last
                    ' fast value.
                    For Each z In fasto143.GetRange(CInt(oma), k)
                        minoma += z
                    Next
                    slosto143.Add(minoma / k)
                    minoma = 0
                    oma += 1
                    maxoma += 1
                End While
            Else
                Do While lc < j - 1
                    high.Add(1.79E+308)
                    low.Add(1.79E+308)
                    lc += 1
                Loop
                While lc < PriceHistory.GetCount()
                    For Each z In PriceHistory.GetCloseRange(m, j)
                        max = Math.Min(max, CDbl(z))
                        min = Math.Max(min, CDbl(z))
                    Next
                    high.Add(max)
                    low.Add(min)
                    max = 100000000
                    min = 0
                    m += 1
                    lc += 1
                End While
                Do While x < j - 1
                    fasto.Add(1.79E+308)
                    x += 1
                Loop
                Do While x < PriceHistory.GetCount()
                    n = ((100 * (PriceHistory.GetClose(x) - high(x))) / (low(x) - high(x)))
                    fasto.Add(n)
                    x += 1
                Loop
                Do While maxoma < j + k - 2
                    slosto.Add(1.79E+308)
                    maxoma += 1
                Loop
                While maxoma < PriceHistory.GetCount()
                    For Each z In fasto.GetRange(CInt(oma), k)
                        minoma += z
                    Next
                    slosto.Add(minoma / k)
                    minoma = 0
                    oma += 1
                    maxoma += 1
                End While
            End If
        Catch ex As Exception
        End Try
    End Function
    Public Function GetShortRatio(ByVal j As Integer)
        Try
            ' Only values strictly between -2 and 200 pass. Others, including NaN, return the
            ' sentinel. An index outside the list reaches the Catch and returns Nothing.
            If fasto143(j) > -2 And fasto143(j) < 200 Then Return fasto143(j) Else Return 1.79E+308
        Catch ex As Exception
        End Try
    End Function
    Public Function GetShortAverage(ByVal j As Integer)
        Try
            If slosto143(j) > -2 And slosto143(j) < 200 Then Return slosto143(j) Else Return 1.79E+308
        Catch ex As Exception
        End Try
    End Function
    Public Function GetRatio(ByVal j As Integer)
        Try
            If fasto(j) > -2 And fasto(j) < 200 Then Return fasto(j) Else Return 1.79E+308
        Catch ex As Exception
        End Try
    End Function
    Public Function GetAverage(ByVal j As Integer)
        Try
            If slosto(j) > -2 And slosto(j) < 200 Then Return slosto(j) Else Return 1.79E+308
        Catch ex As Exception
        End Try
    End Function
End Module
