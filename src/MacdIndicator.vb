' Builds a MACD line, the difference of EmaCalculator's series values for 12 and 26, and a 9-value
' signal line for every bar PriceHistory counts. ComputeMacd refills both lists, GetMacd and
' GetSignal read them by bar index, and all three return Nothing on any error.
Imports System.Math
Imports System.Collections

Module MacdIndicator
    Private macdlist As New ArrayList, signal9 As New ArrayList
    Public Function ComputeMacd()
        Try
            Dim i, e As Integer, m As Double
            Dim g, l As Object
            i = 0
            e = 0

            macdlist.Clear()
            signal9.Clear()
            While i < PriceHistory.GetCount()
                l = EmaCalculator.GetEmaSeriesValue(12, i) - EmaCalculator.GetEmaSeriesValue(26, i)
                macdlist.Add(l)

                i = i + 1
            End While

            m = 0
            Dim multiple As Double = 0.2
            For Each o In macdlist.GetRange(25, 9)
                m += o
            Next

            Dim sum As Double = m / 9
            ' Indices 0 to 33 hold the 1.79E+308 filler and index 34 holds the mean of MACD values
            ' 25 to 33. With fewer than 34 bars, GetRange throws and the function returns Nothing.
            For e = 0 To 33
                signal9.Add(1.79E+308)
            Next
            signal9.Insert(34, sum)

            ' The For loop leaves e at 34, so smoothing starts at 35: signal = 0.2 × MACD + 0.8 ×
            ' previous signal.
            e = e + 1
            While e < PriceHistory.GetCount()

                g = (macdlist(e) * multiple + signal9(e - 1) * (1 - multiple))
                signal9.Add(g)

                e = e + 1
            End While

            Return macdlist.Count
        Catch ex As Exception

        End Try
    End Function

    Public Function GetMacd(ByVal intPa As Integer)
        Try
            Return macdlist(intPa)
        Catch ex As Exception

        End Try
    End Function
    Public Function GetSignal(ByVal intPa As Integer)
        Try
            Return signal9(intPa)
        Catch ex As Exception

        End Try
    End Function

End Module
