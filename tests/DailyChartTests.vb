''' <summary>
''' Loads generated daily rows into ChartForm through LoadSymbolChart and reads back what
''' XyChartNETCtl holds. Column 0 is the date, column 1 the close, columns 3 and 5 the 12- and
''' 26-day averages, and column 7 the chosen indicator. The expected values come from the indicator
''' modules' own readers, so chart and modules must be filled by the same load. The tests also check
''' that switching the indicator, the period or the zoom redraws from the rows already loaded. They
''' also check how a symbol that cannot be served is reported.
''' </summary>
Public Class DailyChartTests

    ''' <summary>
    ''' Writes count weekday rows whose close is 50 + (i mod 7) + i / 10, then loads them. The inner
    ''' assert needs LoadSymbolChart to return 1, and Run needs no message box to appear.
    ''' </summary>
    Private Shared Function ChartOf(ByVal symbol As String, ByVal count As Integer) As App.ChartForm
        WriteDaily(symbol, Days(count, Function(i) 50 + (i Mod 7) + i * 0.1))
        Dim form As App.ChartForm = NewForm()
        Assert.Equal(0, Run(Sub() Assert.Equal(1, form.LoadSymbolChart(symbol, symbol & " Inc"))))
        Return form
    End Function

    <Fact>
    Public Sub DrawsTheClosesTheirAveragesAndTheIndicator()
        Using form = ChartOf("DAILY", 200)
            Dim data As Double(,) = form.XyChartNETCtl.ChartData
            ' 200 rows, the 100 newest shown: row 0 is close 100.
            Assert.Equal(50 + (100 Mod 7) + 10, data(0, 1), 6)
            ' The newest day is index 199: 199 mod 7 is 3, so the close is 50 + 3 + 19.9 = 72.9,
            ' the figure Label2 must show below.
            Assert.Equal(50 + (199 Mod 7) + 19.9, data(99, 1), 6)
            Assert.Equal(New Date(2026, 12, 11).ToOADate(), data(99, 0))
            ' Both averages are read at day 199 from EmaCalculator, which the chart load filled.
            Assert.Equal(EmaCalculator.GetEmaSeriesValue(12, 199), data(99, 3))
            Assert.Equal(EmaCalculator.GetEmaSeriesValue(26, 199), data(99, 5))
            ' Without a menu choice, column 7 holds MovingAverageCalculator's deviation percent.
            Assert.Equal(MovingAverageCalculator.GetDeviationPercent(199), data(99, 7))
            Assert.Equal(5, form.XyChartNETCtl.NumProfiles)
            Assert.Contains("72.9", form.Label2.Text)
            ' The first context menu item is enabled only after a load succeeds; the
            ' unknown-symbol test sees it disabled.
            Assert.True(form.ContextMenuStrip1.Items(0).Enabled)
        End Using
        ' A five-letter exchange name leaves the quote labels filled too.
        File.AppendAllText(Path.Combine(Environment.GetEnvironmentVariable("QUOTESERVER_DATA"), "exchanges.csv"), "FIVE,XETRA" & vbLf)
        ' The row added to exchanges.csv above is already in place when this load reads it.
        Using form = ChartOf("FIVE", 200)
            Assert.Contains("72.9", form.Label2.Text)
        End Using
    End Sub

    <Fact>
    Public Sub SwitchingIndicatorRedrawsFromTheSameRows()
        Using form = ChartOf("SWITCH", 200)
            Dim items As ToolStripItemCollection = form.ToolStripMenuItem1.DropDownItems
            ' These readers follow the drop-down's order from item 1 onward, which is why the
            ' click below uses mode + 1.
            Dim readers As Func(Of Integer, Object)() = {
                Function(i) MovingAverageCalculator.GetDeviationPercent(i), Function(i) StochasticOscillator.GetFastStochastic(i),
                Function(i) RsiModule.GetRsiAt(i), Function(i) AroonCalculator.GetAroonOscillator(i), Function(i) MacdIndicator.GetMacd(i),
                Function(i) MfiIndicator.GetMoneyFlow(i), Function(i) RateOfChangeModule.GetRocAt(i), Function(i) ChaikinMoneyFlowCalculator.GetChaikinMoneyFlow(i)}
            ' The deviation, stochastic and MACD indicators draw five profiles; the others draw
            ' four.
            Dim profiles As Integer() = {5, 5, 4, 4, 5, 4, 4, 4}
            For mode As Integer = 0 To 7
                Assert.Equal(0, Run(Sub() items(mode + 1).PerformClick()))
                Dim data As Double(,) = form.XyChartNETCtl.ChartData
                Assert.Equal(profiles(mode), form.XyChartNETCtl.NumProfiles)
                ' The newest close stays 72.9 for every choice, so the rows are not reloaded when
                ' the indicator changes.
                Assert.Equal(50 + (199 Mod 7) + 19.9, data(99, 1), 6)
                Assert.Equal(CDbl(readers(mode)(199)), data(99, 7))
            Next
        End Using
    End Sub

    <Fact>
    Public Sub PeriodAndZoomRedrawFromTheSameRows()
        Using form = ChartOf("PERIOD", 200)
            Dim chart = form.XyChartNETCtl
            Dim periods As ToolStripItemCollection = form.ChangePeriodToolStripMenuItem.DropDownItems
            ' The first two periods show 21 and 63 samples; the last three all show 120 of the 200
            ' loaded rows.
            Dim samples As Integer() = {21, 63, 120, 120, 120}
            For p As Integer = 0 To 4
                Assert.Equal(0, Run(Sub() periods(p).PerformClick()))
                Assert.Equal(samples(p), chart.Profile(0).NumSamples)
                ' The last sample is always the newest close, so each period ends at the newest
                ' day.
                Assert.Equal(50 + (199 Mod 7) + 19.9, chart.ChartData(samples(p) - 1, 1), 6)
            Next
            form.HScrollBar1.Value = 90
            ' OnScroll is protected, so reflection raises it as a thumb drag would; at position 90
            ' the 120-sample view narrows to 50.
            GetType(ScrollBar).GetMethod("OnScroll", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(form.HScrollBar1, {New ScrollEventArgs(ScrollEventType.ThumbPosition, 90)})
            Assert.Equal(50, chart.Profile(0).NumSamples)
            Assert.Equal(90, form.HScrollBar1.Value)
            ' A wheel delta of -120 is one notch toward the user; it widens the view from 50 to 62
            ' samples, and the window again ends at the newest close.
            GetType(Control).GetMethod("OnMouseWheel", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(chart, {New MouseEventArgs(MouseButtons.None, 0, 0, 0, -120)})
            Assert.Equal(62, chart.Profile(0).NumSamples)
            Assert.Equal(50 + (199 Mod 7) + 19.9, chart.ChartData(61, 1), 6)
        End Using
    End Sub

    <Fact>
    Public Sub ASymbolTheServerDoesNotHoldIsNotAvailable()
        Using form = NewForm()
            Dim result As Object = Nothing
            ' An unknown symbol makes LoadSymbolChart return 0 and show exactly one message box.
            Assert.Equal(1, Run(Sub() result = form.LoadSymbolChart("NOSUCH", "None")))
            Assert.Equal(0, result)
            Assert.False(form.ContextMenuStrip1.Items(0).Enabled)
        End Using
    End Sub

End Class
