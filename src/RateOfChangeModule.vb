' Computes rate of change and momentum over a lag of roc_period - 1 prices into two parallel
' lists, which the getters read after ComputeRateOfChange has run.
Option Explicit On
Module RateOfChangeModule
    Public RocValues As New ArrayList
    Private momentum As New ArrayList
    Function ComputeRateOfChange(ByVal roc_period As Integer)
        Dim i As Integer = 0
        Try
            RocValues.Clear()
            momentum.Clear()
            While i < roc_period - 1
                RocValues.Add(1.79E+308)
                momentum.Add(1.79E+308)
                i = i + 1
            End While
            While i < PriceHistory.GetCount()
                Dim close As Double = CDbl(PriceHistory.GetClose(i))
                ' With roc_period 10, index 9 is measured against index 0, and a rise from 50 to
                ' 55 gives a ROC of 10.
                Dim close_1 As Double = CDbl(PriceHistory.GetClose(i - roc_period + 1))
                Dim roc_value As Double = (close - close_1) / close_1 * 100
                Dim moment As Double = close - close_1
                momentum.Add(moment)
                RocValues.Add(roc_value)
                i = i + 1
            End While
        Catch ex As Exception

        End Try
    End Function
    Function GetRocAt(ByVal i As Integer)
        Try
            ' Values outside the open range -200 to 200 come back as the placeholder, including
            ' the NaN or infinity that a zero earlier close produces.
            If RocValues(i) > -200 And RocValues(i) < 200 Then
                GetRocAt = RocValues(i)
            Else
                GetRocAt = 1.79E+308
            End If
        Catch ex As Exception

        End Try
    End Function
    Function GetMomentumAt(ByVal i As Integer)
        Try
            GetMomentumAt = momentum(i)
        Catch ex As Exception
        End Try
    End Function

End Module
