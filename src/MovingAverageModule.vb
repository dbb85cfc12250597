' Builds simple moving averages of the values PriceHistory.GetEndRange yields and stores them in
' shared ArrayLists that other code reads back by index. ComputeSmaForPeriod fills one of three
' fixed-period lists (5, 10, 25), and ComputeSmaListCount fills smalist for any period. The
' getters only read, so a compute call must run before the matching read. Each list begins with
' period-1 placeholder entries, so it holds one entry per price when there are at least period
' prices.
Option Explicit On
Module MovingAverageModule
    Public Sma5Values As New ArrayList
    Public Sma10Values As New ArrayList
    Public Sma25Values As New ArrayList
    ''' <summary>
    ''' smalist is never cleared here, so every ComputeSmaListCount call appends another set of
    ''' placeholders and averages after what it already holds.
    ''' </summary>
    Public smalist As New ArrayList
    ''' <summary>
    ''' Returns the new list length, or Nothing for any other period or when an exception is
    ''' swallowed. Example with 7 prices and period 5: four placeholders, then windows starting at j
    ''' = 0, 1 and 2 give three averages, so 7 is returned.
    ''' </summary>
    Public Function ComputeSmaForPeriod(ByVal smaperiod As Integer) As Object
        Dim j As Integer = 0
        Dim count As Integer = 0
        Dim sumclose As Decimal
        Dim averageclose As Decimal
        Try
            If smaperiod = 5 Then
                Sma5Values.Clear()
                While count < smaperiod - 1
                    Sma5Values.Add(1.79E+308)
                    count = count + 1
                End While
                ' The last window starts at count minus period, so every window spans period
                ' values; with fewer prices than the period, only placeholders are added.
                While j <= PriceHistory.GetCount() - smaperiod
                    sumclose = 0S
                    For Each o As Object In PriceHistory.GetEndRange(j, smaperiod)
                        sumclose = sumclose + o
                    Next

                    averageclose = sumclose / smaperiod
                    Sma5Values.Add(averageclose)
                    j = j + 1
                End While
                ComputeSmaForPeriod = Sma5Values.Count
            ElseIf smaperiod = 10 Then
                Sma10Values.Clear()
                While count < smaperiod - 1
                    Sma10Values.Add(1.79E+308)
                    count = count + 1
                End While
                While j <= PriceHistory.GetCount() - smaperiod
                    sumclose = 0S
                    For Each o As Object In PriceHistory.GetEndRange(j, smaperiod)
                        sumclose = sumclose + o
                    Next

                    averageclose = sumclose / smaperiod
                    Sma10Values.Add(averageclose)
                    j = j + 1
                End While
                ComputeSmaForPeriod = Sma10Values.Count
            ElseIf smaperiod = 25 Then
                Sma25Values.Clear()
                While count < smaperiod - 1
                    Sma25Values.Add(1.79E+308)
                    count = count + 1
                End While
                While j <= PriceHistory.GetCount() - smaperiod
                    sumclose = 0S
                    For Each o As Object In PriceHistory.GetEndRange(j, smaperiod)
                        sumclose = sumclose + o
                    Next

                    averageclose = sumclose / smaperiod
                    Sma25Values.Add(averageclose)
                    j = j + 1
                End While
                ComputeSmaForPeriod = Sma25Values.Count
            End If

        Catch ex As Exception

        End Try
    End Function
    ''' <summary>
    ''' Uses the same windowing as ComputeSmaForPeriod but writes into smalist. The returned count
    ''' includes whatever smalist held before the call.
    ''' </summary>
    Public Function ComputeSmaListCount(ByVal smaperiod As Integer)
        Dim j As Integer = 0
        Dim count As Integer = 0
        Dim sumclose As Decimal
        Dim averageclose As Decimal
        Try
            While count < smaperiod - 1
                smalist.Add(1.79E+308)
                count = count + 1
            End While
            While j <= PriceHistory.GetCount() - smaperiod
                sumclose = 0S
                For Each o As Object In PriceHistory.GetEndRange(j, smaperiod)
                    sumclose = sumclose + o
                Next

                averageclose = sumclose / smaperiod
                smalist.Add(averageclose)
                j = j + 1
            End While
            ComputeSmaListCount = smalist.Count
        Catch ex As Exception

        End Try
    End Function
    ''' <summary>
    ''' Reads smalist at position smaperiod + i, so i = 0 with period 5 returns entry 5. An
    ''' out-of-range index is swallowed and yields Nothing.
    ''' </summary>
    Public Function GetSmaListAt(ByVal smaperiod As Integer, ByVal i As Integer)
        Try
            GetSmaListAt = smalist(smaperiod + i)
        Catch ex As Exception

        End Try
    End Function
    ''' <summary>
    ''' Has no error handling, so an index past the end raises to the caller; periods other than 5,
    ''' 10 and 25 return Nothing.
    ''' </summary>
    Public Function GetSmaByPeriod(ByVal period As Integer, ByVal i As Integer) As Object
        If period = 5 Then
            GetSmaByPeriod = Sma5Values.Item(i)
        ElseIf period = 10 Then
            GetSmaByPeriod = Sma10Values.Item(i)
        ElseIf period = 25 Then
            GetSmaByPeriod = Sma25Values.Item(i)
        End If
    End Function
End Module
