Imports System.IO

''' <summary>
''' Module state is shared by BuildSeries and EvaluateSignal. BuildSeries must fill the lists from
''' PriceDataLoader before EvaluateSignal reads their last entries, and scantype, trend and cutoff
''' choose which tests apply.
''' </summary>
Module SignalEngine

    ''' <summary>
    ''' Each list is aligned to price rows by padding its start with 1.79E+308 until enough data
    ''' exists; netema alone has no padding and is stored newest first.
    ''' </summary>
    Dim wmalist As New ArrayList
    Dim wmaema As New ArrayList
    Dim frank As New ArrayList
    Dim frankema As New ArrayList
    Dim netema As New ArrayList

    Dim franklin As New ArrayList
    Public scantype = 0

    ''' <summary>
    ''' Builds wmalist, a 50-row linearly weighted average of closes, and wmaema, a 25-step EMA of
    ''' it. frank holds their gap and franklin the percent gap; frankema is a 5-step EMA of frank
    ''' and netema is frank minus it. Too few rows make GetRange throw, and the empty Catch leaves
    ''' the lists partly filled; it returns Nothing.
    ''' </summary>
    Function BuildSeries()
        Dim x As Integer = 50
        Dim z As Integer = 25
        Dim y As Integer = 5

        Dim a As Integer = 0
        Dim b As Integer
        Dim c As Integer = 0

        Dim d As Integer = 1
        Dim i As Integer = 1
        Dim iv1 As Integer = 0
        Dim iv2 As Double

        Dim wmaholder As Double = 0

        Dim emaholder
        Dim emaholder2
        Dim n As Integer = 0
        Dim net As Double = 0

        Try
            wmalist.Clear()
            wmaema.Clear()
            frank.Clear()
            frankema.Clear()
            netema.Clear()

            franklin.Clear()

            ' The newest value gets EMA weight 2/(25+1), about 0.0769.
            Dim y1 = 2 / (z + 1)

            'WEIGHTING    
            While i < x + 1
                ' The weight total is 1+2+…+50 = 1275, the divisor of every weighted sum.
                iv1 += i
                i += 1
            End While
            While a < x - 1

                ' 49 pad entries put the first real average at index 49, the 50th row.
                wmalist.Add(1.79E+308)
                a += 1
            End While


            While a < PriceDataLoader.GetRowCount()

                ' Weights run 1 to 50 across the 50 closes from row b, so the item enumerated last
                ' weighs most. With three closes 10, 20 and 30 and weights 1 to 3, the result
                ' would be (10+40+90)/6 ≈ 23.3.
                For Each argT As Object In PriceDataLoader.GetClosePriceRange(b, x)

                    iv2 += argT * d
                    d += 1
                Next

                wmalist.Add(iv2 / iv1)
                iv2 = 0
                d = 1
                a += 1
                b += 1
            End While


            '2nd wma of 2nd wma - ewma
            While c < x - 1 + (z - 1) 'starts EMA at data point (50+24)th item
                ' 73 pad entries (49 + 24) put the EMA seed where 25 real averages exist.
                wmaema.Add(1.79E+308)
                frank.Add(1.79E+308)
                franklin.Add(1.79E+308)
                c += 1
            End While

            ' The seed is the plain mean of wmalist items 49 to 73, stored at index 73.
            For Each h In wmalist.GetRange(x - 1, z)
                wmaholder += h
            Next

            emaholder = wmaholder / z

            wmaema.Add(emaholder)
            frank.Add(1.79E+308)
            franklin.Add(1.79E+308) 'this is percent difference ema2 and frank, basically STS function

            c += 1
            While c < wmalist.Count
                Dim wma2 = wmalist.Item(c)
                ' An average of 102 with a previous EMA of 100 gives 102×0.0769 + 100×0.9231 ≈
                ' 100.15, so frank ≈ 1.85 and franklin ≈ 1.84%.
                emaholder2 = (wma2 * y1) + (wmaema.Item(c - 1) * (1 - y1))

                wmaema.Add(emaholder2)
                frank.Add(wma2 - emaholder2)
                franklin.Add(((wma2 - emaholder2) / emaholder2) * 100)
                c += 1
            End While

            'ema 3 of 2nd ema
            While n < x + (z - 1) + (y - 1) 'starts EMA at data point (50+25+4)th item
                ' 78 pad entries put the frankema seed, the mean of frank items 74 to 78, at index
                ' 78.
                frankema.Add(1.79E+308)
                n += 1
            End While

            For Each j In frank.GetRange(x + z - 1, y)
                net += j
            Next

            emaholder = net / y

            frankema.Add(emaholder)
            n += 1

            Dim y3 = 2 / (y + 1)

            While n < frank.Count
                Dim smooth = frank.Item(n)
                ' With weight 2/(5+1) = 1/3, frank 3 and a previous value of 1.5 give 2.0, and
                ' netema gets 1.0.
                emaholder2 = (smooth * y3) + (frankema.Item(n - 1) * (1 - y3))
                frankema.Add(emaholder2)
                netema.Add(smooth - emaholder2)
                n += 1
            End While
            ' netema begins at frank index 79 and is reversed so that item 0 is the newest.
            netema.Reverse()

        Catch ex As Exception


        End Try


    End Function

    Public cutoff
    Public trend
    Public strength
    ''' <summary>
    ''' Reads the last entries of frank, frankema and franklin and returns 1 or 2 when a test
    ''' passes, else Nothing. Errors such as lists that are too short also give Nothing. Tests run
    ''' in order, and the first one that passes returns.
    ''' </summary>
    Function EvaluateSignal()
        'TYPE 1
        Dim i As Integer = 0 'just a counter
        Dim pm As Integer


        'sign = how many fail to meet strict criteria

        Dim max1
        Dim max2
        Dim signcounter As Integer = 0
        Dim sign As Integer = 0

        Dim signcounter1 As Integer = 0
        Dim sign1 As Integer = 0

        Dim counterobviousbull As Integer = 0
        Dim obviousbull As Integer = 0

        Try
            'position entry, exit    
            Dim smooth1 = frank.Count - 1
            Dim smooth2 = frank.Count - 2

            Dim frank1 = frankema.Count - 1
            Dim frank2 = frankema.Count - 2

            Dim toeholder = frank.Item(smooth1)
            Dim toeholder2 = frank.Item(smooth2)
            Dim ankle = frankema.Item(frank1)
            Dim ankle2 = frankema.Item(frank2)
            Dim bank = franklin.Item(smooth1)
            Dim bank2 = franklin.Item(smooth2)
            Dim bank3 = franklin.Item(smooth1 - 2)



            If scantype = 1 Then ' ONLY PUT UP BULL CALLS IF WE SEE AN OBVIOUS BULLISH SIGNAL

                If trend = 0 Then

                    ' cutoff 0 gives the window (-0.05, 0.05); otherwise the window is
                    ' (1.05×cutoff, 0.95×cutoff), so cutoff -2 gives (-2.1, -1.9). A rising
                    ' franklin inside the window returns 1.
                    If cutoff = 0 Then 'dont let users set desc condition
                        max1 = -0.05
                        max2 = 0.05
                    Else
                        max2 = 0.95 * cutoff
                        max1 = 1.05 * cutoff


                    End If

                    If bank > bank2 Then

                        If bank < max2 AndAlso bank > max1 Then

                            pm = 1
                            Return pm

                        End If
                    End If
                End If
                If trend = 1 Then ' I guess this is if you want desc
                    ' Counts falls of more than 1% relative to the earlier value over the last
                    ' four franklin steps: 2.0 to 1.9 is -5% and is counted. All four counted
                    ' returns 1.
                    Do While i < 4


                        'sign = how many fail to meet strict criteria
                        'sign1 = how many fail to meet soft criteria

                        Dim val1 = franklin.Item(smooth1 - i)
                        Dim val2 = franklin.Item(smooth1 - i - 1)

                        If val1 <= val2 Then

                            Dim g = ((val1 - val2) / val2) * 100
                            Dim t = System.Math.Abs(g)


                            If t > 1 Then

                                signcounter += 1

                            End If
                        End If
                        i += 1
                    Loop


                    If signcounter = 4 Then 'when all 4 are not kosher

                        pm = 1
                        Return pm


                    End If


                End If

                ' When the latest frank is above 0, returns 2 if each of the last three franklin
                ' steps moves more than 3% relative, in either direction.
                If toeholder > 0 Then '3 downs but not if big upwards dip

                    Dim differnceftoe As Double
                    Dim difftoe As Double


                    While counterobviousbull < 3

                        Dim val1sdel = franklin.Item(smooth1 - counterobviousbull)
                        Dim val2sdel = franklin.Item(smooth1 - counterobviousbull - 1)

                        difftoe = ((val1sdel - val2sdel) / val2sdel) * 100


                        differnceftoe = System.Math.Abs(difftoe)

                        If differnceftoe > 3 Then

                            obviousbull += 1

                        End If


                        counterobviousbull += 1
                    End While

                    If obviousbull = 3 Then

                        pm = 2

                        Return pm


                    End If

                End If
            End If
            'definitively bearish -- OBVIOUSLY NEVER PUT UP A PUT IF BEARISH IS STARTING UP!!!

            If scantype = 0 Then

                If trend = 0 Then

                    If cutoff = 0 Then 'dont let users set desc condition
                        max1 = -0.05
                        max2 = 0.05
                    Else
                        max2 = 0.95 * cutoff
                        max1 = 1.05 * cutoff


                    End If

                    If bank > bank2 Then

                        If bank < max2 AndAlso bank > max1 Then

                            pm = 1
                            Return pm

                        End If
                    End If
                End If
                If trend = 1 Then ' I guess this is if you want desc
                    ' Same as the scantype 1 descent test, but over three steps.
                    Do While i < 3


                        'sign = how many fail to meet strict criteria
                        'sign1 = how many fail to meet soft criteria

                        Dim val1 = franklin.Item(smooth1 - i)
                        Dim val2 = franklin.Item(smooth1 - i - 1)

                        If val1 <= val2 Then

                            Dim g = ((val1 - val2) / val2) * 100
                            Dim t = System.Math.Abs(g)


                            If t > 1 Then

                                signcounter += 1

                            End If
                        End If
                        i += 1
                    Loop


                    If signcounter = 3 Then 'when all 3 are not kosher

                        pm = 1
                        Return pm

                    End If

                End If


                ' When the latest franklin is below 0.01, returns 2 if each of the last three
                ' steps drops more than 1% relative to the earlier value. A negative earlier value
                ' flips the sign, so -2 to -2.1 gives -5 and is not counted.
                If bank < 0.01 Then

                    While counterobviousbull < 3 '3 downs

                        Dim val1sdel = franklin.Item(smooth1 - counterobviousbull)
                        Dim val2sdel = franklin.Item(smooth1 - counterobviousbull - 1)

                        Dim difftoe = ((val2sdel - val1sdel) / val2sdel) * 100

                        If difftoe > 1 Then

                            obviousbull += 1


                        End If


                        counterobviousbull += 1
                    End While

                    If obviousbull = 3 Then

                        pm = 2

                        Return pm


                    End If


                End If

            End If

        Catch ex As Exception


        End Try


    End Function

    ''' <summary>
    ''' Appends one line, filetype, a hyphen and item, to strpath when GetVolumeStatus is 1 or to
    ''' filepath when it is 0; other values write nothing. It has no Try, so write errors reach the
    ''' caller, and it returns Nothing.
    ''' </summary>
    Function WriteLog(ByVal filetype As String, ByVal item As String)
        Dim strpath As String = ""
        Dim filepath As String = ""
        Select Case PriceDataLoader.GetVolumeStatus()
            Case 1
                Dim sw As New StreamWriter(strpath, True)
                sw.WriteLine(filetype & "-" & item)
                sw.Close()
            Case 0
                Dim sw2 As New StreamWriter(filepath, True)
                sw2.WriteLine(filetype & "-" & item)
                sw2.Close()

        End Select

    End Function


End Module
