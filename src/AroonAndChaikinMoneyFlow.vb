Imports System.Convert
Imports System.Math
Imports Newtonsoft.Json.Linq

''' <summary>
''' Analysis Techical Indicators
''' </summary>
Module AroonCalculator
    ''' <summary>
    ''' Aroon Up values per bar, rebuilt by CalculateAroon and read through GetAroonUp and
    ''' GetAroonOscillator. Entry n belongs to bar n, and the first SelectedLength - 1 entries hold
    ''' the 1.79*10^308 sentinel.
    ''' </summary>
    Private aroonup As New ArrayList
    ''' <summary>
    ''' Aroon Down values, laid out the same way as aroonup.
    ''' </summary>
    Private aroondown As New ArrayList

    ''' <summary>
    '''  AroonUp  = (Length - Periods Since Length-Day High) / Length * 100
    '''  AroonDown  = (Length - Periods Since Length-Day Low) / Length * 100
    ''' </summary>
    Public Function CalculateAroon(SelectedLength As Integer)
        Dim aroonfastup As Object
        Dim aroonfastdown As Object
        Dim count As Integer = 0

        Dim minHt As ArrayList
        Dim minHp As ArrayList

        Dim datacount As Integer = 0
        Dim Newcount As Integer = 0
        Dim NewAroo As Object
        Dim NewAroodown As Object
        Dim i As Integer = 0
        Dim idx As Integer = 0
        Dim counta As Object
        Dim countb As Object

        ' Seeds for the running maximum and minimum of one window. Both are reset after each
        ' window, so one window's extremes never carry into the next.
        Dim aroonupGreater As Double = 0.0
        Dim aroondownLast As Double = 100000000


        minHt = New ArrayList

        minHp = New ArrayList
        Dim ListofHighData As New ArrayList

        Dim ListofLowData As New ArrayList

        Try

            ' Clearing first keeps a repeated call from appending a second series behind the
            ' first.
            aroonup.Clear()
            aroondown.Clear()
            ' Pads minHt and minHp with SelectedLength - 1 sentinels so that entry n of each list
            ' lines up with bar n. The loop leaves i at SelectedLength - 1, and the next loop
            ' starts from that value.
            Do While i < SelectedLength - 1

                minHt.Add(1.79 * (10 ^ 308))

                minHp.Add(1.79 * (10 ^ 308))

                i = i + 1
            Loop


            ' Each pass takes the SelectedLength bars that start at datacount. datacount always
            ' stays SelectedLength - 1 behind i, so the window ends at bar i.
            Do While i < PriceHistory.GetCount()
                ' CandleStick Data Highest Price and Lowest Price

                For Each HighData In PriceHistory.GetHighRange(datacount, SelectedLength)
                    ListofHighData.Add(HighData)
                    aroonupGreater = Math.Max(aroonupGreater, CDbl(HighData))


                Next

                ' Minimum Price  Periods Before
                For Each LowData In PriceHistory.GetLowRange(datacount, SelectedLength)
                    ListofLowData.Add(LowData)
                    aroondownLast = Math.Min(aroondownLast, CDbl(LowData))


                Next

                '  Highest Price Periods Before
                For Each Maxss In ListofHighData
                    ' Exit For keeps the first match, so when the high repeats inside a window the
                    ' oldest occurrence is used.
                    If aroonupGreater = Maxss Then
                        counta = count
                        Exit For
                    End If
                    count = count + 1
                Next


                'Lowest Price Periods Before
                For Each Minss In ListofLowData
                    If aroondownLast = Minss Then
                        countb = Newcount
                        Exit For
                    End If
                    Newcount = Newcount + 1
                Next

                count = 0
                Newcount = 0

                ' Simplifies to SelectedLength - 1 - counta, the number of bars from the window's
                ' highest high to its last bar. With length 14, a high at position 13 gives 0 and
                ' a high at position 0 gives 13.
                NewAroo = i + 1 - (counta + (i - SelectedLength + 2))
                NewAroodown = i + 1 - (countb + (i - SelectedLength + 2))

                minHt.Add(NewAroo)

                minHp.Add(NewAroodown)

                ListofHighData.Clear()
                ListofLowData.Clear()


                aroondownLast = 100000000

                aroonupGreater = 0.0

                i = i + 1
                datacount = datacount + 1

            Loop


            ' idx ends at SelectedLength - 1, so the next loop reads only minHt and minHp entries
            ' that were computed, never the padding.
            Do While idx < SelectedLength - 1


                aroonup.Add(1.79 * 10 ^ 308)
                aroondown.Add(1.79 * 10 ^ 308)
                idx = idx + 1
            Loop

            Do While idx < PriceHistory.GetCount()

                ' Turns periods-since into the Aroon value. With length 14, 0 periods gives 100
                ' and 13 periods gives (14 - 13) / 14 * 100 ≈ 7.14.
                aroonfastup = ((SelectedLength - minHt(idx)) / SelectedLength) * 100

                aroonfastdown = ((SelectedLength - minHp(idx)) / SelectedLength) * 100


                aroonup.Add(aroonfastup)

                aroondown.Add(aroonfastdown)
                idx = idx + 1
            Loop


        Catch ex As Exception

        End Try

    End Function
    ''' <summary>
    ''' An out-of-range index is swallowed, and the untyped function then returns Nothing.
    ''' </summary>
    Public Function GetAroonUp(index As Integer)
        Try
            Return aroonup.Item(index)
        Catch ex As Exception
        End Try
    End Function
    Public Function GetAroonDown(index As Integer)
        Try
            Return aroondown.Item(index)
        Catch ex As Exception

        End Try
    End Function
    Public Function GetAroonOscillator(index As Integer)
        Try
            ' Warm-up entries hold the sentinel in both lists, so their difference is 0 and passes
            ' the range test. The aroonup < 200 check is what returns the sentinel for them.
            Dim adr As Object = (aroonup.Item(index) - aroondown.Item(index))
            If adr > -200 And adr < 200 And aroonup.Item(index) < 200 Then
                Return adr
            Else
                Return 1.79 * 10 ^ 308
            End If
        Catch ex As Exception


        End Try
    End Function


End Module
''' <summary>
''' CMF Calculation Chaikin Money Flow Technical Indicators
''' </summary>
Module ChaikinMoneyFlowCalculator
    ''' <summary>
    ''' One Chaikin value per bar, with the sentinel in the first SelectLength - 1 slots.
    ''' </summary>
    Private CMF As New ArrayList
    ''' <summary>
    ''' CMF = ((Close - Low) - (High - Close)) / (High - Low) * VOLUME
    ''' CMF = sum of CMF()/sum of Volume()
    ''' </summary>
    Public Function CalculateChaikinMoneyFlow(ByVal SelectLength As Integer)


        ' i and countb advance together, so the money-flow window and the volume window always
        ' start at the same bar.
        Dim i As Integer = 0
        Dim cpt As Integer = 0
        Dim count As Integer = 0
        Dim countb As Integer = 0

        Dim sumcmf As Double = 0.0
        Dim sumcmfi As Double = 0.0

        Dim R As Double

        Dim ListOfCMF As New ArrayList
        Dim V, L, H, C As Double
        Try
            CMF.Clear()
            While count < PriceHistory.GetCount()
                H = PriceHistory.GetHigh(count)
                L = PriceHistory.GetLow(count)
                C = PriceHistory.GetClose(count)
                V = PriceHistory.GetVolume(count)
                ' A bar whose high equals its low contributes 0 instead of dividing by zero.
                If Not H - L = 0 Then
                    ' With H 10, L 8, C 9.5 and V 1000: ((1.5 - 0.5) / 2) * 1000 = 500.
                    R = ((C - L - (H - C)) / (H - L)) * V
                Else
                    R = 0
                End If

                ListOfCMF.Add(R)
                count = count + 1

            End While
            While cpt < SelectLength - 1
                CMF.Add(1.79 * (10 ^ 308))
                cpt = cpt + 1
            End While

            ' Each pass sums the SelectLength bars that start at countb, which stays SelectLength
            ' - 1 behind cpt, so the window ends at bar cpt.
            While cpt < PriceHistory.GetCount()
                'sum of cmf
                For Each cmfData In ListOfCMF.GetRange(countb, SelectLength)
                    sumcmf += cmfData
                Next
                'sum of volume
                For Each VolumeData In PriceHistory.GetVolumeRange(i, SelectLength)
                    sumcmfi += VolumeData
                Next


                ' If the window's volume is zero, the Double division gives NaN or Infinity, and
                ' GetChaikinMoneyFlow then returns the sentinel because neither value lies between
                ' -2 and 2.
                CMF.Add(sumcmf / sumcmfi)
                sumcmf = 0.0

                sumcmfi = 0.0

                countb = countb + 1


                i = i + 1


                cpt = cpt + 1

            End While
        Catch ex As Exception
        End Try

    End Function
    ''' <summary>
    '''  CMF More than -2 and Less than 2  Return CMF
    '''  Otherwise Return 1.79*(10^308)
    ''' </summary>
    Public Function GetChaikinMoneyFlow(ByVal index As Integer)
        Try

            ' This range test also returns the sentinel for the warm-up entries.
            If CMF(index) > -2 And CMF(index) < 2 Then
                Return CMF(index)
            Else
                Return 1.79 * (10 ^ 308)
            End If

        Catch ex As Exception
        End Try
    End Function


End Module
