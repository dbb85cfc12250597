''' <summary>
''' Computes a stochastic oscillator over closing prices read from PriceHistory and keeps the
''' results in module-level lists that the getters read by index. ComputeStochastic must run first.
''' It finds the lowest and highest close in each j-close window, turns each close into a percentage
''' of that range (the fast line), then averages k consecutive fast values (the slow line). A j of
''' 14 fills the lists suffixed 14, and any other j fills the plain pair. Each list starts with
''' 1.79E+308 placeholders so that an index lines up with the price index it belongs to.
''' </summary>
Module StochasticOscillator
    Private fastStochastic As New ArrayList
    Private slowStochastic As New ArrayList
    Private fastStochastic14 As New ArrayList
    Private slowStochastic14 As New ArrayList
    Public Function ComputeStochastic(ByVal j As Integer, ByVal k As Integer)
        Dim lc As Integer = 0
        Dim m As Integer = 0
        Dim n As Object
        Dim maxoma As Integer, minoma As Double
        Dim oma
        Dim x As Integer = 0
        maxoma = 0
        minoma = 0
        Dim lowest As New ArrayList
        Dim highest As New ArrayList
        ' These start values are reset after every window, so each window's minimum and maximum
        ' are found from scratch on the assumption that closes lie between 0 and 100000000.
        Dim lowestSoFar As Double = 100000000
        Dim highestSoFar As Double = 0
        Try
            ' All four lists are cleared on every call, so afterwards only the pair for the branch
            ' taken holds data and the other pair's getters find empty lists.
            fastStochastic.Clear()
            slowStochastic.Clear()
            fastStochastic14.Clear()
            slowStochastic14.Clear()

            oma = j - 1
            If j = 14 Then
                Do While lc < 13
                    lowest.Add(1.79E+308)
                    highest.Add(1.79E+308)
                    lc += 1
                Loop
                ' m stays 13 behind lc, so each 14-close window ends on the index it is stored at.
                While lc < PriceHistory.GetCount()
                    For Each z In PriceHistory.GetCloseRange(m, 14)
                        lowestSoFar = Math.Min(lowestSoFar, CDbl(z))
                        highestSoFar = Math.Max(highestSoFar, CDbl(z))
                    Next
                    lowest.Add(lowestSoFar)
                    highest.Add(highestSoFar)
                    lowestSoFar = 100000000
                    highestSoFar = 0
                    m += 1
                    lc += 1
                End While
                Do While x < 13
                    fastStochastic14.Add(1.79E+308)
                    x += 1
                Loop
                Do While x < PriceHistory.GetCount()
                    ' Fast value is 100*(close - window low)/(window high - window low). For
                    ' example, a close of 12 with a low of 10 and a high of 15 gives 100*2/5 = 40.
                    n = ((100 * (PriceHistory.GetClose(x) - lowest(x))) / (highest(x) - lowest(x)))
                    fastStochastic14.Add(n)
                    x += 1
                Loop
                ' The slow line starts at index 15. With a k of 3, that first entry averages fast
                ' values 13, 14 and 15.
                Do While maxoma < 15
                    slowStochastic14.Add(1.79E+308)
                    maxoma += 1
                Loop
                While maxoma < PriceHistory.GetCount()
                    For Each z In fastStochastic14.GetRange(CInt(oma), k)
                        minoma += z
                    Next
                    slowStochastic14.Add(minoma / k)
                    minoma = 0
                    oma += 1
                    maxoma += 1
                End While
            Else
                Do While lc < j - 1
                    lowest.Add(1.79E+308)
                    highest.Add(1.79E+308)
                    lc += 1
                Loop
                While lc < PriceHistory.GetCount()
                    For Each z In PriceHistory.GetCloseRange(m, j)
                        lowestSoFar = Math.Min(lowestSoFar, CDbl(z))
                        highestSoFar = Math.Max(highestSoFar, CDbl(z))
                    Next
                    lowest.Add(lowestSoFar)
                    highest.Add(highestSoFar)
                    lowestSoFar = 100000000
                    highestSoFar = 0
                    m += 1
                    lc += 1
                End While
                Do While x < j - 1
                    fastStochastic.Add(1.79E+308)
                    x += 1
                Loop
                Do While x < PriceHistory.GetCount()
                    n = ((100 * (PriceHistory.GetClose(x) - lowest(x))) / (highest(x) - lowest(x)))
                    fastStochastic.Add(n)
                    x += 1
                Loop
                ' There are j+k-2 placeholders. With a j of 5 and a k of 3, slow(6) is the first
                ' real entry and averages fast(4), fast(5) and fast(6), the k values ending at its
                ' own index.
                Do While maxoma < j + k - 2
                    slowStochastic.Add(1.79E+308)
                    maxoma += 1
                Loop
                While maxoma < PriceHistory.GetCount()
                    For Each z In fastStochastic.GetRange(CInt(oma), k)
                        minoma += z
                    Next
                    slowStochastic.Add(minoma / k)
                    minoma = 0
                    oma += 1
                    maxoma += 1
                End While
            End If
        Catch ex As Exception
        End Try
    End Function
    ''' <summary>
    ''' Returns the stored value only when it lies strictly between -2 and 200; anything else,
    ''' including the placeholders, comes back as 1.79E+308. An index past the end raises an
    ''' exception, which is caught, and the function then returns Nothing.
    ''' </summary>
    Public Function GetFastStochastic14(ByVal j As Integer)
        Try
            If fastStochastic14(j) > -2 And fastStochastic14(j) < 200 Then Return fastStochastic14(j) Else Return 1.79E+308
        Catch ex As Exception
        End Try
    End Function
    Public Function GetSlowStochastic14(ByVal j As Integer)
        Try
            If slowStochastic14(j) > -2 And slowStochastic14(j) < 200 Then Return slowStochastic14(j) Else Return 1.79E+308
        Catch ex As Exception
        End Try
    End Function
    Public Function GetFastStochastic(ByVal j As Integer)
        Try
            If fastStochastic(j) > -2 And fastStochastic(j) < 200 Then Return fastStochastic(j) Else Return 1.79E+308
        Catch ex As Exception
        End Try
    End Function
    ''' <summary>
    ''' Applies the same range rule as GetFastStochastic14, to the slow list filled for any j other
    ''' than 14.
    ''' </summary>
    Public Function GetSlowStochastic(ByVal j As Integer)
        Try
            If slowStochastic(j) > -2 And slowStochastic(j) < 200 Then Return slowStochastic(j) Else Return 1.79E+308
        Catch ex As Exception
        End Try
    End Function
End Module
