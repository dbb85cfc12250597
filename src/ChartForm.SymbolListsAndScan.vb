Imports System.Text.RegularExpressions
Imports System.ComponentModel
Imports System.Threading

Partial Public Class ChartForm
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Loads price bars for one symbol, computes every indicator in a fixed order and draws the
    ''' daily chart, moving ToolStripProgressBar2 after each step. Without an As clause it returns
    ''' Object: 1 when the bars loaded with status 200, 0 for any other status, and Nothing when an
    ''' exception is caught. All five timers are switched off first, so no refresh fires while the
    ''' load runs.
    ''' </summary>
    Function LoadSymbolChart(ByVal symbol As String, ByVal name As String)
        Dim ichartsid
        Dim ichartms


        Try
            news = 0
            Timer1.Enabled = False
            Timer2.Enabled = False
            Timer3.Enabled = False
            Timer4.Enabled = False
            Timer5.Enabled = False
            ' The browser is stopped only when ToolStripComboBox1 has items.
            If ToolStripComboBox1.Items.Count > 0 Then
                WebBrowser1.Stop()
            End If
            ToolStripStatusLabel2.Text = d(16)
            ToolStripProgressBar2.Minimum = 0
            ToolStripProgressBar2.Maximum = 100
            ToolStripProgressBar2.Value = 0
            ToolStripProgressBar2.Visible = True
            SplitContainer1.SendToBack()

            ' Context menu items 0-3, 5 and 6 are enabled here, and the failure branch disables
            ' the same six; item 4 is left alone. Item 0's Enabled state is what RefreshQuote,
            ' OnZoomScroll and OnChartMouseWheel test to decide whether a chart is loaded.
            ContextMenuStrip1.Items(0).Enabled = True
            ContextMenuStrip1.Items(1).Enabled = True
            ContextMenuStrip1.Items(2).Enabled = True
            ContextMenuStrip1.Items(3).Enabled = True
            ContextMenuStrip1.Items(5).Enabled = True
            ContextMenuStrip1.Items(6).Enabled = True

            ' With the progress bar visible, the width is half of (client width minus bar width)
            ' plus 50. For a 1000-pixel client and a 200-pixel bar that gives 450. Otherwise it is
            ' half the client width plus 150, giving 650.
            With ToolStripStatusLabel1
                If ToolStripProgressBar1.Visible Then
                    .Width = ((Me.ClientRectangle.Width - ToolStripProgressBar1.Width) / 2) + 50
                Else
                    .Width = (Me.ClientRectangle.Width / 2) + 150
                End If
            End With

            ToolStripProgressBar2.Value = 10

            ' Only the status value 200 counts as success. Every other value goes to the Else
            ' branch, which tells the user and disables the chart menu items.
            ichartms = PriceHistory.LoadRecentBars(symbol, emax)
            If ichartms = 200 Then
                XyChartNETCtl.Enabled = True
                ToolStripProgressBar2.Value = 30
                ' Only the 12-period series is cleared before it is rebuilt; the 26-period call
                ' gets no matching Clear.
                EmaCalculator.Ema12Series.Clear()
                EmaCalculator.BuildEmaSeries(12)
                ToolStripProgressBar2.Value = 40
                EmaCalculator.BuildEmaSeries(26)
                ToolStripProgressBar2.Value = 50
                MacdIndicator.ComputeMacd()
                ToolStripProgressBar2.Value = 60
                StochasticOscillator.ComputeStochastic(30, 16)
                ToolStripProgressBar2.Value = 70
                RsiModule.ComputeRsi(14)
                ToolStripProgressBar2.Value = 75
                AroonCalculator.CalculateAroon(25)
                ToolStripProgressBar2.Value = 80
                MovingAverageCalculator.ComputeIndicators(50, 25, 5)
                ToolStripProgressBar2.Value = 85
                MfiIndicator.ComputeMoneyFlowIndex(14)
                ToolStripProgressBar2.Value = 90
                RateOfChangeModule.ComputeRateOfChange(12)
                ToolStripProgressBar2.Value = 95
                ChaikinMoneyFlowCalculator.CalculateChaikinMoneyFlow(21)
                ToolStripProgressBar2.Value = 100
                ToolStripProgressBar2.Visible = False
                XyChartNETCtl.Title.Label = name
                currentsymbol = symbol
                currentname = name
                ' The chart is brought forward and the link labels and panel layout 2 are applied
                ' only when BuildDailyChart returns 1. The scroll-bar and status updates below run
                ' either way.
                ichartsid = BuildDailyChart(nplot, _dayCount)
                If ichartsid = 1 Then

                    XyChartNETCtl.BringToFront()

                    RefreshQuotes()
                    Dim boldfont As New Font(d(51), 8, FontStyle.Bold)

                    LinkLabel1.Visible = True
                    LinkLabel2.Visible = True
                    LinkLabel3.Visible = True
                    LinkLabel1.Font = boldfont
                    LinkLabel1.Text = d(51)
                    LinkLabel1.BringToFront()
                    LinkLabel2.BringToFront()
                    LinkLabel3.BringToFront()
                    ApplyPanelLayout(2)
                End If
                ' The thumb position is 100 minus one fifth of the day count. For example, 250
                ' days gives 50 and 500 days gives 0. A day count above 500 would go below zero,
                ' so the thumb is left unchanged in that case.
                If (_dayCount / 5) <= 100 Then
                    HScrollBar1.Value = (100 - (_dayCount / 5))
                End If
                HScrollBar1.BringToFront()
                LayoutControlsCompact()
                Timer4.Enabled = False
                ToolStripStatusLabel2.Text = d(16) & Now.ToLocalTime
                XyChartNETCtl.Focus()
                ' Assigning to the function name sets the return value without leaving the
                ' function.
                LoadSymbolChart = 1
            Else
                Timer4.Enabled = False
                MsgBox(d(233), MsgBoxStyle.Information)
                ToolStripProgressBar2.Value = 0
                ToolStripProgressBar2.Visible = False
                ContextMenuStrip1.Items(0).Enabled = False
                ContextMenuStrip1.Items(1).Enabled = False
                ContextMenuStrip1.Items(2).Enabled = False
                ContextMenuStrip1.Items(3).Enabled = False
                ContextMenuStrip1.Items(5).Enabled = False
                ContextMenuStrip1.Items(6).Enabled = False
                LoadSymbolChart = 0
            End If

        Catch ex As Exception
            ' The return value is never assigned on this path, so callers get Nothing. The chart
            ' control stays disabled until the next successful load.
            XyChartNETCtl.Refresh()
            ToolStripProgressBar2.Value = 0
            ToolStripProgressBar2.Visible = False
            XyChartNETCtl.Enabled = False
            Timer4.Enabled = False
        End Try

    End Function

    ''' <summary>
    ''' Owner-draws one ListBox3 item. Selected items use the highlight brush and the original font;
    ''' other items use black regular text. An item that equals any symbol in portsymbol or
    ''' watchsymbol is drawn red and bold instead.
    ''' </summary>
    Private Sub DrawHighlightedItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs)

        '繪製選定的項
        Try
            Dim stexttoshow As String
            Dim i As Integer = 0
            Dim retxt
            Dim rtext
            Dim brush As Brush
            Dim rec As Match
            Dim myfont As Font
            e.DrawBackground()
            brush = SystemBrushes.ControlText
            stexttoshow = ListBox3.Items(e.Index)
            myfont = e.Font

            If (e.State And DrawItemState.Selected) > 0 Then
                brush = SystemBrushes.HighlightText
            Else
                brush = Brushes.Black
                myfont = New System.Drawing.Font(myfont.FontFamily, myfont.Size, Drawing.FontStyle.Regular)
            End If

            For Each retxt In portsymbol
                ' Regex.Escape makes the symbol match literally, and the ^...$ anchors with
                ' IgnoreCase turn the test into a case-insensitive exact comparison. For example,
                ' "abc" matches "ABC" but not "ABCD".
                rec = System.Text.RegularExpressions.Regex.Match(retxt, "^" & Regex.Escape(stexttoshow) & "$", RegexOptions.IgnoreCase)
                If rec.Success Then
                    Try


                        Dim ir As Integer = 0
                        ' The counter goes up both from the For step and from the explicit ir + 1,
                        ' so it takes the values 0, 2, ..., 100. That is 51 beeps each time a
                        ' matching item is painted.
                        For ir = 0 To 100
                            Beep()

                            ir = ir + 1
                        Next
                    Catch extblink As Exception

                    End Try


                    brush = Brushes.Red
                    myfont = New System.Drawing.Font(myfont.FontFamily, myfont.Size, Drawing.FontStyle.Bold)
                    Exit For
                End If
            Next

            ' The watch list is checked separately and gives the same red bold look, so a symbol
            ' found in both lists beeps in both loops.
            For Each rtext In watchsymbol
                rec = System.Text.RegularExpressions.Regex.Match(rtext, "^" & Regex.Escape(stexttoshow) & "$", RegexOptions.IgnoreCase)
                If rec.Success Then
                    Try


                        Dim ii As Integer = 0
                        For ii = 0 To 100
                            Beep()

                            ii = ii + 1
                        Next
                    Catch extblink As Exception

                    End Try


                    brush = Brushes.Red
                    myfont = New System.Drawing.Font(myfont.FontFamily, myfont.Size, Drawing.FontStyle.Bold)
                    Exit For
                End If
            Next

            ' When the list is empty, e.Index is -1, and the item lookup throws into the empty
            ' Catch, so nothing is drawn.
            e.Graphics.DrawString(ListBox3.Items(e.Index).ToString, myfont, brush, e.Bounds.X, e.Bounds.Y)
        Catch ext As Exception

        End Try
    End Sub

    ''' <summary>
    ''' The other lists are cleared first so that only one list shows a selection. ClearSelected
    ''' raises their SelectedIndexChanged handlers with index -1, and the &gt;= 0 guard in each
    ''' handler ignores that. The display name comes from stockname at the same index, so the lists
    ''' must stay aligned.
    ''' </summary>
    Private Sub OnStockListSelected(ByVal sender As System.Object, ByVal e As System.EventArgs)


        Try
            If ListBox1.SelectedIndex >= 0 Then


                ListBox2.ClearSelected()
                ListBox3.ClearSelected()
                ListBox5.ClearSelected()
                ListBox6.ClearSelected()
                ListBox7.ClearSelected()


                LoadSymbolChart(ListBox1.SelectedItem, stockname(ListBox1.SelectedIndex))


            End If

        Catch ex As Exception

        End Try


    End Sub

    ''' <summary>
    ''' This follows the same pattern as OnStockListSelected. The name is read from buyname, which
    ''' RunBackgroundScan fills in step with ListBox2.
    ''' </summary>
    Private Sub OnBuyListSelected(ByVal sender As System.Object, ByVal e As System.EventArgs)


        Try
            If ListBox2.SelectedIndex >= 0 Then

                ListBox1.ClearSelected()
                ListBox3.ClearSelected()
                ListBox5.ClearSelected()
                ListBox6.ClearSelected()
                ListBox7.ClearSelected()


                LoadSymbolChart(ListBox2.SelectedItem, buyname(ListBox2.SelectedIndex))

            End If

        Catch ex As Exception

        End Try

    End Sub


    ''' <summary>
    ''' The name is read from sellname, which RunBackgroundScan fills in step with ListBox3.
    ''' </summary>
    Private Sub OnSellListSelected(ByVal sender As System.Object, ByVal e As System.EventArgs)


        Try
            If ListBox3.SelectedIndex >= 0 Then

                ListBox1.ClearSelected()
                ListBox2.ClearSelected()
                ListBox5.ClearSelected()
                ListBox6.ClearSelected()
                ListBox7.ClearSelected()


                LoadSymbolChart(ListBox3.SelectedItem, sellname(ListBox3.SelectedIndex))

            End If

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' This is the only handler that clears ListBox4 from a list other than its own; the others
    ''' leave ListBox4's selection in place.
    ''' </summary>
    Private Sub OnIndexListSelected(ByVal sender As System.Object, ByVal e As System.EventArgs)


        Try
            If ListBox4.SelectedIndex >= 0 Then

                ListBox1.ClearSelected()
                ListBox2.ClearSelected()
                ListBox3.ClearSelected()
                ListBox5.ClearSelected()
                ListBox6.ClearSelected()
                ListBox7.ClearSelected()


                LoadSymbolChart(ListBox4.SelectedItem, indexname(ListBox4.SelectedIndex))

            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' The name is read from portname, which must stay index-aligned with ListBox5.
    ''' </summary>
    Private Sub OnPortListSelected(ByVal sender As System.Object, ByVal e As System.EventArgs)


        Try
            If ListBox5.SelectedIndex >= 0 Then

                ListBox1.ClearSelected()
                ListBox2.ClearSelected()
                ListBox3.ClearSelected()
                ListBox6.ClearSelected()
                ListBox7.ClearSelected()

                LoadSymbolChart(ListBox5.SelectedItem, portname(ListBox5.SelectedIndex))

            End If

        Catch ex As Exception

        End Try

    End Sub


    ''' <summary>
    ''' The name is read from watchname, which must stay index-aligned with ListBox6.
    ''' </summary>
    Private Sub OnWatchListSelected(ByVal sender As System.Object, ByVal e As System.EventArgs)


        Try
            If ListBox6.SelectedIndex >= 0 Then

                ListBox1.ClearSelected()
                ListBox2.ClearSelected()
                ListBox3.ClearSelected()
                ListBox5.ClearSelected()
                ListBox7.ClearSelected()

                LoadSymbolChart(ListBox6.SelectedItem, watchname(ListBox6.SelectedIndex))

            End If

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' The name is read from tname, which must stay index-aligned with ListBox7.
    ''' </summary>
    Private Sub OnTrackListSelected(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Try
            If ListBox7.SelectedIndex >= 0 Then

                ListBox1.ClearSelected()
                ListBox2.ClearSelected()
                ListBox3.ClearSelected()
                ListBox5.ClearSelected()
                ListBox6.ClearSelected()


                LoadSymbolChart(ListBox7.SelectedItem, tname(ListBox7.SelectedIndex))

            End If

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Runs on the BackgroundWorker thread through OnScanDoWork. For each symbol in stocksymbol it
    ''' skips names matching the d(48) pattern, fetches history, evaluates a signal and records buys
    ''' and sells. Each symbol is followed by a one-second pause and a progress report. The counter
    ''' i indexes stockname, which runs parallel to stocksymbol.
    ''' </summary>
    Function RunBackgroundScan()
        Dim i = 0

        Dim symbol
        Dim marketStatus
        Dim progress
        Dim signal As Integer
        Dim skipPattern As Regex
        Dim skipMatch As Match
        Dim volumeStatus As Integer
        Dim status



        Try

            SignalEngine.scantype = 1

            For Each symbol In stocksymbol

                ' Cancellation is checked once per symbol, so a stop request takes effect only
                ' after the current symbol's fetches and pauses finish.
                If BackgroundWorker1.CancellationPending Then Exit For
                Try

                skipPattern = New System.Text.RegularExpressions.Regex(d(48))
                skipMatch = skipPattern.Match(symbol, 0)

                If Not skipMatch.Success Then

                    status = PriceDataLoader.FetchHistory(symbol, emax)
                    marketStatus = PriceDataLoader.GetMarketStatus(symbol)
                    volumeStatus = PriceDataLoader.GetVolumeStatus()
                    ' Any status other than 200, 403 or 999 skips the symbol without a message.
                    If status = 200 Then
                        If marketStatus = 1 Then

                            ' The latest quote is fetched only when the market status is 1, after
                            ' a one-second pause.
                            Threading.Thread.Sleep(1000)

                            PriceDataLoader.FetchLatestQuote(symbol)
                        End If

                        SignalEngine.BuildSeries()
                        signal = SignalEngine.EvaluateSignal()
                        ' A buy needs both signal 1 and volume status 1, while a sell needs only
                        ' signal 2. The buy lists (buylist, buyname, buydate, buyprice) and the
                        ' sell lists grow in step, one entry per matched symbol.
                        If signal = 1 And volumeStatus = 1 Then
                            buylist.Add(symbol)
                            buyname.Add(stockname(i))
                            buydate.Add(PriceDataLoader.GetLastDate())
                            buyprice.Add(PriceDataLoader.GetLastClosePrice())
                            ' Invoke runs the Add on the UI thread and waits for it. The lambda
                            ' therefore reads the shared symbol variable before the loop moves on.
                            ListBox2.Invoke(Sub() ListBox2.Items.Add(symbol))
                        ElseIf signal = 2 Then
                            selllist.Add(symbol)
                            sellname.Add(stockname(i))
                            ListBox3.Invoke(Sub() ListBox3.Items.Add(symbol))

                        End If
                    ElseIf status = 403 Or status = 999 Then

                        MsgBox(d(237) & status & d(238) & symbol)
                    End If

                End If
                Catch ex As Exception
                End Try

                ' i is advanced outside the per-symbol Try, so it stays aligned with stockname
                ' even when a symbol is skipped or throws.
                i = i + 1


                ' Progress is a Double converted to Integer when passed. For example, 37 of 150
                ' symbols gives 24.67, which becomes 25.
                progress = i * 100 / stocksymbol.Count
                BackgroundWorker1.ReportProgress(progress)
                System.Threading.Thread.Sleep(1000)
            Next


        Catch ex As Exception

        End Try

    End Function

    ''' <summary>
    ''' Resets the result lists and UI, then starts the background scan. Mode 1 first validates the
    ''' first comma-separated field of scanSettings as SignalEngine.cutoff; mode 2 starts without
    ''' it. The return value is 1 when the worker was started, 0 when the input was rejected, and
    ''' Nothing for other modes or after an exception.
    ''' </summary>
    Function StartTrading(ByVal scanMode As Integer, ByVal scanSettings As String) As Object

        Dim myobj As New ScanContext

        Try
            If scanMode = 1 Then
                Dim settingFields() As String
                Dim cutoffPattern As Regex
                Dim cutoffMatch As Match

                settingFields = scanSettings.Split(New Char() {","c})

                cutoffPattern = New System.Text.RegularExpressions.Regex(d(40))
                ' The match starts at character index 1, so the first character of the field is
                ' not tested against the d(40) pattern.
                cutoffMatch = cutoffPattern.Match(settingFields(0), 1)
                If cutoffMatch.Success Then
                    MsgBox(d(41))
                    StartTrading = 0
                Else
                    ' The string is converted to a number for both comparisons, so only values
                    ' from -10 to 0 inclusive pass. For example, "-3" is accepted while "2" and
                    ' "-11" are rejected. Text that is not numeric throws, and the Catch shows
                    ' d(41).
                    If settingFields(0) <= 0 And settingFields(0) >= -10 Then
                        SignalEngine.cutoff = settingFields(0)


                        pstop = 0
                        BackgroundWorker1.WorkerReportsProgress = True
                        BackgroundWorker1.WorkerSupportsCancellation = True

                        Start.Enabled = False
                        Stopbutton.Enabled = True
                        ToolStripProgressBar1.Visible = True
                        ToolStripStatusLabel1.Text = d(154)
                        ListBox2.Items.Clear()
                        ListBox3.Items.Clear()

                        ' All result lists are emptied before RunWorkerAsync, because the worker
                        ' only appends to them.
                        buylist.Clear()
                        selllist.Clear()
                        buyname.Clear()
                        sellname.Clear()
                        buydate.Clear()
                        buyprice.Clear()
                        buystat = 0
                        ' If the worker is still busy, RunWorkerAsync throws and the Catch reports
                        ' d(41). Disabling Start is what normally prevents a second run.
                        BackgroundWorker1.RunWorkerAsync()

                        With ToolStripStatusLabel1
                            If ToolStripProgressBar1.Visible Then
                                .Width = ((Me.ClientRectangle.Width - ToolStripProgressBar1.Width) / 2) + 50
                            Else
                                .Width = (Me.ClientRectangle.Width / 2) + 150
                            End If

                        End With
                        StartTrading = 1
                    Else
                        MsgBox(d(169))
                        StartTrading = 0

                    End If
                End If

            ElseIf scanMode = 2 Then

                ' Mode 2 repeats the mode 1 setup but leaves SignalEngine.cutoff and buystat
                ' unchanged.
                pstop = 0
                BackgroundWorker1.WorkerReportsProgress = True
                BackgroundWorker1.WorkerSupportsCancellation = True

                Start.Enabled = False
                Stopbutton.Enabled = True
                ToolStripProgressBar1.Visible = True
                ToolStripStatusLabel1.Text = d(154)
                ListBox2.Items.Clear()
                ListBox3.Items.Clear()

                buylist.Clear()
                selllist.Clear()
                buyname.Clear()
                sellname.Clear()
                buydate.Clear()
                buyprice.Clear()
                BackgroundWorker1.RunWorkerAsync()

                With ToolStripStatusLabel1
                    If ToolStripProgressBar1.Visible Then
                        .Width = ((Me.ClientRectangle.Width - ToolStripProgressBar1.Width) / 2) + 50
                    Else
                        .Width = (Me.ClientRectangle.Width / 2) + 150
                    End If
                End With
                StartTrading = 1

            End If
        Catch ex As Exception
            MsgBox(d(41))
        End Try


    End Function

    Private Sub OnShowSettingsClicked(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Forwards to ShowSettingsForm with the form itself as sender.
        ShowSettingsForm(Me, e)
    End Sub

    Private Sub ShowSettingsForm(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            SettingsForm.Show()
        Catch ex As Exception

        End Try


    End Sub


    ''' <summary>
    ''' Any exception escaping the scan is swallowed here, so the worker always completes normally.
    ''' </summary>
    Private Sub OnScanDoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs)
        Try
            RunBackgroundScan()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Progress events arrive on the UI thread. The bar takes the percentage directly, and the
    ''' status text is the number followed by d(195).
    ''' </summary>
    Private Sub OnScanProgressChanged(ByVal sender As System.Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs)
        Try
            ToolStripProgressBar1.Value = e.ProgressPercentage
            ToolStripStatusLabel1.Text = e.ProgressPercentage & d(195)
        Catch ex As Exception

        End Try
    End Sub


End Class
