' Computes a money flow index over a window of period bars from PriceHistory's high, low, close
' and volume. Typical price times volume counts as positive or negative flow depending on whether
' the typical price rose from the previous bar. The flows are then summed over a sliding window,
' and each pair of sums becomes 100 − 100/(1 + P/N). ComputeMoneyFlowIndex fills the module list
' that GetMoneyFlow reads, and both return Nothing if anything throws.
Imports System.Math
Imports System.Collections

Module MfiIndicator
    Private MFI As New ArrayList
    Public Function ComputeMoneyFlowIndex(ByVal period As Integer)
        Try
            Dim L1 As Integer, tyop, tyop2, tyop3, tyop5 As Double
            L1 = 1
            Dim i As Integer = 0, j As Integer = 0
            Dim itemsTP As New ArrayList, itemsMF As New ArrayList, itemsPMF As New ArrayList, itemsNMF As New ArrayList
            Dim sumsP As New ArrayList, sumsN As New ArrayList
            Dim l As Integer = 0
            Dim sumP As Double = 0, sumN As Double = 0, k1, k2
            Dim hll1 As ArrayList, hll1x As ArrayList, sad, sadx
            MFI.Clear()
            While j < PriceHistory.GetCount()
                tyop = PriceHistory.GetHigh(j)
                tyop2 = PriceHistory.GetLow(j)
                tyop3 = PriceHistory.GetClose(j)
                k1 = (tyop + tyop2 + tyop3) / 3
                itemsTP.Add(k1)
                itemsMF.Add(k1 * PriceHistory.GetVolume(j))
                j = j + 1
            End While
            itemsPMF.Add(0)
            itemsNMF.Add(0)
            l = l + 1
            ' A bar whose typical price equals the previous one counts as negative flow. Index 0
            ' has no previous bar and holds 0 in both lists.
            While l < PriceHistory.GetCount()
                If itemsTP(l) > itemsTP(l - 1) Then
                    itemsPMF.Add(itemsMF(l))
                    itemsNMF.Add(0)
                Else
                    itemsPMF.Add(0)
                    itemsNMF.Add(itemsMF(l))
                End If
                l = l + 1
            End While
            Dim m2 As Integer = 0
            While m2 < period
                sumsP.Add(1.79E+308)
                sumsN.Add(1.79E+308)
                m2 = m2 + 1
            End While

            ' Because L1 starts at 1, the window for result index m2 covers flows m2 − period + 1
            ' to m2. With period 14, the first sum, at index 14, adds flows 1 to 14.
            While m2 < PriceHistory.GetCount()
                hll1 = itemsPMF.GetRange(L1, period)
                For Each sad In hll1
                    sumP += sad
                Next
                hll1x = itemsNMF.GetRange(L1, period)
                For Each sadx In hll1x
                    sumN += sadx
                Next
                sumsP.Add(sumP)
                sumsN.Add(sumN)
                sumP = 0
                sumN = 0
                L1 = L1 + 1
                m2 = m2 + 1
            End While
            While i < period
                MFI.Add(1.79E+308)
                i = i + 1
            End While
            While i < PriceHistory.GetCount()
                ' Example: P = 3000 and N = 1000 give a ratio of 3 and an index of 100 − 25 = 75.
                k2 = sumsP(i) / sumsN(i)
                tyop5 = 100 - (100 / (1 + k2))

                MFI.Add(tyop5)
                i = i + 1
            End While
            Return Nothing
        Catch ex As Exception

        End Try
    End Function
    Public Function GetMoneyFlow(ByVal intPa As Integer)
        Try
            ' Any value not strictly between -200 and 200 comes back as the 1.79E+308 filler, and
            ' so do the filler values in the first period positions.
            If ((MFI(intPa) > -200) And (MFI(intPa) < 200)) Then
                Return MFI.Item(intPa)
            Else
                Return 1.79E+308
            End If

        Catch ex As Exception

        End Try
    End Function

End Module
