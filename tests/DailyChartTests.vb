Public Class DailyChartTests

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
            Assert.Equal(50 + (199 Mod 7) + 19.9, data(99, 1), 6)
            Assert.Equal(New Date(2026, 12, 11).ToOADate(), data(99, 0))
            Assert.Equal(EmaCalculator.GetEmaSeriesValue(12, 199), data(99, 3))
            Assert.Equal(EmaCalculator.GetEmaSeriesValue(26, 199), data(99, 5))
            Assert.Equal(MovingAverageCalculator.GetDeviationPercent(199), data(99, 7))
            Assert.Equal(5, form.XyChartNETCtl.NumProfiles)
            Assert.Contains("72.9", form.Label2.Text)
            Assert.True(form.ContextMenuStrip1.Items(0).Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub ASymbolTheServerDoesNotHoldIsNotAvailable()
        Using form = NewForm()
            Dim result As Object = Nothing
            Assert.Equal(1, Run(Sub() result = form.LoadSymbolChart("NOSUCH", "None")))
            Assert.Equal(0, result)
            Assert.False(form.ContextMenuStrip1.Items(0).Enabled)
        End Using
    End Sub

End Class
