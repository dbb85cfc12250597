Imports XYChartNet

Partial Public Class ChartForm
    Inherits Form

    ''' <summary>
    ''' Draws the last trading day held in PriceHistory as a two-pane chart. The top pane shows the
    ''' close with two moving averages. The bottom pane shows the indicator picked by j (1 to 9).
    ''' bars sets how many of the day's samples are skipped before the visible window. reuseData = 1
    ''' skips reloading and recomputing. resetBars = 1 may move the window to the last 100 samples.
    ''' Any exception lands in the Catch, which turns intra off and disables the chart.
    ''' </summary>
    Public Function BuildIntradayChart(ByVal j As Integer, Optional ByVal bars As Integer = 0, Optional ByVal reuseData As Integer = 0, Optional ByVal resetBars As Integer = 0) As Object

        Dim hd2 As Integer = 0
        Dim n, m, d As Integer
        Dim unavailable As Integer

        n = 0
        m = 0
        d = 0
        unavailable = 0
        ' results holds closes, results2 dates and sresults times. All three are filled in the
        ' same step, so one index refers to one history record until results is sorted.
        Dim results, results2, sresults As New ArrayList
        Try
            news = 0
            ' All five timers are stopped for the rebuild. Only Timer5 is started again, and only
            ' on the success path. The early exit to LoadChart and the error paths leave the
            ' timers off.
            Timer1.Enabled = False : Timer2.Enabled = False : Timer3.Enabled = False : Timer4.Enabled = False : Timer5.Enabled = False
            SplitContainer1.SendToBack()
            ToolStripProgressBar2.Minimum = 0 : ToolStripProgressBar2.Maximum = 100 : ToolStripProgressBar2.Value = 0
            ToolStripProgressBar2.Visible = True : ToolStripProgressBar2.Value = 10
            XyChartNETCtl.Enabled = True


            results.Clear() : results2.Clear() : sresults.Clear()

            Dim nper As Object
            ' nper must equal 200 to draw. With reuseData = 0 that depends on LoadHistory's
            ' return. With reuseData = 1 it is forced. Any other reuseData leaves nper as Nothing,
            ' so the "not available" branch runs.
            If reuseData = 0 Then
                nper = PriceHistory.LoadHistory(currentsymbol)
            ElseIf reuseData = 1 Then
                nper = 200
            End If
            ToolStripProgressBar2.Value = 20
            If nper = 200 Then

                nodintra = bars : intra = 1

                Dim nper1 As Object = 5
                Dim nper2 As Object = 10

                ' Indicator series are rebuilt only after a fresh load. With reuseData = 1 the
                ' getters below read the series left by the previous build. The SMA periods 5 and
                ' 10 here match the nper1 and nper2 labels.
                If reuseData = 0 Then
                    intradata.Clear()
                    EmaCalculator.Ema12Series.Clear() : EmaCalculator.BuildEmaSeries(12)
                    MovingAverageModule.smalist.Clear() : MovingAverageModule.ComputeSmaListCount(5) : MovingAverageModule.ComputeSmaListCount(10)
                    EmaCalculator.BuildEmaSeries(26)
                    MovingAverageCalculator.ComputeIndicators(50, 25, 5)
                    MacdIndicator.ComputeMacd()
                    ToolStripProgressBar2.Value = 40
                    StochasticOscillator.ComputeStochastic(30, 16)
                    RsiModule.ComputeRsi(14)
                    AroonCalculator.CalculateAroon(25)
                    MfiIndicator.ComputeMoneyFlowIndex(14)
                    RateOfChangeModule.ComputeRateOfChange(12)
                    ChaikinMoneyFlowCalculator.CalculateChaikinMoneyFlow(21)
                End If

                ' The scan starts at the newest record and walks backwards while the date equals
                ' the last record's date and each time is later than its predecessor's. Closes are
                ' collected newest-first.
                Dim dsd As Date = PriceHistory.GetDate(PriceHistory.GetCount() - 1)
                Dim dsd_number As Double = dsd.ToOADate
                Dim nd, ndd As Object
                nd = (PriceHistory.GetCount() - 1)
                ndd = (PriceHistory.GetCount() - 1)
                Do While nd > 0
                    Dim sd As Date = PriceHistory.GetDate(nd)
                    Dim hi As Object = PriceHistory.GetTime(nd)
                    ' A record is taken only when its time exceeds the one before it. A record
                    ' whose predecessor is later or on another day stops the scan without being
                    ' added.
                    If ((sd.ToOADate = dsd_number) And (hi > PriceHistory.GetTime(nd - 1))) Then
                        results.Add(PriceHistory.GetClose(nd)) : results2.Add(PriceHistory.GetDate(nd)) : sresults.Add(PriceHistory.GetTime(nd))
                        intradata.Add(PriceHistory.GetClose(nd))
                        nd = nd - 1


                    Else
                        ' On a break, nd steps back up so it indexes the oldest record collected.
                        ' From here on, history index nd + k matches the k-th intraday sample once
                        ' results2 and sresults are reversed. If the loop ends by reaching 0, nd
                        ' stays 0.
                        nd = nd + 1
                        Exit Do
                    End If


                Loop
                Dim dea As Object
                ' dea is nd plus the samples found. After a break that equals
                ' PriceHistory.GetCount(); for example, nd 420 plus 80 samples gives 500.
                dea = nd + results.Count
                ' With fewer than 80 records, the history lists and intradata are cleared and
                ' LoadChart takes over. The progress bar is left as it is.
                If dea < 80 Then PriceHistory.ClearLists() : intradata.Clear() : LoadChart() : Exit Function

                Dim [short] As Integer = 0

                ' When the day starts before history index 76, the first 80 - nd samples get no
                ' moving-average values in the first fill loop below. Example: nd = 50 gives short
                ' = 30, and a requested nodintra below 25 is raised to 30.
                If ((nd < 76) And (dea >= 80)) Then

                    [short] = 80 - nd

                    If nodintra < 25 Then nodintra = [short]

                End If


                If resetBars = 1 Then
                    ' Only when the day has more than 150 samples is the window start moved so the
                    ' last 100 remain. Example: 180 samples gives nodintra = 80.
                    If results.Count - 100 > 50 Then '* verifica la presnza di un numero suffiente (150) di elementi nell'array
                        nodintra = results.Count - 100
                    End If
                End If

                ' Clamping keeps at least one element for the GetRange calls below. For example,
                ' nodintra 300 with 120 samples becomes 119.
                If nodintra >= results.Count Then nodintra = results.Count - 1

                Dim hh As Integer = 0
                Dim emam As New ArrayList
                Dim adx_results As New ArrayList
                Dim sma_results As New ArrayList
                Dim sresu As New ArrayList
                ' For j = 2, 6 or 8, the indicator value for every intraday sample is gathered at
                ' history index hh + nd. These are the only cases that scale the right axis
                ' manually.
                Do Until hh >= results.Count


                    If j = 2 Then emam.Add(MovingAverageCalculator.GetDeviationPercent(hh + nd))
                    If j = 6 Then adx_results.Add(MacdIndicator.GetMacd(hh + nd))
                    If j = 8 Then sma_results.Add(RateOfChangeModule.GetRocAt(hh + nd))

                    hh = hh + 1

                Loop

                ' Only the part from nodintra onward is kept, so the right axis is scaled from the
                ' visible window. For other j, sresu stays empty.
                If j = 2 Then sresu = emam.GetRange(nodintra, emam.Count - nodintra)
                If j = 6 Then sresu = adx_results.GetRange(nodintra, adx_results.Count - nodintra)
                If j = 8 Then sresu = sma_results.GetRange(nodintra, sma_results.Count - nodintra)
                ' Sorting turns element 0 into the minimum and the last element into the maximum
                ' for the axis limits. Reversing results2 and sresults puts dates and times
                ' oldest-first, matching history index hd2 + nd. intradata keeps its newest-first
                ' order.
                sresu.Sort() : results2.Reverse() : sresults.Reverse() : results.Sort()

                ToolStripStatusLabel2.Text = "Live System Disabled" : ToolStripProgressBar2.Value = 60

                ApplyChartStyle()

                Label3.Visible = False

                With XyChartNETCtl

                    ' Stack 0 gets 60 percent of the height and stack 1 the remaining 40. The
                    ' scroll bar is placed at the same 60 percent mark.
                    Dim yStack1Height As Integer = 60

                    .NumProfiles = 5
                    .NumXScales = 1
                    .NumYScales = 2
                    .Title.Label = currentname
                    .YStacking = True
                    .NumYStacks = 2
                    .YStack(0).HeightPercentage = yStack1Height
                    .YStack(1).HeightPercentage = 100 - yStack1Height
                    .YStack(0).NumYScales = 1
                    .YStack(1).NumYScales = 1

                    HScrollBar1.Top = XyChartNETCtl.Height * 0.6

                    'X Scale definition
                    With .XAxis(0)

                        With .Scale
                            .LabelColor = System.Drawing.Color.Black
                            .TicksColor = System.Drawing.Color.Black
                            .FormatStyle = XyChartNETCtl.FormatStyles.DateTime
                            .DateTimeFormat = "ddd dd"
                            .ScaleMode = XyChartNETCtl.ScaleModes.Manual

                            Dim stk As String = PriceHistory.GetDate(PriceHistory.GetCount() - 1)
                            Dim stk2 As String = PriceHistory.GetTime(PriceHistory.GetCount() - 1)

                            Dim stf, ttf, rangeSec As Object
                            ' Time strings are read as hours then minutes, with a one-digit hour
                            ' when the length is 5. ttf is the last sample's offset in seconds
                            ' from hour 9. Example: "153000" gives 6*3600 + 30*60 = 23400.
                            If stk2.Length = 6 Then
                                ttf = (CDbl(stk2.Substring(0, 2)) - 9) * 3600 + CDbl(stk2.Substring(2, 2)) * 60
                            Else
                                ttf = (CDbl(stk2.Substring(0, 1)) - 9) * 3600 + CDbl(stk2.Substring(1, 2)) * 60
                            End If
                            Dim te As Date
                            Dim se, hrs, mins As Object
                            ' With no skipped samples, the window starts at 9:45 on the last
                            ' record's date. The date string is cut at positions 0, 5 and 8 for
                            ' year, month and day.
                            If nodintra = 0 Then
                                Dim ss1 As New Date(stk.Substring(0, 4), stk.Substring(5, 2), stk.Substring(8, 2), CInt("9"), CInt("45"), CInt("00"))
                                te = ss1
                                stf = ToUnixSeconds(te.ToString)
                                ' The span is 23700 seconds unless the last sample lies beyond it.
                                ' Example: ttf = 24000 stretches the span to 25000.
                                rangeSec = 23700
                                If ttf > rangeSec Then rangeSec = ttf + 1000
                                ' Both limits go through ToUnixSeconds and FromUnixSeconds before
                                ' becoming OLE Automation dates for the manual scale.
                                .ScaleManualMin = FromUnixSeconds(stf).ToOADate
                                .ScaleManualMax = FromUnixSeconds(stf + rangeSec).ToOADate
                            Else
                                ' Otherwise the window opens at the sample nodintra positions into
                                ' the day, read from history index nodintra + nd.
                                stk = PriceHistory.GetDate(nodintra + nd)
                                stk2 = PriceHistory.GetTime(nodintra + nd)
                                If stk2.Length = 6 Then
                                    se = (CDbl(stk2.Substring(0, 2)) * 3600 + CDbl(stk2.Substring(2, 2)) * 30)
                                    hrs = stk2.Substring(0, 2)
                                    mins = stk2.Substring(2, 2)
                                    ' Only this expression decides se; the value computed two
                                    ' lines above is replaced. Example: "113000" gives (11-9)*3600
                                    ' + (30-15)*60 = 8100.
                                    se = (hrs - 9) * 3600 + (mins - 15) * 60
                                Else
                                    se = (CDbl(stk2.Substring(0, 1)) * 3600 + CDbl(stk2.Substring(1, 2)) * 30)
                                    hrs = stk2.Substring(0, 1)
                                    mins = stk2.Substring(1, 2)
                                    se = (hrs - 9) * 3600 + (mins - 15) * 60
                                End If
                                Dim ss As New Date(stk.Substring(0, 4), stk.Substring(5, 2), stk.Substring(8, 2), hrs, mins, CInt("00")) 'converto la data in timestamp
                                te = ss
                                stf = ToUnixSeconds(te.ToString)
                                ' The span shrinks by se so the right edge stays fixed. Example:
                                ' se = 8100 gives a span of 15600 seconds, or ttf + 1000 - 8100
                                ' when ttf exceeds 23700.
                                rangeSec = 23700 - se
                                If ttf > 23700 Then rangeSec = ttf + 1000 - se
                                .ScaleManualMin = FromUnixSeconds(stf).ToOADate
                                .ScaleManualMax = FromUnixSeconds(stf + rangeSec).ToOADate
                            End If

                            .Label = "" & FromUnixSeconds(stf).Date & "\"


                        End With

                    End With

                    'common Y Scale for Profile(s) 0

                    'left y axis
                    With .YAxis(0)
                        With .Scale
                            .Visible = True
                            .LabelVertical = ""
                            .LabelColor = System.Drawing.Color.Black
                            .TicksColor = System.Drawing.Color.Black
                            .ScaleMode = XyChartNETCtl.ScaleModes.Manual
                            ' After sorting, results spans the lowest to highest close of the
                            ' whole day, not only the visible window, so the price axis does not
                            ' change with nodintra.
                            .ScaleManualMax = results(results.Count - 1)
                            .ScaleManualMin = results(0)
                        End With
                    End With

                    'common Y Scale for Profile(s) 1

                    'right y axis

                    'grid
                    With .YAxis(1)
                        With .Grid
                            .LineOption = XyChartNETCtl.LineOptions.Line
                            .LineColor = System.Drawing.Color.Green
                        End With

                        'scale
                        With .Scale
                            .Visible = True
                            .LabelColor = System.Drawing.Color.Black
                            .TicksColor = System.Drawing.Color.Black

                            If j = 2 Then
                                .ScaleMode = XyChartNETCtl.ScaleModes.Manual
                                ' For j = 2 the top limit gets 10 percent headroom. The bottom is
                                ' pulled to -0.01 when every value is positive, and the top to
                                ' 0.01 when every value is negative, so zero stays on the scale.
                                ' Example: 0.2 to 1.5 gives -0.01 to 1.65.
                                .ScaleManualMax = 1.1 * sresu(sresu.Count - 1)
                                .ScaleManualMin = sresu(0)
                                If sresu(0) > 0 Then .ScaleManualMin = -0.01
                                If sresu(sresu.Count - 1) < 0 Then .ScaleManualMax = 0.01
                            ElseIf j = 6 Or j = 8 Then
                                .ScaleMode = XyChartNETCtl.ScaleModes.Manual
                                .ScaleManualMax = 1.1 * sresu(sresu.Count - 1)
                                .ScaleManualMin = sresu(0)
                            Else
                                .ScaleMode = XyChartNETCtl.ScaleModes.Automatic
                            End If

                        End With
                    End With

                    'set associated YScale for each profile

                    'set assocated YScales and XScales and other properties
                    'Profile 0
                    With .Profile(0)
                        ' Profiles 0 to 2 (close and the two averages) share Y scale 0 in the top
                        ' stack. Profiles 3 and 4 share Y scale 1.
                        .XScale = 0
                        .YScale = 0
                        .LineOption = XyChartNETCtl.LineOptions.Line
                        .LineWidth = XyChartNETCtl.WidthOptions.Medium
                        .LineStyle = XyChartNETCtl.StyleOptions.Solid
                        .MarkerOption = XyChartNETCtl.LineOptions.None
                        .LineColor = System.Drawing.Color.Blue
                    End With

                    'Profile 1
                    With .Profile(1)
                        .XScale = 0
                        .YScale = 0
                        .LineOption = XyChartNETCtl.LineOptions.Line
                        .LineWidth = XyChartNETCtl.WidthOptions.Verythin
                        .LineStyle = XyChartNETCtl.StyleOptions.Solid
                        .MarkerOption = XyChartNETCtl.LineOptions.None
                        .LineColor = System.Drawing.Color.Red
                    End With

                    'Profile 2
                    With .Profile(2)
                        .XScale = 0
                        .YScale = 0
                        .LineOption = XyChartNETCtl.LineOptions.Line
                        .LineWidth = XyChartNETCtl.WidthOptions.Verythin
                        .LineStyle = XyChartNETCtl.StyleOptions.Solid
                        .MarkerOption = XyChartNETCtl.LineOptions.None
                        .LineColor = System.Drawing.Color.Green
                    End With

                    'Profile 3
                    With .Profile(3)
                        .XScale = 0
                        .YScale = 1
                        .LineOption = XyChartNETCtl.LineOptions.Line
                        .LineWidth = XyChartNETCtl.WidthOptions.Medium
                        .LineStyle = XyChartNETCtl.StyleOptions.Solid
                        .MarkerOption = XyChartNETCtl.LineOptions.None
                        .LineColor = System.Drawing.Color.Blue
                    End With

                    'Profile 4
                    With .Profile(4)
                        .XScale = 0
                        .YScale = 1
                        .LineOption = XyChartNETCtl.LineOptions.Line
                        .LineWidth = XyChartNETCtl.WidthOptions.Verythin
                        .LineStyle = XyChartNETCtl.StyleOptions.Solid
                        .MarkerOption = XyChartNETCtl.LineOptions.None
                        .LineColor = System.Drawing.Color.Red
                    End With


                    .Profile(0).Label = ""
                    .Profile(1).Label = "SMA(" & nper1 & ")"
                    .Profile(2).Label = "SMA(" & nper2 & ")"

                End With

                With XyChartNETCtl

                    Dim num_sample As Object

                    ' Every profile gets one sample per intraday record of the whole day. The
                    ' nodintra window only affects the axis limits.
                    num_sample = results.Count
                    .Profile(0).NumSamples = num_sample
                    .Profile(1).NumSamples = num_sample
                    .Profile(2).NumSamples = num_sample
                    .Profile(3).NumSamples = num_sample
                    .Profile(4).NumSamples = num_sample

                    ' DataArray holds an X and a Y column per profile: 10 columns for j = 1, 2, 3
                    ' and 6, and 8 columns for j = 4, 5, 7, 8 and 9. ReDim makes NumSamples + 1
                    ' rows. A j outside 1 to 9 leaves NumProfiles at 5 and DataArray as it was.
                    If j = 1 Then
                        .NumProfiles = 5
                        ReDim DataArray(.Profile(1).NumSamples - 0, (.NumProfiles * 2 - 1))
                        .YAxis(1).Scale.LabelVertical = ""
                        .Profile(3).Label = ""
                        .Profile(4).Label = ""
                    ElseIf j = 2 Then
                        .NumProfiles = 5
                        ReDim DataArray(.Profile(1).NumSamples - 0, (.NumProfiles * 2 - 1))
                        .YAxis(1).Scale.LabelVertical = ""
                        .Profile(3).Label = ""
                        .Profile(4).Label = ""
                    ElseIf j = 3 Then
                        .NumProfiles = 5
                        ReDim DataArray(.Profile(1).NumSamples - 0, (.NumProfiles * 2 - 1))
                        .YAxis(1).Scale.LabelVertical = ""
                        .Profile(3).Label = "_%D"
                        .Profile(4).Label = " _%K"
                    ElseIf j = 4 Then
                        .NumProfiles = 4
                        ReDim DataArray(.Profile(1).NumSamples - 0, (.NumProfiles * 2 - 1))
                        .YAxis(1).Scale.LabelVertical = "Serie"
                        .Profile(3).Label = ""
                    ElseIf j = 5 Then
                        .NumProfiles = 4
                        ReDim DataArray(.Profile(1).NumSamples - 0, (.NumProfiles * 2 - 1))
                        .YAxis(1).Scale.LabelVertical = ""
                        .Profile(3).Label = ""
                    ElseIf j = 6 Then
                        .NumProfiles = 5
                        ReDim DataArray(.Profile(1).NumSamples - 0, (.NumProfiles * 2 - 1))
                        .YAxis(1).Scale.LabelVertical = "%Money"
                        .Profile(3).Label = ""
                        .Profile(4).Label = "MFI(5)"
                    ElseIf j = 7 Then
                        .NumProfiles = 4
                        ReDim DataArray(.Profile(1).NumSamples - 0, (.NumProfiles * 2 - 1))
                        .YAxis(1).Scale.LabelVertical = ""
                        .Profile(3).Label = ""
                    ElseIf j = 8 Then
                        .NumProfiles = 4
                        ReDim DataArray(.Profile(1).NumSamples - 0, (.NumProfiles * 2 - 1))
                        .YAxis(1).Scale.LabelVertical = ""
                        .Profile(3).Label = ""
                    ElseIf j = 9 Then
                        .NumProfiles = 4
                        ReDim DataArray(.Profile(1).NumSamples - 0, (.NumProfiles * 2 - 1))
                        .YAxis(1).Scale.LabelVertical = ""
                        .Profile(3).Label = ""
                    End If

                End With

                ToolStripProgressBar2.Value = 70

                ' The first short samples get the close only. Every other Y column gets 1.79E+308,
                ' the same value the indicator getters are compared with below to flag missing
                ' data.
                While hd2 < [short]
                    Dim day, day2 As String
                    day = results2(hd2)
                    day2 = sresults(hd2)
                    ' The time text is turned into a date suffix. A 5-character time gets "1"
                    ' inserted in front, then ";" goes at positions 2 and 5 and "!" at the front.
                    ' Example: "153000" becomes "!15;30;00". The suffix is joined to the date
                    ' string and converted implicitly to Date.
                    If day2.Length = 5 Then day2 = day2.Insert(0, "1")
                    day2 = day2.Insert(2, ";")
                    day2 = day2.Insert(5, ";")
                    day2 = day2.Insert(0, "!")

                    Dim dt As Date = day & day2
                    Dim dt_hour As Object = dt.ToOADate
                    ' Even columns carry the X position as an OLE Automation date and odd columns
                    ' the Y value. Row n always equals hd2, since both start at 0 and advance
                    ' together.
                    DataArray(n, (0)) = dt_hour
                    DataArray(n, (1)) = PriceHistory.GetClose(hd2 + nd)
                    DataArray(n, (2)) = dt_hour
                    DataArray(n, (3)) = 1.79E+308
                    DataArray(n, (4)) = dt_hour
                    DataArray(n, (5)) = 1.79E+308
                    If j = 1 Then
                        DataArray(n, (6)) = dt_hour
                        DataArray(n, (7)) = 1.79E+308
                        DataArray(n, (8)) = dt_hour
                        DataArray(n, (9)) = 1.79E+308
                    ElseIf j = 2 Then
                        DataArray(n, (6)) = dt_hour
                        DataArray(n, (7)) = 1.79E+308
                    ElseIf j = 3 Then
                        DataArray(n, (6)) = dt_hour
                        DataArray(n, (7)) = 1.79E+308
                        DataArray(n, (8)) = dt_hour
                        DataArray(n, (9)) = 1.79E+308
                    ElseIf j = 4 Then
                        DataArray(n, (6)) = dt_hour
                        DataArray(n, (7)) = 1.79E+308
                    ElseIf j = 5 Then
                        DataArray(n, (6)) = dt_hour
                        DataArray(n, (7)) = 1.79E+308
                    ElseIf j = 6 Then
                        DataArray(n, (6)) = dt_hour
                        DataArray(n, (7)) = 1.79E+308
                        DataArray(n, (8)) = dt_hour
                        DataArray(n, (9)) = 1.79E+308
                    ElseIf j = 7 Then
                        DataArray(n, (6)) = dt_hour
                        DataArray(n, (7)) = 1.79E+308
                    ElseIf j = 8 Then
                        DataArray(n, (6)) = dt_hour
                        DataArray(n, (7)) = 1.79E+308
                    ElseIf j = 9 Then
                        DataArray(n, (6)) = dt_hour
                        DataArray(n, (7)) = 1.79E+308
                    End If

                    hd2 = hd2 + 1
                    n = n + 1
                End While

                ' This loop continues from where the first stopped and fills the two
                ' moving-average columns. If short is 0, it covers the whole day.
                While hd2 < results.Count
                    Dim day, day2 As String
                    day = results2(hd2)
                    day2 = sresults(hd2)

                    If day2.Length = 5 Then day2 = day2.Insert(0, "1")
                    day2 = day2.Insert(2, ";")
                    day2 = day2.Insert(5, ";")
                    day2 = day2.Insert(0, "!")


                    Dim dt As Date = day & day2
                    Dim dt_hour As Object = dt.ToOADate
                    DataArray(n, (0)) = dt_hour
                    DataArray(n, (1)) = PriceHistory.GetClose(hd2 + nd)
                    DataArray(n, (2)) = dt_hour
                    DataArray(n, (3)) = MovingAverageModule.GetSmaListAt(0, hd2 + nd)
                    DataArray(n, (4)) = dt_hour
                    DataArray(n, (5)) = MovingAverageModule.GetSmaListAt(PriceHistory.GetCount(), (hd2 + nd))

                    If j = 1 Then
                        DataArray(n, (6)) = dt_hour
                        ' For j = 1 the values are read at hd2 + emax instead of hd2 + nd.
                        DataArray(n, (7)) = MovingAverageCalculator.GetMaValue(hd2 + emax)
                        DataArray(n, (8)) = dt_hour
                        DataArray(n, (9)) = MovingAverageCalculator.GetEmaValue(hd2 + emax)

                        ' Each branch checks its source at hd2 + emax, not at the plotted index. A
                        ' hit on 1.79E+308 sets unavailable to j, which triggers the warning label
                        ' after the loop.
                        If MovingAverageCalculator.GetMaValue(hd2 + emax) = 1.79E+308 Then unavailable = j
                    ElseIf j = 2 Then
                        DataArray(n, (6)) = dt_hour
                        DataArray(n, (7)) = MovingAverageCalculator.GetDeviationPercent(hd2 + nd)
                        DataArray(n, (8)) = dt_hour
                        ' For j = 2 the second indicator profile is a constant 0, drawing a
                        ' baseline under the deviation line.
                        DataArray(n, (9)) = 0
                        If MovingAverageCalculator.GetDeviationPercent(hd2 + emax) = 1.79E+308 Then unavailable = j
                    ElseIf j = 3 Then
                        DataArray(n, (6)) = dt_hour
                        DataArray(n, (7)) = StochasticOscillator.GetFastStochastic(hd2 + nd)
                        DataArray(n, (8)) = dt_hour
                        DataArray(n, (9)) = StochasticOscillator.GetSlowStochastic(hd2 + nd)
                        If StochasticOscillator.GetFastStochastic(hd2 + emax) = 1.79E+308 Then unavailable = j
                    ElseIf j = 4 Then
                        DataArray(n, (6)) = dt_hour
                        DataArray(n, (7)) = RsiModule.GetRsiAt(hd2 + nd)
                        If RsiModule.GetRsiAt(hd2 + emax) = 1.79E+308 Then unavailable = j
                    ElseIf j = 5 Then
                        DataArray(n, (6)) = dt_hour
                        DataArray(n, (7)) = AroonCalculator.GetAroonOscillator(hd2 + nd)
                        If AroonCalculator.GetAroonOscillator(hd2 + emax) = 1.79E+308 Then unavailable = j
                    ElseIf j = 6 Then
                        DataArray(n, (6)) = dt_hour
                        DataArray(n, (7)) = MacdIndicator.GetMacd(hd2 + nd)
                        DataArray(n, (8)) = dt_hour
                        DataArray(n, (9)) = MacdIndicator.GetSignal(hd2 + nd)
                        If MacdIndicator.GetMacd(hd2 + emax) = 1.79E+308 Then unavailable = j
                    ElseIf j = 7 Then
                        DataArray(n, (6)) = dt_hour
                        DataArray(n, (7)) = MfiIndicator.GetMoneyFlow(hd2 + nd)
                        If MfiIndicator.GetMoneyFlow(hd2 + emax) = 1.79E+308 Then unavailable = j
                    ElseIf j = 8 Then
                        DataArray(n, (6)) = dt_hour
                        DataArray(n, (7)) = RateOfChangeModule.GetRocAt(hd2 + nd)
                        If RateOfChangeModule.GetRocAt(hd2 + emax) = 1.79E+308 Then unavailable = j
                    ElseIf j = 9 Then
                        DataArray(n, (6)) = dt_hour
                        DataArray(n, (7)) = ChaikinMoneyFlowCalculator.GetChaikinMoneyFlow(hd2 + nd)
                        If ChaikinMoneyFlowCalculator.GetChaikinMoneyFlow(hd2 + emax) = 1.79E+308 Then unavailable = j
                    End If

                    hd2 = hd2 + 1
                    n = n + 1
                End While

                ' The label font scales 14 points by the form's share of the screen width,
                ' truncated by Int. Example: 960 on a 1920 screen gives 7. A share below 1/14
                ' gives size 0, which the Font constructor rejects, so the Catch runs.
                Dim fontSize As Integer = Int(14 * (Me.Width / Screen.PrimaryScreen.Bounds.Width))
                Dim sfont As New System.Drawing.Font("Tahoma", fontSize, FontStyle.Bold)

                If unavailable > 0 Then
                    Label3.Top = XyChartNETCtl.Top + XyChartNETCtl.Height * 0.75
                    Label3.Text = " ATTENZIONE: Numero campioni insufficiente per visualizzazione grafico profilo. Eliminare favorite e ridurre periodi medie"
                    Label3.Font = sfont
                    Label3.Visible = True
                    Label3.BringToFront()
                End If

                ' This check comes second. When both conditions hold, its text and middle position
                ' replace the missing-data warning.
                If results.Count < 2 Then
                    Label3.Top = XyChartNETCtl.Top + XyChartNETCtl.Height / 2
                    Label3.Text = "NESSUN CAMPIONE ALL'INTERNO DEL RANGE"
                    Label3.Font = sfont
                    Label3.Visible = True
                    Label3.BringToFront()
                End If


                ' The data is handed over only after both fill loops. Every row of DataArray is
                ' then set, except the extra row ReDim adds.
                XyChartNETCtl.ChartData = DataArray
                XyChartNETCtl.Refresh()
                Dim sfont2 As New System.Drawing.Font("Tahoma", 8, FontStyle.Bold)
                LinkLabel1.Visible = True : LinkLabel2.Visible = True : LinkLabel3.Visible = True
                LinkLabel1.Font = sfont2
                LinkLabel1.Text = ""
                LinkLabel1.BringToFront() : LinkLabel2.BringToFront() : LinkLabel3.BringToFront()
                ' nplot records which indicator is on screen before quotes are refreshed and
                ' Timer5 is started again.
                nplot = j
                RefreshQuotes()
                ToolStripProgressBar2.Value = 100
                ToolStripProgressBar2.Visible = False
                ToolStripStatusLabel2.Text = "SYSTEM LIVE - " & Now.ToLocalTime

                ApplyPanelLayout(2)

                XyChartNETCtl.Enabled = True
                XyChartNETCtl.Focus()

                Timer5.Enabled = True

            Else
                ' With nper other than 200 nothing is drawn. intra is reset and the progress bar
                ' is hidden.
                intra = 0
                Timer5.Enabled = False : ToolStripProgressBar2.Value = 0 : ToolStripProgressBar2.Visible = False
                MsgBox("Questo pannello non è disponibile", MsgBoxStyle.Information)
                XyChartNETCtl.Enabled = True
            End If

        Catch ex As Exception
            ' Any exception in the build ends here. Unlike the other exits, this one also disables
            ' the chart control.
            intra = 0
            Timer5.Enabled = False
            MsgBox("Impossibile visualizzare il grafico di profilo", MsgBoxStyle.OkOnly)
            ToolStripProgressBar2.Value = 0 : ToolStripProgressBar2.Visible = False
            XyChartNETCtl.Enabled = False
        End Try


    End Function


End Class
