Imports XYChartNet.XYChartNETCtl

Partial Public Class ChartForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds a two-stack indicator chart. Stack 0 plots the close with the EMA(12) and EMA(26)
    ''' series, and stack 1 plots one or two lines of the indicator chosen by j (1 to 9). Five
    ''' profiles are configured first, then the Select on j trims NumProfiles to 4 for single-line
    ''' indicators and sizes DataArray. The fill loop walks PriceHistory dates from bar emax onward
    ''' and writes an (OA date, value) pair per profile into each row. A value equal to 1.79E+308,
    ''' or a gap of more than 7 days between the last two bars, shows the Label3 notice. Setting
    ''' intra to 0 makes the Show… menu handlers route back here rather than to BuildIntradayChart,
    ''' and nplot records the chosen j.
    ''' </summary>
    Public Function BuildIndicatorChart(ByVal j As Integer) As Object
        Try
            ApplyChartStyle()
            intra = 0

            Label3.Visible = False
            With Me.XyChartNETCtl
                ' All five profiles are configured here. The Select below may reduce the count to
                ' 4, which drops profile 4.
                .NumProfiles = 5
                .NumXScales = 1
                ' Each Y scale gets its own stack at 50 % height, so the price lines and the
                ' indicator never share an axis.
                .NumYScales = 2
                'Enable stacking.
                .YStacking = True

                'Number of YStacks must be less than or equal to NumYScales
                .NumYStacks = 2

                .YStack(0).HeightPercentage = 50
                .YStack(1).HeightPercentage = 50
                .YStack(0).NumYScales = 1
                .YStack(1).NumYScales = 1

                'Setup the Scale for X-axes.
                With .XAxis(0)
                    With .Scale
                        .LabelColor = Color.Black
                        .TicksColor = Color.Black
                        ' X values are OA dates, shown as month/day.
                        .FormatStyle = FormatStyles.DateTimeMode
                        .DateTimeFormat = "MM/dd"
                        .Label = ""
                        .ScaleMode = ScaleModes.Custom
                    End With
                End With

                'Setup the Scale and grid lines for Y-axes.
                With .YAxis(0)
                    With .Scale
                        .Visible = True
                        .LabelVertical = ""
                        .LabelColor = Color.Black
                        .TicksColor = Color.Black
                        .ScaleMode = ScaleModes.Custom
                    End With
                End With

                With .YAxis(1)
                    With .Grid
                        ' Only the second Y axis draws green grid lines.
                        .LineOption = LineOptions.LineOn
                        .LineColor = Color.Green
                        .LineWidth = WidthOptions.WidthThinest
                    End With
                    With .Scale
                        .Visible = True
                        .LabelColor = Color.Black
                        .TicksColor = Color.Black
                        .ScaleMode = ScaleModes.Custom
                    End With

                End With

                'Setup Profile 0
                With .Profile(0)
                    ' Profiles 0 to 2 use Y scale 0 and, in the fill loop, carry the close,
                    ' EMA(12) and EMA(26). Profiles 3 and 4 use Y scale 1 and carry the indicator.
                    .XScale = 0
                    .YScale = 0
                    .LineOption = LineOptions.LineOn
                    .LineWidth = WidthOptions.Width3
                    .LineStyle = StyleOptions.Solid
                    .MarkerOption = LineOptions.LineOff
                    .LineColor = Color.Blue
                End With

                'Setup Profile 1
                With .Profile(1)
                    .XScale = 0
                    .YScale = 0
                    .LineOption = LineOptions.LineOn
                    .LineWidth = WidthOptions.Width2
                    .LineStyle = StyleOptions.Solid
                    .MarkerOption = LineOptions.LineOff
                    .LineColor = Color.Red

                End With

                'Setup Profile 2
                With .Profile(2)
                    .XScale = 0
                    .YScale = 0
                    .LineOption = LineOptions.LineOn
                    .LineWidth = WidthOptions.Width2
                    .LineStyle = StyleOptions.Solid
                    .MarkerOption = LineOptions.LineOff
                    .LineColor = Color.Green
                End With

                'Setup Profile 3
                With .Profile(3)
                    .XScale = 0
                    .YScale = 1
                    .LineOption = LineOptions.LineOn
                    .LineWidth = WidthOptions.Width3
                    .LineStyle = StyleOptions.Solid
                    .MarkerOption = LineOptions.LineOff
                    .LineColor = Color.Blue
                End With

                'Setup Profile 4
                With .Profile(4)
                    .XScale = 0
                    .YScale = 1
                    .LineOption = LineOptions.LineOn
                    .LineWidth = WidthOptions.Width2
                    .LineStyle = StyleOptions.Solid
                    .MarkerOption = LineOptions.LineOff
                    .LineColor = Color.Red
                End With

                ' Samples begin at bar emax, so the count is the bar total minus emax. For
                ' example, 300 bars with emax 26 gives 274 samples.
                Dim sampleCount As Object = PriceHistory.GetCount() - emax
                .Profile(0).NumSamples = sampleCount
                .Profile(1).NumSamples = sampleCount
                .Profile(2).NumSamples = sampleCount
                .Profile(3).NumSamples = sampleCount
                .Profile(4).NumSamples = sampleCount

                .Profile(0).Label = ""
                .Profile(1).Label = ""
                .Profile(2).Label = ""
            End With

            Dim s As Integer
            Dim index As Integer
            Dim unavailable As Integer

            With XyChartNETCtl
                ' The cases differ only in profile count. Cases 1, 2, 3 and 6 keep 5 profiles
                ' (columns 0 to 9), and the other cases keep 4 (columns 0 to 7). A j outside 1 to
                ' 9 matches no case, so DataArray keeps its previous size.
                Select Case j
                    Case 1
                        .NumProfiles = 5
                        ReDim DataArray(.Profile(1).NumSamples, (2 * .NumProfiles) - 1)
                        .YAxis(1).Scale.LabelVertical = ""
                        .Profile(3).Label = ""
                        .Profile(4).Label = ""
                    Case 2
                        .NumProfiles = 5
                        ReDim DataArray(.Profile(1).NumSamples, (2 * .NumProfiles) - 1)
                        .YAxis(1).Scale.LabelVertical = ""
                        .Profile(3).Label = ""
                        .Profile(4).Label = ""
                    Case 3
                        .NumProfiles = 5
                        ReDim DataArray(.Profile(1).NumSamples, (2 * .NumProfiles) - 1)
                        .YAxis(1).Scale.LabelVertical = ""
                        .Profile(3).Label = ""
                        .Profile(4).Label = ""
                    Case 4
                        .NumProfiles = 4
                        ReDim DataArray(.Profile(1).NumSamples, (2 * .NumProfiles) - 1)
                        .YAxis(1).Scale.LabelVertical = ""
                        .Profile(3).Label = ""

                    Case 5
                        .NumProfiles = 4
                        ReDim DataArray(.Profile(1).NumSamples, (2 * .NumProfiles) - 1)
                        .YAxis(1).Scale.LabelVertical = ""
                        .Profile(3).Label = ""

                    Case 6
                        .NumProfiles = 5
                        ReDim DataArray(.Profile(1).NumSamples, (2 * .NumProfiles) - 1)
                        .YAxis(1).Scale.LabelVertical = ""
                        .Profile(3).Label = ""
                        .Profile(4).Label = ""
                    Case 7
                        .NumProfiles = 4
                        ReDim DataArray(.Profile(1).NumSamples, (2 * .NumProfiles) - 1)
                        .YAxis(1).Scale.LabelVertical = ""
                        .Profile(3).Label = ""

                    Case 8
                        .NumProfiles = 4
                        ReDim DataArray(.Profile(1).NumSamples, (2 * .NumProfiles) - 1)
                        .YAxis(1).Scale.LabelVertical = ""
                        .Profile(3).Label = ""

                    Case 9
                        .NumProfiles = 4
                        ReDim DataArray(.Profile(1).NumSamples, (2 * .NumProfiles) - 1)
                        .YAxis(1).Scale.LabelVertical = ""
                        .Profile(3).Label = ""
                End Select
            End With

            Dim h As Object

            ' s (the row) and index (the offset from emax) both start at 0 and always advance
            ' together. The bar read for a row is therefore index + emax, which is the same bar
            ' whose date is v.
            For Each h In PriceHistory.GetDateRange(CInt(emax), CInt(PriceHistory.GetCount() - emax))

                ' The same OA date is written as the x value of every pair in the row.
                Dim v As Object = CDate(h).ToOADate

                DataArray(s, 0) = v
                DataArray(s, 1) = PriceHistory.GetClose(CInt(index + emax))

                DataArray(s, 2) = v
                DataArray(s, 3) = EmaCalculator.GetEmaSeriesValue(12, CInt(index + emax))

                DataArray(s, 4) = v
                DataArray(s, 5) = EmaCalculator.GetEmaSeriesValue(26, CInt(index + emax))

                ' Each case fills columns 6 to 9, or only 6 and 7 for the four-profile cases, to
                ' match the column count chosen earlier.
                Select Case j
                    Case 1
                        DataArray(s, 6) = v
                        DataArray(s, 7) = MovingAverageCalculator.GetMaValue(CInt(index + emax))
                        DataArray(s, 8) = v
                        DataArray(s, 9) = MovingAverageCalculator.GetEmaValue(CInt(index + emax))
                        ' A value equal to 1.79E+308 is still written to the array, but it flags
                        ' the chart as unavailable. Exit Select only leaves the Select, so the
                        ' loop goes on to the next date.
                        If MovingAverageCalculator.GetMaValue(CInt(index + emax)) = 1.79E+308 Then
                            unavailable = j
                            Exit Select

                        End If

                    Case 2
                        DataArray(s, 6) = v
                        DataArray(s, 7) = MovingAverageCalculator.GetDeviationPercent(CInt(index + emax))
                        DataArray(s, 8) = v
                        ' This case's second indicator line is a constant 0.
                        DataArray(s, 9) = 0
                        If MovingAverageCalculator.GetDeviationPercent(CInt(index + emax)) = 1.79E+308 Then
                            unavailable = j
                            Exit Select

                        End If

                    Case 3
                        DataArray(s, 6) = v
                        DataArray(s, 7) = StochasticOscillator.GetFastStochastic(CInt(index + emax))
                        DataArray(s, 8) = v
                        DataArray(s, 9) = StochasticOscillator.GetSlowStochastic(CInt(index + emax))
                        If StochasticOscillator.GetFastStochastic(CInt(index + emax)) = 1.79E+308 Then
                            unavailable = j
                            Exit Select

                        End If


                    Case 4
                        DataArray(s, 6) = v
                        DataArray(s, 7) = RsiModule.GetRsiAt(CInt(index + emax))
                        If RsiModule.GetRsiAt(CInt(index + emax)) = 1.79E+308 Then
                            unavailable = j
                            Exit Select

                        End If

                    Case 5
                        DataArray(s, 6) = v
                        DataArray(s, 7) = AroonCalculator.GetAroonOscillator(CInt(index + emax))
                        If AroonCalculator.GetAroonOscillator(CInt(index + emax)) = 1.79E+308 Then
                            unavailable = j
                            Exit Select

                        End If

                    Case 6
                        DataArray(s, 6) = v
                        DataArray(s, 7) = MacdIndicator.GetMacd(CInt(index + emax))
                        DataArray(s, 8) = v
                        DataArray(s, 9) = MacdIndicator.GetSignal(CInt(index + emax))
                        If MacdIndicator.GetMacd(CInt(index + emax)) = 1.79E+308 Then
                            unavailable = j
                            Exit Select

                        End If

                    Case 7
                        DataArray(s, 6) = v
                        DataArray(s, 7) = MfiIndicator.GetMoneyFlow(CInt(index + emax))
                        If MfiIndicator.GetMoneyFlow(CInt(index + emax)) = 1.79E+308 Then
                            unavailable = j
                            Exit Select

                        End If


                    Case 8
                        DataArray(s, 6) = v
                        DataArray(s, 7) = RateOfChangeModule.GetRocAt(CInt(index + emax))
                        If RateOfChangeModule.GetRocAt(CInt(index + emax)) = 1.79E+308 Then
                            unavailable = j
                            Exit Select

                        End If

                    Case 9
                        DataArray(s, 6) = v
                        DataArray(s, 7) = ChaikinMoneyFlowCalculator.GetChaikinMoneyFlow(CInt(index + emax))
                        If ChaikinMoneyFlowCalculator.GetChaikinMoneyFlow(CInt(index + emax)) = 1.79E+308 Then
                            unavailable = j
                            Exit Select

                        End If

                End Select

                s += 1
                index += 1
            Next

            ' A gap of more than 7 days between the last two bars also triggers the notice, even
            ' when every indicator value was present.
            Dim lastDate As DateTime = PriceHistory.GetDate(CInt(PriceHistory.GetCount() - 1))
            Dim prevDate As DateTime = PriceHistory.GetDate(CInt(PriceHistory.GetCount() - 2))

            If ((lastDate.ToOADate - prevDate.ToOADate) > 7) Then
                unavailable = j
            End If

            Dim currentfontsize As Double
            Dim Lfontsz As Integer
            currentfontsize = 14
            ' The font scales with the form's share of the screen width, and Int truncates the
            ' result. A 960-pixel form on a 1920-pixel screen gives Int(14 * 0.5) = 7.
            Lfontsz = Int(currentfontsize * (Me.Width / Screen.PrimaryScreen.Bounds.Width))

            Dim LabelFont As Font = New Font("Segoe UI", Lfontsz, FontStyle.Bold)

            'Check if labels are 'on' as condition
            If unavailable > 0 Then

                ' Label3 was hidden at the start of this call. It is shown again, at three
                ' quarters of the chart's height, only when something set unavailable.
                Label3.Top = CInt(XyChartNETCtl.Top + (XyChartNETCtl.Height * 0.75))
                Label3.Text = ""
                Label3.Font = LabelFont
                Label3.Visible = True
                Label3.BringToFront()

            End If

            ' nplot keeps the indicator number of the chart that is now shown.
            nplot = j

            XyChartNETCtl.ChartData = DataArray
            XyChartNETCtl.Refresh()

            Dim LinkFont As Font = New Font("Segoe UI", 8, FontStyle.Bold)

            Me.LinkLabel1.Visible = True
            Me.LinkLabel2.Visible = True
            Me.LinkLabel3.Visible = True
            Me.LinkLabel1.Font = LinkFont
            LinkLabel1.Text = ""
            LinkLabel1.BringToFront()
            LinkLabel2.BringToFront()
            LinkLabel3.BringToFront()
            Me.Panel1.BringToFront()
            ' RefreshQuotes runs only after the chart data is in place.
            RefreshQuotes()

            XyChartNETCtl.Focus()


        Catch ex As Exception


            ' Any failure hides the three links, shows a message about the user's access level and
            ' disables the chart.
            Me.LinkLabel1.Visible = False
            Me.LinkLabel2.Visible = False
            Me.LinkLabel3.Visible = False
            MsgBox(("You Probably don't have access to this function as a Guest user. Please consider upgrading ") & _
                   ("to StockwarePro and give yourself access to tier 2 of XM-FR-Reports. Click on OK to continue."))
            XyChartNETCtl.Enabled = False

        End Try

    End Function

End Class
