Imports System.Xml

Partial Public Class ChartForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Charts every instrument listed in LicAndSettings.xml as a two-point line, from the origin to
    ''' (days since listing, percent change), using bars fetched through
    ''' PriceHistory.LoadRecentBars. The file is read twice. The first pass collects names to size
    ''' and label the profiles, and the second pass fills DataArray, so profile n always matches the
    ''' nth INSTR node. The other members are menu handlers: they forward to table loaders and chart
    ''' builders, and the indicator handlers choose BuildIntradayChart or BuildIndicatorChart by
    ''' intra. ApplyPanelLayout sets toolbar state per mode, and FindInExchangeFile looks a symbol
    ''' up in the exchange file and selects it in ListBox1 or opens SearchForm.
    ''' </summary>
    Private Sub PlotInstrumentsChart(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim samplesPerProfile As Integer
        Dim found As Integer = 0
        Dim listingDate As Date = DateTime.Today, instrumentNames As New ArrayList
        instrumentNames.Clear()

        samplesPerProfile = 2
        Try
            _xmlDoc.Load("LicAndSettings.xml")
            ' An INSTR node without a NAME child makes InnerText fail on Nothing, which ends in
            ' the outer Catch block.
            Dim nameNodes As XmlNodeList = _xmlDoc.GetElementsByTagName("INSTR")
            Dim nameNode As XmlNode

            For Each nameNode In nameNodes
                instrumentNames.Add(nameNode("NAME").InnerText)
                found = 1
            Next
            ' found is only set inside the loop, so a file with no INSTR nodes stops here before
            ' any timer or chart change.
            If found = 0 Then
                MsgBox("There are no instruments to export data from.", MsgBoxStyle.Information)
                Exit Sub
            End If
            news = 0
            Timer1.Enabled = False
            Timer2.Enabled = False
            Timer3.Enabled = False
            Timer4.Enabled = False
            Timer5.Enabled = False
            Label3.Visible = False
            XyChartNETCtl.Enabled = False

            With Me.ToolStripStatusLabel1
                ' Visible = 0 is true when the bar is hidden. A client width of 1000 and a bar
                ' width of 100 give (1000 + 300) / 2 - 100 + 50 = 600; otherwise 1000 / 2 + 150 =
                ' 650.
                If ToolStripProgressBar1.Visible = 0 Then
                    .Width = (Me.ClientRectangle.Width + 300) / 2 - ToolStripProgressBar1.Width + 50
                Else
                    .Width = Me.ClientRectangle.Width / 2 + 150
                End If

            End With
            Dim profileIndex As Integer
            With XyChartNETCtl
                .NumProfiles = instrumentNames.Count
                .NumXScales = 1
                .NumYScales = 1
                .YStacking = False
                .Title.Label = "" & ArrayList1.Item(5)

                .XAxis(0).Scale.Label = "" & ArrayList1.Item(6)
                .XAxis(0).Scale.FormatStyle = XYChartNet.XYChartNETCtl.FormatStyles.dateTime4
                .XAxis(0).Scale.ScaleMode = XYChartNet.XYChartNETCtl.ScaleModes.Date_ScaleMode

                .YAxis(0).Scale.ScaleMode = XYChartNet.XYChartNETCtl.ScaleModes.Automatic
                .YAxis(0).Scale.LabelVertical = "" & ArrayList1.Item(7)

                For profileIndex = 0 To instrumentNames.Count - 1 Step 1
                    .Profile(profileIndex).NumSamples = samplesPerProfile
                Next

                For profileIndex = 0 To instrumentNames.Count - 1 Step 1
                    .Profile(profileIndex).Label = instrumentNames.Item(profileIndex)
                Next

                For profileIndex = 0 To instrumentNames.Count - 1 Step 1
                    .Profile(profileIndex).LineWidth = XYChartNet.XYChartNETCtl.WidthOptions.Thin3
                Next

                Dim i = 0
                Dim random As New Random
                Dim LineColors() As Object = {"red", "purple", "brown", "black", "skyblue", "lightgreen", "mediumvioletred", "orangered", "yellow", "plum", "green", "sienna", "gold", "beige", "magenta", "olive", "ForestGreen", "SlateBlue", "steelblue", "ivory", "bisque", "khaki", "coral", "lavender", "crimson", "maroon", "goldenrod"}

                ' The colour rule is the same as in BuildTradebookChart: the first 27 profiles
                ' take named colours and later ones take random opaque colours.
                For i = 0 To instrumentNames.Count - 1 Step 1
                    If i < 27 Then
                        .Profile(i).LineColor = Color.FromName(LineColors(i))
                    Else
                        .Profile(i).LineColor = Color.FromArgb(255, random.Next(0, 255), random.Next(0, 255), random.Next(0, 255))
                    End If
                Next i

                Erase DataArray
                ' This gives rows 0 to 2 and two columns per instrument, of which rows 0 and 1 are
                ' filled. For 4 instruments that is columns 0 to 7.
                ReDim DataArray(0 To .Profile(0).NumSamples, 0 To 2 * .NumProfiles - 1)
            End With

            ToolStripStatusLabel2.Text = ""
            ToolStripProgressBar2.Minimum = 0
            ToolStripProgressBar2.Maximum = 100
            ToolStripProgressBar2.Value = 0
            ToolStripProgressBar2.Visible = 1

            Dim column As Integer = 0, loaded As Integer = 0
            _xmlDoc.Load("LicAndSettings.xml")
            Dim instrumentNodes As XmlNodeList = _xmlDoc.GetElementsByTagName("INSTR")
            Dim instrument As XmlNode
            Dim daysHeld, BA, ctrl, listingPrice, listingDateText, barCount
            For Each instrument In instrumentNodes

                ' Progress is set before each instrument loads. Four instruments give 0, 25, 50
                ' and 75, and the bar is set to 100 after the loop.
                ToolStripProgressBar2.Value = (loaded / instrumentNames.Count) * 100
                ' BA starts as the PAR text passed to LoadRecentBars. On the success path it is
                ' replaced by PriceHistory.GetPreviousOpen().
                BA = instrument("PAR").InnerText
                listingDateText = instrument("CMENT").InnerText
                ctrl = instrument("PNAM").InnerText
                listingPrice = instrument("COL").InnerText
                ' CMENT text a/b/c is rebuilt as "c,a,b". Text that will not convert falls back to
                ' today's date instead of failing the instrument.
                Dim dateParts As String() = listingDateText.Split("/")
                Try
                    listingDate = CDate(dateParts(2) & "," & dateParts(0) & "," & dateParts(1))
                Catch ex As Exception
                    listingDate = CDate(Date.Today.Year & "," & Date.Today.Month & "," & Date.Today.Day)
                End Try
                ' The UNI text is overwritten on the success path and is not plotted on the other
                ' paths.
                daysHeld = instrument("UNI").InnerText

                ' Row 0 of each pair is the origin for that instrument's line.
                DataArray(0, column) = 0
                DataArray(0, column + 1) = 0
                ' Only a result of 200 leads to real values. Any other result plots the point (1,
                ' 0).
                Select Case PriceHistory.LoadRecentBars(BA, 10)
                    Case 200
                        barCount = PriceHistory.GetCount()
                        Try
                            ' The gap is absolute and counts both ends, so a listing date 10 days
                            ' from the last bar gives 11 in either direction.
                            daysHeld = Math.Abs((CDate(PriceHistory.GetDate(barCount - 1))).ToOADate - listingDate.ToOADate) + 1
                            Dim lastClose = PriceHistory.GetClose(barCount - 1)
                            BA = PriceHistory.GetPreviousOpen()
                            Dim percentChange
                            ' With 1 day held, the change is measured from the previous open;
                            ' otherwise it is measured from the COL price. The ratio is rounded to
                            ' 3 places before scaling, so a last close of 110 against 100 gives
                            ' 0.1, then 10.
                            If daysHeld = 1 Then
                                percentChange = Math.Round(((lastClose - BA) / BA), 3) * 100
                            Else
                                percentChange = Math.Round(((lastClose - listingPrice) / listingPrice), 3) * 100
                            End If
                            DataArray(1, column) = daysHeld
                            DataArray(1, column + 1) = percentChange

                        Catch ex As Exception
                            ' Any failure while reading the bars plots the point (1, 0) for this
                            ' instrument, and the loop goes on.
                            daysHeld = 1
                            DataArray(1, column) = 1
                            DataArray(1, column + 1) = 0
                        End Try
                    Case Else
                        DataArray(1, column) = 1
                        DataArray(1, column + 1) = 0
                End Select
                ' Each instrument moves two columns to the right, to its own x/y pair.
                column = column + 2
                loaded = loaded + 1
            Next
            ClearListSelections()
            ContextMenuStrip1.Items(0).Enabled = False
            ContextMenuStrip1.Items(1).Enabled = False
            ContextMenuStrip1.Items(2).Enabled = False
            ContextMenuStrip1.Items(3).Enabled = False
            ContextMenuStrip1.Items(5).Enabled = False
            ContextMenuStrip1.Items(6).Enabled = False

            XyChartNETCtl.Enabled = True

            ToolStripProgressBar2.Value = 100
            ToolStripProgressBar2.Visible = 0

            ' The status label shows the local time at which the chart was finished.
            ToolStripStatusLabel2.Text = "" & Now.ToLocalTime
            XyChartNETCtl.ChartData = DataArray
            XyChartNETCtl.Refresh()

            Label1.Visible = False
            Label2.Visible = False
            Label4.Visible = False
            FlowLayoutPanel1.Visible = False
            FlowLayoutPanel2.Visible = False

            XyChartNETCtl.BringToFront()
            tabletop = 0
            ApplyPanelLayout(1)

            ' The timers are stopped a second time after the chart is displayed.
            Timer1.Enabled = False
            Timer2.Enabled = False
            Timer3.Enabled = False
            Timer4.Enabled = False
            Timer5.Enabled = False

        Catch ex As Exception
            ' On failure the progress bar is hidden and the chart is enabled again. Item 6 of
            ' ContextMenuStrip2 is disabled, as in BuildTradebookChart.
            MsgBox("Error, failed to export data!", MsgBoxStyle.Exclamation)
            XyChartNETCtl.Enabled = True
            ToolStripProgressBar2.Value = 100
            ToolStripProgressBar2.Visible = 0
            ContextMenuStrip2.Items(6).Enabled = False
        End Try

    End Sub

    ''' <summary>
    ''' Each forwarding handler passes the form itself as the sender.
    ''' </summary>
    Private Sub OnDetailsViewClick(ByVal sender As System.Object, ByVal e As System.EventArgs)

        OpenDetailsView(Me, e)

    End Sub

    Private Sub OnPortfolioTableClick(ByVal sender As System.Object, ByVal e As System.EventArgs)

        LoadPortfolioTable(Me, e)

    End Sub

    Private Sub OnSummaryViewClick(ByVal sender As System.Object, ByVal e As System.EventArgs)

        OpenSummaryView(Me, e)

    End Sub

    Private Sub DisableGridAndReload(ByVal sender As System.Object, ByVal e As System.EventArgs)

        ' The grid stays disabled when control passes to LoadBuylistTable.
        DataGridView1.Enabled = False
        LoadBuylistTable(Me, e)

    End Sub

    Private Sub OnListViewClick(ByVal sender As System.Object, ByVal e As System.EventArgs)

        OpenListView(Me, e)

    End Sub

    Private Sub OnNotesViewClick(ByVal sender As System.Object, ByVal e As System.EventArgs)

        OpenNotesView(Me, e)

    End Sub

    Private Sub OnOptionsViewClick(ByVal sender As System.Object, ByVal e As System.EventArgs)

        OpenOptionsView(Me, e)

    End Sub

    Private Sub OnWatchlistTableClick(ByVal sender As System.Object, ByVal e As System.EventArgs)

        LoadWatchlistTable(Me, e)

    End Sub

    Private Sub OnWatchlistGraphClick(ByVal sender As System.Object, ByVal e As System.EventArgs)

        PlotWatchlistChart(Me, e)

    End Sub

    Private Sub OnTradebookTableClick(ByVal sender As System.Object, ByVal e As System.EventArgs)

        LoadTradebookTable(Me, e)

    End Sub

    Private Sub OnTradebookGraphClick(ByVal sender As System.Object, ByVal e As System.EventArgs)

        BuildTradebookChart(Me, e)

    End Sub

    Private Sub OnBuylistTableClick(ByVal sender As System.Object, ByVal e As System.EventArgs)

        LoadBuylistTable(Me, e)

    End Sub

    Private Sub OnBuylistGraphClick(ByVal sender As System.Object, ByVal e As System.EventArgs)

        ' The buylist graph is the instruments chart built by PlotInstrumentsChart.
        PlotInstrumentsChart(Me, e)

    End Sub

    Private Sub PlotOneMonthAndSetZoom(ByVal sender As System.Object, ByVal e As System.EventArgs)

        PlotOneMonth(Me, e)
        ' The scroll position is derived from _dayCount after plotting. For example, 250 days
        ' gives 100 - 50 = 50, and the Double result is rounded when assigned.
        HScrollBar1.Value = 100 - _dayCount / 5

    End Sub

    Private Sub PlotThreeMonthsAndSetZoom(ByVal sender As System.Object, ByVal e As System.EventArgs)

        PlotThreeMonths(Me, e)
        HScrollBar1.Value = 100 - _dayCount / 5

    End Sub

    Private Sub PlotSixMonthsAndSetZoom(ByVal sender As System.Object, ByVal e As System.EventArgs)

        PlotSixMonths(Me, e)
        HScrollBar1.Value = 100 - _dayCount / 5

    End Sub

    Private Sub PlotOneYearAndSetZoom(ByVal sender As System.Object, ByVal e As System.EventArgs)

        PlotOneYear(Me, e)
        HScrollBar1.Value = 100 - _dayCount / 5

    End Sub

    Private Sub PlotTwoYearsAndSetZoom(ByVal sender As System.Object, ByVal e As System.EventArgs)

        PlotTwoYears(Me, e)
        ' The two-year view always scrolls to position 0 instead of deriving a position from
        ' _dayCount.
        HScrollBar1.Value = 0

    End Sub

    Private Sub ShowFranklinOscillator(ByVal sender As System.Object, ByVal e As System.EventArgs)

        ' When intra is 1 the indicator number goes to the intraday builder with nodintra;
        ' otherwise BuildIndicatorChart, which resets intra to 0, draws it. Each Show… handler
        ' differs only in the number it passes, from 2 to 9.
        If intra = 1 Then
            BuildIntradayChart(2, nodintra, 1, 0)
        Else
            BuildIndicatorChart(2)
        End If

    End Sub

    Private Sub ShowStochastic(ByVal sender As System.Object, ByVal e As System.EventArgs)

        If intra = 1 Then
            BuildIntradayChart(3, nodintra, 1, 0)
        Else
            BuildIndicatorChart(3)
        End If

    End Sub

    Private Sub ShowRelativeStrengthIndex(ByVal sender As System.Object, ByVal e As System.EventArgs)

        If intra = 1 Then
            BuildIntradayChart(4, nodintra, 1, 0)
        Else
            BuildIndicatorChart(4)
        End If

    End Sub

    Private Sub ShowAroonOscillator(ByVal sender As System.Object, ByVal e As System.EventArgs)

        If intra = 1 Then
            BuildIntradayChart(5, nodintra, 1, 0)
        Else
            BuildIndicatorChart(5)
        End If

    End Sub

    Private Sub ShowMacd(ByVal sender As System.Object, ByVal e As System.EventArgs)

        If intra = 1 Then
            BuildIntradayChart(6, nodintra, 1, 0)
        Else
            BuildIndicatorChart(6)
        End If

    End Sub

    Private Sub ShowMoneyFlowIndex(ByVal sender As System.Object, ByVal e As System.EventArgs)

        If intra = 1 Then
            BuildIntradayChart(7, nodintra, 1, 0)
        Else
            BuildIndicatorChart(7)
        End If

    End Sub

    Private Sub ShowPriceRateOfChange(ByVal sender As System.Object, ByVal e As System.EventArgs)

        If intra = 1 Then
            BuildIntradayChart(8, nodintra, 1, 0)
        Else
            BuildIndicatorChart(8)
        End If

    End Sub

    Private Sub ShowChaikinMoneyFlow(ByVal sender As System.Object, ByVal e As System.EventArgs)

        If intra = 1 Then
            BuildIntradayChart(9, nodintra, 1, 0)
        Else
            BuildIndicatorChart(9)
        End If

    End Sub

    ''' <summary>
    ''' Sets the toolbar state per mode. Modes 1 and 3 disable four buttons and both drop-downs, and
    ''' mode 2 enables them; mode 3 also disables the chart and DataGridView2. Panel1 always ends
    ''' 230 pixels right of ListBox1. Exceptions are swallowed, and the function never sets a
    ''' result.
    ''' </summary>
    Public Function ApplyPanelLayout(ByVal ModeNumber As Integer)

        Try
            ToolStrip2.BackColor = Color.FromArgb(211, 211, 211)
            Panel1.BackColor = Color.FromArgb(211, 211, 211)

            Select Case ModeNumber

                Case 1
                    ToolStripButton10.Enabled = False
                    ToolStripButton12.Enabled = False
                    ToolStripButton15.Enabled = False
                    ToolStripButton14.Enabled = False

                    ToolStripDropDownButton1.Enabled = False
                    ToolStripDropDownButton2.Enabled = False

                    Panel1.Left = ListBox1.Left + ListBox1.Width + 230
                    Panel1.BringToFront()
                Case 2
                    ToolStripButton10.Enabled = True
                    ToolStripButton12.Enabled = True
                    ToolStripButton15.Enabled = True
                    ToolStripButton14.Enabled = True

                    ToolStripDropDownButton1.Enabled = True
                    ToolStripDropDownButton2.Enabled = True
                    Panel1.Left = ListBox1.Left + ListBox1.Width + 230
                    Panel1.BringToFront()
                Case 3
                    ToolStripButton10.Enabled = False
                    ToolStripButton12.Enabled = False
                    ToolStripButton15.Enabled = False
                    ToolStripButton14.Enabled = False

                    ToolStripDropDownButton1.Enabled = False
                    ToolStripDropDownButton2.Enabled = False
                    Panel1.Left = ListBox1.Left + ListBox1.Width + 230
                    XyChartNETCtl.Enabled = False
                    DataGridView2.Enabled = False
                    Panel1.BringToFront()
            End Select


            ' This runs for every mode, including values outside 1 to 3. With a client width of
            ' 1200, Panel1.Left at 400 and ListBox5 200 wide, Panel1 gets 1200 - 400 - 10 - 200 -
            ' 15 = 575.
            Panel1.Width = Me.ClientRectangle.Width - Panel1.Left - 10 - ListBox5.Width - 15

        Catch ex As Exception

        End Try

    End Function

    ''' <summary>
    ''' Reads the exchange file line by line through file number 1 and compares the search text with
    ''' the second comma-separated field, case-sensitively. The zero-based line number of the first
    ''' match becomes ListBox1's index, so the two line up only when ListBox1 lists the file's lines
    ''' in the same order.
    ''' </summary>
    Private Sub FindInExchangeFile(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim foundIndex As Object = Nothing
        Dim fields As String(), lineIndex As Integer = 0, found As Integer = 0

        Try

            FileOpen(1, exchange, OpenMode.Input)
            Do Until EOF(1) = True

                ' A line with no comma has no fields(1), so the comparison throws and the Catch
                ' block closes the file without opening the search form.
                fields = LineInput(1).Split(Chr(44))

                If String.Equals(ToolStripTextBox1.Text, fields(1)) = True Then
                    foundIndex = lineIndex
                    found = 1
                    Exit Do
                End If

                lineIndex = lineIndex + 1
            Loop

            FileClose(1)

            If found = 1 Then
                ToolStripTextBox1.Text = ""
                ListBox1.SelectedIndex = foundIndex
            Else
                ' With no match, the text and the selected exchange are handed to SearchForm,
                ' which is then shown.
                SearchForm.TextBox1.Text = ToolStripTextBox1.Text
                SearchForm.exch = ComboBox1.SelectedItem
                SearchForm.Show()
                SearchForm.BringToFront()
            End If
        Catch ex As Exception
            ' The file is closed on failure, so file number 1 is free for the next search.
            FileClose(1)
        End Try

    End Sub

    Private Sub ClearSearchBox(ByVal sender As System.Object, ByVal e As System.EventArgs)

        ToolStripTextBox1.ForeColor = Color.Black
        ToolStripTextBox1.Text = Nothing

    End Sub

    Private Sub OnSearchKeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs)

        ' Only the Enter key starts a search; every other key is ignored here.
        If e.KeyCode = Keys.Enter Then

            FindInExchangeFile(Me, e)

        End If
    End Sub

    Private Sub ViewWatchlistTable(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Try

            ' Each View… handler clears the list selections first, then loads its table, and
            ' silently ignores any exception.
            ClearListSelections()
            LoadWatchlistTable(Me, e)

        Catch ex As Exception

        End Try

    End Sub

    Private Sub ViewPortfolioTable(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Try

            ClearListSelections()
            LoadPortfolioTable(Me, e)

        Catch ex As Exception

        End Try

    End Sub

    Private Sub ViewTradebookTable(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Try

            ClearListSelections()
            LoadTradebookTable(Me, e)

        Catch ex As Exception

        End Try

    End Sub

    Private Sub ViewNewsChannels(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Try

            ClearListSelections()
            LoadChannels(Me, e)

        Catch ex As Exception

        End Try

    End Sub

End Class
