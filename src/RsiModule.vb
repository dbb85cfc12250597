' Computes a relative strength index series into the module-level list index, which GetRsiAt reads
' after ComputeRsi has run. Gains and losses are split into two parallel lists, with losses kept
' as negative numbers. Each list is smoothed as avg = (previous avg * (n-1) + current) / n, and rs
' = gain / -loss is then turned into 100 - 100 / (1 + rs). Only periods 14 and 15 produce values;
' any other period leaves index empty.
Option Explicit On
Imports System.Math
Module RsiModule
    Dim index As New ArrayList
    Public Function ComputeRsi(ByVal period As Integer)
        Dim sum = 0
        Dim rsi_index = 0
        Dim i = 0
        Dim list = New ArrayList()
        Dim list_minus = New ArrayList()
        Dim avg_gain = New ArrayList()
        Dim avg_minus = New ArrayList()
        Dim rsi_list = New ArrayList()
        Try
            index.Clear()
            ' Builds bar-to-bar changes. The variable sum serves as the bar index, and slot 0 is
            ' seeded with 0 because the first price has no predecessor.
            If period = 14 Then
                list.Add(0)
                list_minus.Add(0)
                sum = sum + 1
                Do While sum < PriceHistory.GetCount()
                    Dim change = PriceHistory.GetClose(sum) - PriceHistory.GetClose(sum - 1)
                    If (change > 0) Then
                        list.Add(change)
                        list_minus.Add(0)
                    Else
                        list_minus.Add(change)
                        list.Add(0)
                    End If
                    sum = sum + 1
                Loop
                ' Smoothing starts at index 2 from zero seeds at 0 and 1, so the change at index 1
                ' never enters the averages and the first two RSI values are 0.
                Do While i < 2
                    avg_gain.Add(0)
                    avg_minus.Add(0)
                    rsi_list.Add(0)
                    i = i + 1
                Loop

                Do While i < PriceHistory.GetCount()
                    Dim avg_gain_value = (avg_gain(i - 1) * (period - 1) + list(i)) / period
                    Dim avg_minus_value = (avg_minus(i - 1) * (period - 1) + list_minus(i)) / period
                    avg_gain.Add(avg_gain_value)
                    avg_minus.Add(avg_minus_value)

                    ' With gains and no averaged loss, rs is stored as 1.79E+308, which the conversion
                    ' below turns into an RSI of 100; with neither, and for the zero seeds, it is 0.
                    If (avg_minus_value <> 0) Then
                        ' Negating the loss average makes rs positive: an average gain of 2 and an
                        ' average loss of -1 give rs 2 and an RSI of 100 - 100/3, about 66.67.
                        Dim rs = avg_gain_value / -avg_minus_value
                        rsi_list.Add(rs)
                    Else
                        rsi_list.Add(If(avg_gain_value > 0, 1.79E+308, 0))
                    End If
                    i = i + 1
                Loop
                While rsi_index < PriceHistory.GetCount()
                    Dim RSI_value = (100 - (100 / (1 + rsi_list.Item(rsi_index))))
                    index.Add(RSI_value)
                    rsi_index = rsi_index + 1
                End While
            ElseIf period = 15 Then
                Dim avg_add As Double = 0
                Dim range_start = 0
                Do While sum < 13
                    list.Add(0)
                    list_minus.Add(0)
                    sum = sum + 1
                Loop
                While sum < PriceHistory.GetCount()
                    For Each eachObj As Object In PriceHistory.GetCloseRange(range_start, 14)
                        avg_add = avg_add + eachObj
                    Next
                    Dim change = PriceHistory.GetClose(sum) - (avg_add / 14)
                    If (change > 0) Then
                        list.Add(change)
                        list_minus.Add(0)
                    Else
                        list_minus.Add(change)
                        list.Add(0)
                    End If
                    avg_add = 0
                    range_start = range_start + 1
                    sum = sum + 1
                End While
                ' The seeds run through index 14, and the smoothing uses fixed 13/14 weights
                ' rather than the period argument.
                Do While i < 15
                    avg_gain.Add(0)
                    avg_minus.Add(0)
                    rsi_list.Add(0)
                    i = i + 1
                Loop

                Do While i < PriceHistory.GetCount()
                    Dim avg_gain_value = (avg_gain(i - 1) * 13 + list(i)) / 14
                    Dim avg_minus_value = (avg_minus(i - 1) * 13 + list_minus(i)) / 14
                    avg_gain.Add(avg_gain_value)
                    avg_minus.Add(avg_minus_value)

                    If (avg_minus_value <> 0) Then
                        Dim rs = avg_gain_value / -avg_minus_value
                        rsi_list.Add(rs)
                    Else
                        rsi_list.Add(If(avg_gain_value > 0, 1.79E+308, 0))
                    End If
                    i = i + 1
                Loop
                While rsi_index < PriceHistory.GetCount()
                    Dim RSI_value = (100 - (100 / (1 + rsi_list.Item(rsi_index))))
                    index.Add(RSI_value)
                    rsi_index = rsi_index + 1
                End While
            End If
        Catch ex As Exception
        End Try
    End Function
    ''' <summary>
    ''' Returns the stored RSI only when it lies strictly between -2 and 200, otherwise the
    ''' placeholder. An index past the end is swallowed and yields Nothing.
    ''' </summary>
    Public Function GetRsiAt(i As Integer)
        Try
            If (index(i) > -2 And index(i) < 200) Then
                GetRsiAt = index(i)
            Else
                GetRsiAt = 1.79E+308
            End If
        Catch ex As Exception
        End Try
    End Function
End Module
