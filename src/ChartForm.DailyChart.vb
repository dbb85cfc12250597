Partial Public Class ChartForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Fills the two-stack chart. The upper stack shows close, EMA 12 and EMA 26; the lower stack
    ''' shows the indicator chosen by plotType (1 to 9) for the last days bars. Label3 is shown when
    ''' that indicator has sentinel values in range or when the last two bars are more than 7 days
    ''' apart. The function returns 1 on success and 0 after any exception.
    ''' </summary>
    Function BuildDailyChart(ByVal plotType As Integer, Optional ByVal days As Integer = 75)
        Dim row As Integer = 0
        Dim offset As Integer = 0
        Dim unavailable As Integer = 0
        Dim samples As Object
        Dim oaDate As Object
        Dim day As Date
        Try
            ' Records the requested window length. It is overwritten below if the window has to
            ' shrink.
            _dayCount = days
            ApplyChartStyle()
            intra = 0
            Me.Label3.Visible = False
            Me.Label3.Text = StringDecoder.DecodeString("")
            With Me.XyChartNETCtl
                ' Five profiles, split across two equal stacks with one Y scale each.
                .NumProfiles = 5
                .NumXScales = 1
                .NumYScales = 2
                .Title.Label = Me.currentname
                .YStacking = True
                .NumYStacks = 2
                .YStack(0).HeightPercentage = 50
                .YStack(1).HeightPercentage = 50
                .YStack(0).NumYScales = 1
                .YStack(1).NumYScales = 1

                With .XAxis(0)
                    With .Scale
                        .LabelColor = System.Drawing.Color.Black
                        .TicksColor = System.Drawing.Color.Black
                        .FormatStyle = XYChartNet.XYChartNETCtl.FormatStyles.DateTimeFormatStyle
                        .DateTimeFormat = StringDecoder.DecodeString("")
                        .Label = StringDecoder.DecodeString("")
                        .ScaleMode = XYChartNet.XYChartNETCtl.ScaleModes.AutoScaled
                    End With
                End With

                With .YAxis(0)
                    With .Scale
                        .Visible = True
                        .LabelVertical = StringDecoder.DecodeString("")
                        .LabelColor = System.Drawing.Color.Black
                        .TicksColor = System.Drawing.Color.Black
                        .ScaleMode = XYChartNet.XYChartNETCtl.ScaleModes.AutoScaled
                    End With
                End With

                With .YAxis(1)
                    With .Grid
                        .LineOption = XYChartNet.XYChartNETCtl.LineOptions.SolidLine
                        .LineColor = System.Drawing.Color.Green
                    End With
                    With .Scale
                        .Visible = True
                        .LabelColor = System.Drawing.Color.Black
                        .TicksColor = System.Drawing.Color.Black
                        .ScaleMode = XYChartNet.XYChartNETCtl.ScaleModes.AutoScaled
                    End With
                End With

                'Line 1
                With .Profile(0)
                    ' Profiles 0 to 2 (close, EMA 12, EMA 26) use Y scale 0. Profiles 3 and 4 hold
                    ' the indicator lines on Y scale 1.
                    .XScale = 0
                    .YScale = 0
                    .LineOption = XYChartNet.XYChartNETCtl.LineOptions.SolidLine
                    .LineWidth = XYChartNet.XYChartNETCtl.WidthOptions.ThickLine
                    .LineStyle = XYChartNet.XYChartNETCtl.StyleOptions.NormalStyle
                    .MarkerOption = XYChartNet.XYChartNETCtl.LineOptions.NoLine
                    .LineColor = System.Drawing.Color.Blue
                End With

                'Line 2
                With .Profile(1)
                    .XScale = 0
                    .YScale = 0
                    .LineOption = XYChartNet.XYChartNETCtl.LineOptions.SolidLine
                    .LineWidth = XYChartNet.XYChartNETCtl.WidthOptions.ThinLine
                    .LineStyle = XYChartNet.XYChartNETCtl.StyleOptions.NormalStyle
                    .MarkerOption = XYChartNet.XYChartNETCtl.LineOptions.NoLine
                    .LineColor = System.Drawing.Color.Red
                End With

                'Line 3
                With .Profile(2)
                    .XScale = 0
                    .YScale = 0
                    .LineOption = XYChartNet.XYChartNETCtl.LineOptions.SolidLine
                    .LineWidth = XYChartNet.XYChartNETCtl.WidthOptions.ThinLine
                    .LineStyle = XYChartNet.XYChartNETCtl.StyleOptions.NormalStyle
                    .MarkerOption = XYChartNet.XYChartNETCtl.LineOptions.NoLine
                    .LineColor = System.Drawing.Color.Green
                End With

                With .Profile(3)
                    .XScale = 0
                    .YScale = 1
                    .LineOption = XYChartNet.XYChartNETCtl.LineOptions.SolidLine
                    .LineWidth = XYChartNet.XYChartNETCtl.WidthOptions.ThickLine
                    .LineStyle = XYChartNet.XYChartNETCtl.StyleOptions.NormalStyle
                    .MarkerOption = XYChartNet.XYChartNETCtl.LineOptions.NoLine
                    .LineColor = System.Drawing.Color.Blue
                End With

                With .Profile(4)
                    .XScale = 0
                    .YScale = 1
                    .LineOption = XYChartNet.XYChartNETCtl.LineOptions.SolidLine
                    .LineWidth = XYChartNet.XYChartNETCtl.WidthOptions.ThinLine
                    .LineStyle = XYChartNet.XYChartNETCtl.StyleOptions.NormalStyle
                    .MarkerOption = XYChartNet.XYChartNETCtl.LineOptions.NoLine
                    .LineColor = System.Drawing.Color.Red
                End With

                .Profile(0).Label = StringDecoder.DecodeString("")
                .Profile(1).Label = StringDecoder.DecodeString("")
                .Profile(2).Label = StringDecoder.DecodeString("")
            End With

            ' emax is the index of the first bar shown, chosen so that the window ends at the last
            ' bar. With 200 bars and days 75, emax is 125.
            emax = PriceHistory.GetCount() - days
            ' At least 80 bars must lie before the window. With 140 bars, days becomes 60 and emax
            ' becomes 80, so the window still ends at bar 139. With fewer than 80 bars, days goes
            ' negative.
            If emax < 80 Then
                days = PriceHistory.GetCount() - 80
                emax = 80
                _dayCount = days
            End If


            With Me.XyChartNETCtl
                samples = days
                .Profile(0).NumSamples = samples
                .Profile(1).NumSamples = samples
                .Profile(2).NumSamples = samples
                .Profile(3).NumSamples = samples
                .Profile(4).NumSamples = samples

                ' Indicators with two lines (1, 2, 3, 6) use 5 profiles, and the single-line ones
                ' (4, 5, 7, 8, 9) use 4. DataArray gets two columns per profile, one X and one Y,
                ' and its row bound equals NumSamples.
                If plotType = 1 Then
                    .NumProfiles = 5
                    ReDim DataArray(.Profile(1).NumSamples, 2 * .NumProfiles - 1)
                    .YAxis(1).Scale.LabelVertical = StringDecoder.DecodeString("")
                    .Profile(3).Label = StringDecoder.DecodeString("")
                    .Profile(4).Label = StringDecoder.DecodeString("")
                ElseIf plotType = 2 Then
                    .NumProfiles = 5
                    ReDim DataArray(.Profile(1).NumSamples, 2 * .NumProfiles - 1)
                    .YAxis(1).Scale.LabelVertical = StringDecoder.DecodeString("")
                    .Profile(3).Label = StringDecoder.DecodeString("")
                    .Profile(4).Label = StringDecoder.DecodeString("")
                ElseIf plotType = 3 Then
                    .NumProfiles = 5
                    ReDim DataArray(.Profile(1).NumSamples, 2 * .NumProfiles - 1)
                    .YAxis(1).Scale.LabelVertical = StringDecoder.DecodeString("")
                    .Profile(3).Label = StringDecoder.DecodeString("")
                    .Profile(4).Label = StringDecoder.DecodeString("")
                ElseIf plotType = 4 Then
                    .NumProfiles = 4
                    ReDim DataArray(.Profile(1).NumSamples, 2 * .NumProfiles - 1)
                    .YAxis(1).Scale.LabelVertical = StringDecoder.DecodeString("")
                    .Profile(3).Label = StringDecoder.DecodeString("")
                ElseIf plotType = 5 Then
                    .NumProfiles = 4
                    ReDim DataArray(.Profile(1).NumSamples, 2 * .NumProfiles - 1)
                    .YAxis(1).Scale.LabelVertical = StringDecoder.DecodeString("")
                    .Profile(3).Label = StringDecoder.DecodeString("")
                ElseIf plotType = 6 Then
                    .NumProfiles = 5
                    ReDim DataArray(.Profile(1).NumSamples, 2 * .NumProfiles - 1)
                    .YAxis(1).Scale.LabelVertical = StringDecoder.DecodeString("")
                    .Profile(3).Label = StringDecoder.DecodeString("")
                    .Profile(4).Label = StringDecoder.DecodeString("")
                ElseIf plotType = 7 Then
                    .NumProfiles = 4
                    ReDim DataArray(.Profile(1).NumSamples, 2 * .NumProfiles - 1)
                    .YAxis(1).Scale.LabelVertical = StringDecoder.DecodeString("")
                    .Profile(3).Label = StringDecoder.DecodeString("")
                ElseIf plotType = 8 Then
                    .NumProfiles = 4
                    ReDim DataArray(.Profile(1).NumSamples, 2 * .NumProfiles - 1)
                    .YAxis(1).Scale.LabelVertical = StringDecoder.DecodeString("")
                    .Profile(3).Label = StringDecoder.DecodeString("")
                ElseIf plotType = 9 Then
                    .NumProfiles = 4
                    ReDim DataArray(.Profile(1).NumSamples, 2 * .NumProfiles - 1)
                    .YAxis(1).Scale.LabelVertical = StringDecoder.DecodeString("")
                    .Profile(3).Label = StringDecoder.DecodeString("")
                End If
            End With

            ' offset + emax is the bar's absolute index, and row is its position in the window;
            ' both rise by one per date. Columns 0 to 5 hold close, EMA 12 and EMA 26 for every
            ' plotType.
            For Each day In PriceHistory.GetDateRange(emax, days)

                oaDate = day.ToOADate()
                DataArray(row, 0) = oaDate
                DataArray(row, 1) = PriceHistory.GetClose(offset + emax)
                DataArray(row, 2) = oaDate
                DataArray(row, 3) = EmaCalculator.GetEmaSeriesValue(12, offset + emax)
                DataArray(row, 4) = oaDate
                DataArray(row, 5) = EmaCalculator.GetEmaSeriesValue(26, offset + emax)
                If plotType = 1 Then
                    DataArray(row, 6) = oaDate
                    DataArray(row, 7) = MovingAverageCalculator.GetMaValue(offset + emax)
                    DataArray(row, 8) = oaDate
                    DataArray(row, 9) = MovingAverageCalculator.GetEmaValue(offset + emax)
                    ' A single sentinel value anywhere in the window is enough to flag the whole
                    ' plot.
                    If MovingAverageCalculator.GetMaValue(offset + emax) = 1.79E+308 Then
                        unavailable = plotType
                    End If
                ElseIf plotType = 2 Then
                    DataArray(row, 6) = oaDate
                    DataArray(row, 7) = MovingAverageCalculator.GetDeviationPercent(offset + emax)
                    DataArray(row, 8) = oaDate
                    ' Plot 2 draws a flat zero line as its second lower-stack profile.
                    DataArray(row, 9) = 0
                    If MovingAverageCalculator.GetDeviationPercent(offset + emax) = 1.79E+308 Then
                        unavailable = plotType
                    End If
                ElseIf plotType = 3 Then
                    DataArray(row, 6) = oaDate
                    DataArray(row, 7) = StochasticOscillator.GetFastStochastic(offset + emax)
                    DataArray(row, 8) = oaDate
                    DataArray(row, 9) = StochasticOscillator.GetSlowStochastic(offset + emax)
                    If StochasticOscillator.GetFastStochastic(offset + emax) = 1.79E+308 Then
                        unavailable = plotType
                    End If
                ElseIf plotType = 4 Then
                    ' Single-line plots fill only columns 6 and 7, matching the 4-profile width
                    ' given to DataArray above.
                    DataArray(row, 6) = oaDate
                    DataArray(row, 7) = RsiModule.GetRsiAt(offset + emax)
                    If RsiModule.GetRsiAt(offset + emax) = 1.79E+308 Then
                        unavailable = plotType
                    End If
                ElseIf plotType = 5 Then
                    DataArray(row, 6) = oaDate
                    DataArray(row, 7) = AroonCalculator.GetAroonOscillator(offset + emax)
                    If AroonCalculator.GetAroonOscillator(offset + emax) = 1.79E+308 Then
                        unavailable = plotType
                    End If
                ElseIf plotType = 6 Then
                    DataArray(row, 6) = oaDate
                    DataArray(row, 7) = MacdIndicator.GetMacd(offset + emax)
                    DataArray(row, 8) = oaDate
                    DataArray(row, 9) = MacdIndicator.GetSignal(offset + emax)
                    If MacdIndicator.GetMacd(offset + emax) = 1.79E+308 Then
                        unavailable = plotType
                    End If
                ElseIf plotType = 7 Then
                    DataArray(row, 6) = oaDate
                    DataArray(row, 7) = MfiIndicator.GetMoneyFlow(offset + emax)
                    If MfiIndicator.GetMoneyFlow(offset + emax) = 1.79E+308 Then
                        unavailable = plotType
                    End If
                ElseIf plotType = 8 Then
                    DataArray(row, 6) = oaDate
                    DataArray(row, 7) = RateOfChangeModule.GetRocAt(offset + emax)
                    If RateOfChangeModule.GetRocAt(offset + emax) = 1.79E+308 Then
                        unavailable = plotType
                    End If
                ElseIf plotType = 9 Then
                    DataArray(row, 6) = oaDate
                    DataArray(row, 7) = ChaikinMoneyFlowCalculator.GetChaikinMoneyFlow(offset + emax)
                    If ChaikinMoneyFlowCalculator.GetChaikinMoneyFlow(offset + emax) = 1.79E+308 Then
                        unavailable = plotType
                    End If
                End If
                offset += 1
                row += 1
            Next

            Dim lastDate As Date = PriceHistory.GetDate(PriceHistory.GetCount() - 1)
            Dim previousDate As Date = PriceHistory.GetDate(PriceHistory.GetCount() - 2)

            ' A gap of more than 7 days between the last two bars also raises the notice. This
            ' check needs at least two bars.
            If lastDate.ToOADate - previousDate.ToOADate > 7 Then
                unavailable = plotType
            End If

            ' The notice font scales with the form's share of the screen width. A 960-pixel form
            ' on a 1920-pixel screen gives Int(14 * 0.5) = 7.
            Dim fd As New Font(StringDecoder.DecodeString(""), CInt(Int(14 * (Me.Width / Screen.PrimaryScreen.Bounds.Width))), FontStyle.Bold)
            If unavailable > 0 Then
                ' The notice sits three quarters of the way down the chart control, over the lower
                ' stack.
                Me.Label3.Top = Me.XyChartNETCtl.Top + Me.XyChartNETCtl.Height * 0.75
                Me.Label3.Text = StringDecoder.DecodeString("")
                Me.Label3.Font = fd
                Me.Label3.Visible = True
                Me.Label3.BringToFront()
            End If

            ' nplot keeps the plot type that was drawn last.
            nplot = plotType
            ' The chart reads the data only when DataArray is assigned to ChartData, so every
            ' column must be filled before this line.
            Me.XyChartNETCtl.ChartData = DataArray
            Me.XyChartNETCtl.Refresh()
            Me.XyChartNETCtl.Focus()

            Dim fd2 As New Font(StringDecoder.DecodeString(""), 8, FontStyle.Bold)
            Me.LinkLabel1.Visible = True
            Me.LinkLabel2.Visible = True
            Me.LinkLabel3.Visible = True
            Me.LinkLabel1.Font = fd2
            Me.LinkLabel1.Text = StringDecoder.DecodeString("")

            Me.LinkLabel1.BringToFront()
            Me.LinkLabel2.BringToFront()
            Me.LinkLabel3.BringToFront()
            Me.Panel1.BringToFront()

            BuildDailyChart = 1
        Catch exc As Exception
            ' On failure the three link labels are hidden, a message is shown, and the function
            ' returns 0.
            Me.LinkLabel1.Visible = False
            Me.LinkLabel2.Visible = False
            Me.LinkLabel3.Visible = False
            MsgBox(StringDecoder.DecodeString(""))
            BuildDailyChart = 0
        End Try
    End Function

    ''' <summary>
    ''' Adds seconds to midnight at the Unix epoch. 86400 gives one day after the epoch. The
    ''' result's Kind is Unspecified, so no time zone shift is applied.
    ''' </summary>
    Function FromUnixSeconds(ByVal seconds As Long) As Date
        Dim epoch As New Date(1970, 1, 1, 0, 0, 0)
        Dim start As Date = epoch
        Dim result As Date
        result = start.AddSeconds(seconds)
        Return result
    End Function

    ''' <summary>
    ''' Measures from the same epoch without looking at value's Kind. Fix truncates toward zero, so
    ''' 1.9 seconds gives 1 and -1.9 gives -1.
    ''' </summary>
    Function ToUnixSeconds(ByVal value As Date) As Long
        Dim epoch As New Date(1970, 1, 1, 0, 0, 0)

        Dim elapsed As TimeSpan = value.Subtract(epoch)
        Dim totalSeconds As Long
        totalSeconds = Fix(elapsed.TotalSeconds)

        ToUnixSeconds = totalSeconds
    End Function

End Class
