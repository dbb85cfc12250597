''' <summary>
''' Each indicator computed from daily rows that PriceHistory loads from the stand-in server,
''' against values worked out by hand: a line (close 10 + i / 2) and a saw (close 100, 110, 120,
''' 130, again and again), each day's high 1 above and low 3 below its close.
''' </summary>
Public Class IndicatorTests

    ''' <summary>
    ''' Readers return this value for a day whose indicator has no value yet, or whose value falls
    ''' out of range.
    ''' </summary>
    Private Const Flag As Double = 1.79E+308

    ''' <summary>
    ''' A rising line: the close gains 1/2 each day, so day 119 closes at 69.5.
    ''' </summary>
    Private Shared Function Line(ByVal i As Integer) As Double
        Return 10 + i / 2
    End Function

    ''' <summary>
    ''' Repeats every four days, so a window of whole cycles averages 115.
    ''' </summary>
    Private Shared Function Saw(ByVal i As Integer) As Double
        Return 100 + 10 * (i Mod 4)
    End Function

    Private Shared Sub Load(ByVal symbol As String, ByVal close As Func(Of Integer, Double), Optional ByVal count As Integer = 120)
        WriteDaily(symbol, Days(count, close))
        Assert.Equal(200, PriceHistory.LoadRecentBars(symbol, 10))
    End Sub

    <Fact>
    Public Sub PriceHistoryHoldsTheServedRowsOldestFirst()
        Load("ROWS", AddressOf Line)
        Assert.Equal(120, PriceHistory.GetCount())
        Assert.Equal("10", PriceHistory.GetClose(0))
        Assert.Equal("69.5", PriceHistory.GetClose(119))
        Assert.Equal(New Date(2026, 12, 11), CDate(PriceHistory.GetDate(119)))
        ' Opens are 1/2 below their closes, so the newest row opens at 69.5 - 0.5 = 69.
        Assert.Equal("69", PriceHistory.GetPreviousOpen())
        ' The change is 0.5 / 69 × 100 = 0.7246 percent, shown to two places.
        Assert.Equal("0.72", PriceHistory.GetPercentChange())
    End Sub

    <Fact>
    Public Sub PriceHistoryDropsALastRowWithoutVolumeOrAShortRowAndWantsAHundredRows()
        Dim rows = Days(120, AddressOf Line)
        ' Setting index 5 to zero empties the newest row's volume; that row is dropped, and day
        ' 118, with close 69, becomes the last.
        rows(119)(5) = 0
        WriteDaily("NOVOL", rows)
        Assert.Equal(200, PriceHistory.LoadRecentBars("NOVOL", 10))
        Assert.Equal(119, PriceHistory.GetCount())
        Assert.Equal("69", PriceHistory.GetClose(118))
        ' A row cut short is left out, and the lists stay in step.
        WriteDaily("SHORT", Days(120, AddressOf Line))
        ' This appended row has only a date and one value, so it is skipped and the count stays at
        ' 120.
        File.AppendAllText(Path.Combine(Environment.GetEnvironmentVariable("QUOTESERVER_DATA"), "daily", "SHORT.csv"), "2026-11-01,5" & vbLf)
        Assert.Equal(200, PriceHistory.LoadRecentBars("SHORT", 10))
        Assert.Equal(120, PriceHistory.GetCount())
        Assert.Equal("69.5", PriceHistory.GetClose(119))
        WriteDaily("FEW", Days(99, AddressOf Line))
        ' With fewer than a hundred rows, the load returns 500.
        Assert.Equal(500, PriceHistory.LoadRecentBars("FEW", 10))
    End Sub

    <Fact>
    Public Sub EmaSeedsWithTheAverageThenSmoothsByTwoOverNPlusOne()
        Load("EMA", AddressOf Line)
        ' The 12-day series is emptied first, so it holds only this load's values.
        EmaCalculator.Ema12Series.Clear()
        EmaCalculator.BuildEmaSeries(12)
        EmaCalculator.BuildEmaSeries(26)
        Assert.Equal(Flag, EmaCalculator.GetEmaSeriesValue(12, 10))
        ' The first value, on day 11, is the mean of days 0 to 11, which is Line(5.5) = 12.75.
        Assert.Equal(12.75, EmaCalculator.GetEmaSeriesValue(12, 11), 9)
        Assert.Equal(Line(12) * 2 / 13 + 12.75 * 11 / 13, EmaCalculator.GetEmaSeriesValue(12, 12), 9)
        ' On a line, an N-day average settles (N - 1) / 2 days behind: 5.5 days of 1/2 is 2.75 for
        ' 12 days, and 12.5 days is 6.25 for 26.
        Assert.Equal(Line(100) - 2.75, EmaCalculator.GetEmaSeriesValue(12, 100), 9)
        Assert.Equal(Flag, EmaCalculator.GetEmaSeriesValue(26, 24))
        Assert.Equal(Line(100) - 6.25, EmaCalculator.GetEmaSeriesValue(26, 100), 9)
    End Sub

    <Fact>
    Public Sub MacdIsEma12LessEma26WithANineDaySignal()
        Load("MACD", AddressOf Line)
        EmaCalculator.Ema12Series.Clear()
        EmaCalculator.BuildEmaSeries(12)
        EmaCalculator.BuildEmaSeries(26)
        MacdIndicator.ComputeMacd()
        ' Once both averages have settled, MACD is -2.75 - (-6.25) = 3.5. The 26-day seed already
        ' sits on that lag, so the value holds from day 30 on.
        Assert.Equal(3.5, MacdIndicator.GetMacd(30), 9)
        Assert.Equal(Flag, MacdIndicator.GetSignal(33))
        ' The signal's first value comes on day 34, and it stays 3.5 because the MACD it smooths
        ' is constant.
        Assert.Equal(3.5, MacdIndicator.GetSignal(34), 9)
        Assert.Equal(3.5, MacdIndicator.GetSignal(100), 9)
    End Sub

    <Fact>
    Public Sub WeightedAverageItsEmaAndTheirDeviation()
        Load("WMA", AddressOf Line)
        MovingAverageCalculator.ComputeIndicators(50, 25, 5)
        ' Weights 1 to 50, newest heaviest: a line lags 49/3 steps of 1/2.
        Dim wma As Func(Of Integer, Double) = Function(i) Line(i) - 49 / 6
        Assert.Equal(Flag, MovingAverageCalculator.GetMaValue(48))
        ' The first weighted average comes on day 49, once 50 closes (days 0 to 49) exist.
        Assert.Equal(wma(49), MovingAverageCalculator.GetMaValue(49), 9)
        Assert.Equal(Flag, MovingAverageCalculator.GetEmaValue(72))
        ' The 25-day average of the weighted average starts on day 49 + 24 = 73. It is seeded with
        ' the mean over days 49 to 73, which on a line equals the middle day, 61.
        Assert.Equal(wma(61), MovingAverageCalculator.GetEmaValue(73), 9)
        Assert.Equal(wma(100) - 6, MovingAverageCalculator.GetEmaValue(100), 9)
        ' The deviation is (weighted average - its average) / weighted average × 100. That average
        ' settles 12 days × 1/2 = 6 behind.
        Assert.Equal(6 / wma(100) * 100, MovingAverageCalculator.GetDeviationPercent(100), 9)
        ' The deviation's 5-day signal starts from the mean of its first five values, days 74 to 78.
        Assert.Equal(Enumerable.Range(74, 5).Average(Function(i) 6 / wma(i) * 100), MovingAverageCalculator.GetSignalPositive(78), 9)
    End Sub

    <Fact>
    Public Sub SimpleAveragesOfFiveTenAndTwentyFiveDays()
        Load("SMA", AddressOf Line)
        MovingAverageModule.ComputeSmaForPeriod(5)
        MovingAverageModule.ComputeSmaForPeriod(10)
        MovingAverageModule.ComputeSmaForPeriod(25)
        Assert.Equal(Flag, MovingAverageModule.GetSmaByPeriod(5, 3))
        ' The 5-day mean of days 0 to 4 is Line(2), one below Line(4). The 10-day mean lags 4.5
        ' days (2.25), and the 25-day mean lags 12 days (6).
        Assert.Equal(Line(4) - 1, CDbl(MovingAverageModule.GetSmaByPeriod(5, 4)), 9)
        Assert.Equal(Line(100) - 2.25, CDbl(MovingAverageModule.GetSmaByPeriod(10, 100)), 9)
        Assert.Equal(Line(100) - 6, CDbl(MovingAverageModule.GetSmaByPeriod(25, 100)), 9)
        MovingAverageModule.smalist.Clear()
        ' Each call appends its period's values after the ones already there, which is why the
        ' list is cleared first.
        MovingAverageModule.ComputeSmaListCount(5)
        MovingAverageModule.ComputeSmaListCount(10)
        Assert.Equal(Line(50) - 1, CDbl(MovingAverageModule.GetSmaListAt(0, 50)), 9)
        ' With 120 rows per period, index 120 + i reads the second period, the 10-day mean, at day
        ' i.
        Assert.Equal(Line(50) - 2.25, CDbl(MovingAverageModule.GetSmaListAt(120, 50)), 9)
    End Sub

    <Fact>
    Public Sub FastAndSlowStochastic()
        Load("STOCH", AddressOf Saw)
        StochasticOscillator.ComputeStochastic(30, 16)
        ' The fast value uses closes only: (close - lowest close) / (highest - lowest) × 100 over
        ' 30 days, so the first value comes on day 29.
        Assert.Equal(Flag, StochasticOscillator.GetFastStochastic(28))
        ' Day 29 closes at 110 in a window running from 100 to 130, which gives 10 / 30.
        Assert.Equal(100.0 * 10 / 30, StochasticOscillator.GetFastStochastic(29), 9)
        Assert.Equal(100.0, StochasticOscillator.GetFastStochastic(31), 9)
        Assert.Equal(0.0, StochasticOscillator.GetFastStochastic(32), 9)
        Assert.Equal(Flag, StochasticOscillator.GetSlowStochastic(43))
        ' The slow value first appears on day 29 + 15 = 44. It averages 16 fast values, four whole
        ' cycles of 1/3, 2/3, 1 and 0, which gives 50.
        Assert.Equal(50.0, StochasticOscillator.GetSlowStochastic(44), 9)
        ' Three-day slow values: day 16 averages the fast 200 / 3, 100 and 0 of days 14 to 16.
        StochasticOscillator.ComputeStochastic(13, 3)
        Assert.Equal(500 / 9, StochasticOscillator.GetSlowStochastic(16), 9)
        ' Period 14 fills the series read by the ...14 getters, apart from the ones the other
        ' periods fill.
        StochasticOscillator.ComputeStochastic(14, 3)
        Assert.Equal(100 / 3, StochasticOscillator.GetFastStochastic14(13), 9)
        Assert.Equal(500 / 9, StochasticOscillator.GetSlowStochastic14(16), 9)
    End Sub

    <Fact>
    Public Sub RsiOfFourteenDays()
        Load("RSI", AddressOf Saw)
        RsiModule.ComputeRsi(14)
        ' Averages start at zero on day 1; day 4 brings the first loss, of 30.
        Dim gain3 As Double = (10 / 14 * 13 + 10) / 14
        Dim gain4 As Double = gain3 * 13 / 14, loss4 As Double = 30 / 14
        Dim gain5 As Double = (gain4 * 13 + 10) / 14, loss5 As Double = loss4 * 13 / 14
        ' Through day 3 every change is a gain, so the RSI is 100.
        Assert.Equal(100.0, RsiModule.GetRsiAt(3), 9)
        ' Each step smooths as (average × 13 + today's move) / 14; with no gain on day 4, the gain
        ' only decays.
        Assert.Equal(100 - 100 / (1 + gain4 / loss4), RsiModule.GetRsiAt(4), 9)
        Assert.Equal(100 - 100 / (1 + gain5 / loss5), RsiModule.GetRsiAt(5), 9)
    End Sub

    <Fact>
    Public Sub RsiOfFifteenDaysAgainstTheFourteenDayMean()
        ' Adding 0.4 to every close shifts both each close and the mean, so it cancels out of each
        ' gain and loss.
        Load("RSI15", Function(i) Saw(i) + 0.4)
        RsiModule.ComputeRsi(15)
        ' Averages start on day 15, where 130 stands above the mean 1630 / 14; day 16 brings 100
        ' against 1610 / 14, a loss of 15.
        Dim gain16 As Double = (130 - 1630 / 14) / 14 * 13 / 14, loss16 As Double = 15 / 14
        Assert.Equal(100.0, RsiModule.GetRsiAt(15), 9)
        Assert.Equal(100 - 100 / (1 + gain16 / loss16), RsiModule.GetRsiAt(16), 9)
    End Sub

    <Fact>
    Public Sub MoneyFlowIndexOfFourteenDays()
        Load("MFI", AddressOf Saw)
        MfiIndicator.ComputeMoneyFlowIndex(14)
        ' Days 1 to 14: the typical price falls on days 4, 8 and 12 and rises on the others.
        Dim flow As Func(Of Integer, Double) = Function(i) (Saw(i) - 2 / 3) * (1000 + 10 * i)
        Dim down As Double = flow(4) + flow(8) + flow(12)
        Dim up As Double = Enumerable.Range(1, 14).Sum(Function(i) flow(i)) - down
        Assert.Equal(Flag, MfiIndicator.GetMoneyFlow(13))
        ' The first value comes on day 14, as 100 - 100 / (1 + rising flow / falling flow).
        Assert.Equal(100 - 100 / (1 + up / down), MfiIndicator.GetMoneyFlow(14), 9)
    End Sub

    <Fact>
    Public Sub RateOfChangeOverTwelveDays()
        Load("ROC", AddressOf Saw)
        RateOfChangeModule.ComputeRateOfChange(12)
        Assert.Equal(Flag, RateOfChangeModule.GetRocAt(10))
        ' Day 11, closing at 130, is compared with day 0, closing at 100: +30 percent.
        Assert.Equal(30.0, RateOfChangeModule.GetRocAt(11), 9)
        ' Day 13 closes at 110 against 120 on day 2.
        Assert.Equal(-100.0 * 10 / 120, RateOfChangeModule.GetRocAt(13), 9)
    End Sub

    <Fact>
    Public Sub AroonUpDownAndOscillator()
        Load("AROON", AddressOf Saw)
        AroonCalculator.CalculateAroon(25)
        ' Day 24: the window's first high is day 3, its first low day 0.
        Assert.Equal(100.0 * 4 / 25, AroonCalculator.GetAroonUp(24), 9)
        Assert.Equal(100.0 * 1 / 25, AroonCalculator.GetAroonDown(24), 9)
        ' Each line is 100 × (position in the window + 1) / 25, so the oscillator is 16 - 4 = 12.
        Assert.Equal(12.0, AroonCalculator.GetAroonOscillator(24), 9)
        ' Day 25: the first high is still day 3, the first low day 4.
        Assert.Equal(-4.0, AroonCalculator.GetAroonOscillator(25), 9)
    End Sub

    <Fact>
    Public Sub ChaikinMoneyFlowOfTwentyOneDays()
        Load("CMF", AddressOf Saw)
        ChaikinMoneyFlowCalculator.CalculateChaikinMoneyFlow(21)
        ' Each close stands 3 above its low and 1 below its high: a multiplier of (3 - 1) / 4.
        Assert.Equal(Flag, ChaikinMoneyFlowCalculator.GetChaikinMoneyFlow(19))
        ' With the same multiplier every day, the volume-weighted sum over 21 days (first on day
        ' 20) is 0.5 whatever the volumes.
        Assert.Equal(0.5, ChaikinMoneyFlowCalculator.GetChaikinMoneyFlow(20), 9)
    End Sub

    <Fact>
    Public Sub ReadersFlagValuesOutOfTheirRange()
        Load("RANGE", Function(i) If(i < 110, 1, 1000))
        RateOfChangeModule.ComputeRateOfChange(12)
        RsiModule.ComputeRsi(14)
        MfiIndicator.ComputeMoneyFlowIndex(14)
        ' Closes rise from 1 to 1000 on day 110: a change of 99900 percent.
        Assert.Equal(Flag, RateOfChangeModule.GetRocAt(110))
        ' Over flat closes with neither gains nor losses, the RSI is 0, not the flag.
        Assert.Equal(0.0, RsiModule.GetRsiAt(100), 9)
        ' A day past the 120 loaded rows gives Nothing from all three readers.
        Assert.Null(RsiModule.GetRsiAt(500))
        Assert.Null(RateOfChangeModule.GetRocAt(500))
        Assert.Null(MfiIndicator.GetMoneyFlow(500))
    End Sub

End Class
