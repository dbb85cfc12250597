''' <summary>
''' Computes exponential moving averages of the closes in PriceHistory, either into fixed ArrayLists
''' for periods 5, 12, 26, 50 and 100 or into one shared list for any period. Each list lines up
''' with the price history by index. The first period-1 slots hold the placeholder 1.79E+308, the
''' slot at period-1 holds the simple average of the values from GetEndRange, and every later slot
''' applies the EMA recursion to that index's close. The getters only read what the builders have
''' already stored, so a build must run first. Every method swallows exceptions, so a failure yields
''' Nothing.
''' </summary>
Module EmaCalculator
    Dim ema5 As New ArrayList
    Public Ema12Series As New ArrayList
    Dim ema26, ema50, ema100 As New ArrayList
    ''' <summary>
    ''' BuildEmaList never clears this list, so repeated calls append one block after another, and
    ''' the k argument marks the offset where a call's block begins.
    ''' </summary>
    Public emalist As New ArrayList

    'Calculate EMA series for a fixed period
    Function BuildEmaSeries(ByVal j As Integer)
        Try
            ' The smoothing factor is 2/(period+1). For j = 5 it is 1/3, so each new value is one
            ' third of the close plus two thirds of the previous EMA.
            Dim k As Double = 2 / (j + 1)
            Dim sum As Double = 0
            Dim expma As Double
            Dim Count As Integer = 0
            If j = 5 Then
                ema5.Clear()
                For Each node In PriceHistory.GetEndRange(0, 5)
                    sum += node
                Next
                expma = sum / 5
                ' Fills indexes 0 to 3 with the placeholder, because no 5-period average exists
                ' before the fifth close.
                While Count < 4
                    ema5.Add(1.79E+308)
                    Count = Count + 1
                End While
                ' The list holds exactly four entries here, so inserting at index 4 appends the
                ' seed and puts it at the same index as the fifth close.
                ema5.Insert(4, expma)
                Count = Count + 1
                While Count < PriceHistory.GetCount()
                    Dim price As Object = PriceHistory.GetClose(Count)
                    ' Late-bound Object arithmetic. At Count = 5 the recursion reads the seed at
                    ' index 4, and each later step reads the value just added.
                    Dim cur_ema As Object = price * k + ema5.Item(Count - 1) * (1 - k)
                    ema5.Add(cur_ema)
                    Count = Count + 1
                End While
                ' The returned length equals GetCount() once the history has at least five
                ' entries.
                Return ema5.Count
            ElseIf j = 12 Then
                For Each node In PriceHistory.GetEndRange(0, 12)
                    sum += node
                Next
                expma = sum / 12
                While Count < 11
                    Ema12Series.Add(1.79E+308)
                    Count = Count + 1
                End While
                ' As in the other branches, the seed lands at index period-1, here 11.
                Ema12Series.Insert(11, expma)
                Count = Count + 1
                While Count < PriceHistory.GetCount()
                    Dim price As Object = PriceHistory.GetClose(Count)
                    Dim cur_ema As Object = price * k + Ema12Series.Item(Count - 1) * (1 - k)
                    Ema12Series.Add(cur_ema)
                    Count = Count + 1
                End While
                Return Ema12Series.Count
            ElseIf j = 26 Then
                ema26.Clear()
                For Each node In PriceHistory.GetEndRange(0, 26)
                    sum += node
                Next
                expma = sum / 26
                While Count < 25
                    ema26.Add(1.79E+308)
                    Count = Count + 1
                End While
                ema26.Insert(25, expma)
                Count = Count + 1
                While Count < PriceHistory.GetCount()
                    Dim price As Object = PriceHistory.GetClose(Count)
                    Dim cur_ema As Object = price * k + ema26.Item(Count - 1) * (1 - k)
                    ema26.Add(cur_ema)
                    Count = Count + 1
                End While
                Return ema26.Count
            ElseIf j = 50 Then
                ema50.Clear()
                For Each node In PriceHistory.GetEndRange(0, 50)
                    sum += node
                Next
                expma = sum / 50
                While Count < 49
                    ema50.Add(1.79E+308)
                    Count = Count + 1
                End While
                ema50.Insert(49, expma)
                Count = Count + 1
                While Count < PriceHistory.GetCount()
                    Dim price As Object = PriceHistory.GetClose(Count)
                    Dim cur_ema As Object = price * k + ema50.Item(Count - 1) * (1 - k)
                    ema50.Add(cur_ema)
                    Count = Count + 1
                End While
                Return ema50.Count
            ElseIf j = 100 Then
                ema100.Clear()
                For Each node In PriceHistory.GetEndRange(0, 100)
                    sum += node
                Next
                expma = sum / 100
                While Count < 99
                    ema100.Add(1.79E+308)
                    Count = Count + 1
                End While
                ema100.Insert(99, expma)
                Count = Count + 1
                While Count < PriceHistory.GetCount()
                    Dim price As Object = PriceHistory.GetClose(Count)
                    Dim cur_ema As Object = price * k + ema100.Item(Count - 1) * (1 - k)
                    ema100.Add(cur_ema)
                    Count = Count + 1
                End While
                Return ema100.Count
            End If
        Catch ex As Exception

        End Try
    End Function

    Function BuildEmaList(ByVal j As Integer, ByVal k As Integer)
        Try
            Dim kk As Double = 2 / (j + 1)
            Dim sum As Double = 0
            Dim expma As Double
            Dim Count As Integer = 0
            For Each node In PriceHistory.GetEndRange(0, j)
                sum += node
            Next
            expma = sum / j
            While Count < j - 1
                emalist.Add(1.79E+308)
                Count = Count + 1
            End While
            ' If emalist held exactly k entries before this call, the placeholders bring it to
            ' k+j-1 and this insert appends. A larger k makes Insert throw, and the catch returns
            ' Nothing.
            emalist.Insert(j - 1 + k, expma)
            Count = Count + 1
            Dim y_sum As Object
            While Count < PriceHistory.GetCount()
                Dim nodeY As Object = PriceHistory.GetClose(Count)
                ' Reads this call's previous value at offset k. With k = 0 and j = 12, the step at
                ' Count = 12 reads the seed at index 11.
                y_sum = nodeY * kk + emalist(k + Count - 1) * (1 - kk)
                emalist.Add(y_sum)
                Count = Count + 1
            End While
            Return emalist.Count
        Catch ex As Exception
        End Try
    End Function

    Function GetEmaListValue(ByVal j As Integer, ByVal k As Integer)
        Try
            ' j is the index within the block that starts at offset k, matching the offset given
            ' to BuildEmaList.
            Return emalist.Item(j + k)
        Catch ex As Exception
        End Try
    End Function

    Function GetEmaSeriesValue(ByVal j As Integer, ByVal k As Integer)
        Try
            ' A period other than the five built ones falls through without a return, and an
            ' out-of-range k is caught; both give Nothing.
            If j = 5 Then
                Return ema5.Item(k)
            ElseIf j = 12 Then
                Return Ema12Series.Item(k)
            ElseIf j = 26 Then
                Return ema26.Item(k)
            ElseIf j = 50 Then
                Return ema50.Item(k)
            ElseIf j = 100 Then
                Return ema100.Item(k)
            End If
        Catch ex As Exception

        End Try
    End Function

End Module
