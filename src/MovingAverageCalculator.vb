''' <summary>
''' Builds three indicator series from PriceHistory close prices and keeps them in module-level
''' lists whose indices match price indices. ComputeIndicators must run first: it fills a weighted
''' moving average, an exponential average of it, the percent gap between the two, and an
''' exponential signal line of that gap, with 1.79E+308 filling leading slots that have no value.
''' The getters read these shared lists by index, and GetTrendSignal compares the latest gap with
''' the signal line. Exceptions are swallowed, so a failure leaves lists partly filled and getters
''' return Nothing.
''' </summary>
Module MovingAverageCalculator
    Dim wmalist As New ArrayList
    Dim wmaema As New ArrayList
    ''' <summary>
    ''' Signal line: exponential average of the percent gaps held in the local frankarray.
    ''' </summary>
    Dim frankema As New ArrayList
    ''' <summary>
    ''' Copy of frankema with negative values replaced by the filler.
    ''' </summary>
    Dim frankema1 As New ArrayList
    Function ComputeIndicators(ByVal wmaLength As Integer, ByVal emaLength As Integer, ByVal signalLength As Integer)
        Dim b As Integer = 0
        Dim rangeStart As Integer = 0
        Dim wmaPeriod As Integer = wmaLength
        Dim frankPeriod As Integer = signalLength
        Dim mult As Integer = 1
        Dim i As Integer = 1
        Dim total As Integer = 0
        ' Smoothing factor; emaLength 2 gives 2/3.
        Dim totalplace As Double = 2 / (emaLength + 1)
        Dim mawma As Double = 0
        Dim total2 As Double = 0
        Dim roll1 As Object
        Dim roll As Integer = 0
        Dim frankarray As New ArrayList
        Dim e As Double = 0
        Dim wmafrank As Integer = 0
        Try
            wmalist.Clear()
            wmaema.Clear()
            frankarray.Clear()
            frankema.Clear()
            frankema1.Clear()
            ' total becomes the sum of weights 1..wmaPeriod, e.g. 6 for wmaPeriod 3.
            Do While i < wmaPeriod + 1
                total += i
                i += 1
            Loop
            ' Filler keeps wmalist(k) aligned with price k, because the first full window ends at
            ' index wmaPeriod - 1.
            Do While b < wmaPeriod - 1
                wmalist.Add(1.79E+308)
                b += 1
            Loop
            ' Weights 1 to wmaPeriod follow range order: closes 10, 11, 12 with wmaPeriod 3 give
            ' (10 + 22 + 36) / 6 = 11.33. wmalist ends with GetCount entries.
            Do While b < PriceHistory.GetCount

                For Each n In PriceHistory.GetCloseRange(rangeStart, wmaPeriod)
                    mawma += n * mult
                    mult += 1
                Next
                wmalist.Add((mawma / total))
                mawma = 0
                mult = 1
                b += 1
                rangeStart += 1
            Loop

            ' With wmaPeriod 3 and emaLength 2, fillers cover 0..2 and the seed, the mean of
            ' wmalist(2) and wmalist(3), lands at index 3.
            Do While roll < wmaPeriod - 1 + (emaLength - 1)
                wmaema.Add(1.79E+308)
                frankarray.Add(1.79E+308)
                roll += 1
            Loop

            ' Too few prices make GetRange throw, and the catch ends the computation here.
            For Each n In wmalist.GetRange(wmaPeriod - 1, emaLength)
                total2 += n
            Next

            roll1 = (total2 / emaLength)
            wmaema.Add(roll1)
            ' No gap is stored at the seed index, so frankarray's first real value comes one index
            ' after wmaema's.
            frankarray.Add(1.79E+308)
            roll += 1

            ' Each step blends the new WMA with the previous average; a WMA of 110 against an
            ' average of 100 stores a gap of 9.09.
            Do While roll < wmalist.Count
                Dim wmaNow As Object = wmalist(roll)
                Dim roll2 As Object = (wmaNow * totalplace) + (wmaema(roll - 1) * (1 - totalplace))
                wmaema.Add(roll2)
                Dim wmafrankdiff As Object = ((wmaNow - roll2) / wmaNow) * 100
                frankarray.Add(wmafrankdiff)
                roll += 1
            Loop

            ' Continuing the example with signalLength 2, fillers cover 0..4 and the seed, the
            ' mean of frankarray(4) and frankarray(5), goes at index 5.
            Do While wmafrank < wmaPeriod + (emaLength - 1) + (frankPeriod - 1)
                frankema.Add(1.79E+308)
                wmafrank += 1
            Loop

            For Each n In frankarray.GetRange(wmaPeriod + emaLength - 1, frankPeriod)
                e += n
            Next

            Dim firstfranktotal As Object = (e / frankPeriod)
            frankema.Add(firstfranktotal)

            Dim franktotalplace As Double = 2 / (frankPeriod + 1)
            ' Skips past the seed so the loop starts at the first index still lacking a signal
            ' value.
            wmafrank += 1
            Do While wmafrank < frankarray.Count
                Dim frankNow As Object = frankarray(wmafrank)
                Dim frankEma1 As Object = (frankNow * franktotalplace) + (frankema(wmafrank - 1) * (1 - franktotalplace))
                frankema.Add(frankEma1)
                wmafrank += 1
            Loop

            ' Fillers are positive and pass through unchanged.
            For Each n In frankema
                If n < 0 Then
                    frankema1.Add(1.79E+308)
                Else
                    frankema1.Add(n)

                End If

            Next
        Catch ex As Exception

        End Try
    End Function
    Function GetMaValue(ByVal index As Integer) ' Returns wma value. Uses built in wmalist arraylist.
        Try
            ' An out-of-range index returns Nothing because the exception is swallowed.
            Return wmalist(index)
        Catch ex As Exception
        End Try
    End Function

    Function GetEmaValue(ByVal index As Integer)
        Try
            Return wmaema(index)
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Recomputes the gap formula used for frankarray; where either list holds filler the result is
    ''' not price-based.
    ''' </summary>
    Function GetDeviationPercent(ByVal index As Integer)
        Try
            Dim baseval As Object = ((wmalist(index) - wmaema(index)) / wmalist(index)) * 100

            Return baseval
        Catch ex As Exception

        End Try
    End Function
    Function GetSignalPositive(ByVal index As Integer)
        Try
            Return frankema1(index)
        Catch ex As Exception

        End Try
    End Function
    ''' <summary>
    ''' Needs ComputeIndicators run on the current history. It reads frankema, not frankema1, so
    ''' negative signal values count. Returns 1 when the gap is at or above the signal, else 2.
    ''' </summary>
    Function GetTrendSignal() ' Compare Wma difference with FrankEma.
        Dim x As Object = PriceHistory.GetCount - 1
        Dim y As Object = GetDeviationPercent(x) - frankema(x)
        If y >= 0 Then 'If WMA diff is above frankema buy
            Return 1
        Else 'If below frankema sell
            Return 2
        End If
    End Function
End Module
