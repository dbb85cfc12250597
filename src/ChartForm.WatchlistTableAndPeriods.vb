Imports System.Xml
Imports Microsoft.VisualBasic.CompilerServices

Partial Public Class ChartForm
    Inherits Form


    ''' <summary>
    ''' Fills DataGridView1 with one WatchlistEntry row per watch-list XML node, then pads it with
    ''' placeholder rows so the grid covers about one screen height at 22 pixels a row. Rows whose
    ''' history load returns 200 get computed fields; the others get placeholder text. Data rows are
    ''' coloured by total change (cell 10) and latest change (cell 9), and on success the grid is
    ''' left on top with tabletop 1 and layout 3.
    ''' </summary>
    Private Sub LoadWatchlistTable(ByVal j As Object, ByVal k As EventArgs)

        Try
            news = 0
            Timer1.Enabled = False
            Timer2.Enabled = False
            Timer3.Enabled = False
            Timer4.Enabled = False
            Timer5.Enabled = False

            Dim mydata As New System.Collections.Generic.List(Of WatchlistEntry)
            Dim i As Integer

            ' With no symbols the grid gets only placeholder rows, Int(height/22)+1 of them
            ' because the loop bound is inclusive: a 1080-pixel screen gives 49+1 = 50.
            If watchsymbol.Count = 0 Then

                XyChartNETCtl.BringToFront()
                DataGridView1.BringToFront()
                ToolStripProgressBar2.Value = 0
                ToolStripProgressBar2.Visible = False

                DataGridView1.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill

                For i = 0 To Int(Screen.PrimaryScreen.Bounds.Height / 22)

                    mydata.Add(New WatchlistEntry(StringDecoder.DecodeString("!"), StringDecoder.DecodeString("!"), StringDecoder.DecodeString("!"), StringDecoder.DecodeString("!"), StringDecoder.DecodeString("!"), StringDecoder.DecodeString("!"), StringDecoder.DecodeString("!"), StringDecoder.DecodeString("!"), StringDecoder.DecodeString("!"), StringDecoder.DecodeString("!"), StringDecoder.DecodeString("")))

                Next

                DataGridView1.DataSource = mydata
                filename = StringDecoder.DecodeString("")
                ' Drops the selection that the grid gives its current cell after binding.
                DataGridView1.CurrentCell.Selected = False
                tabletop = 1
                ApplyPanelLayout(3)
                MsgBox(StringDecoder.DecodeString(""))
                DataGridView1.Enabled = True

                Exit Sub

            End If

            If ToolStripProgressBar1.Visible = False Then
                ' With client width 800 and the progress bar hidden this gives CInt(800/2+150) =
                ' 550.
                ToolStripStatusLabel1.Width = CInt((Me.ClientRectangle.Width) / 2 + 150)
            Else
                ToolStripStatusLabel1.Width = CInt(((Me.ClientRectangle.Width - ToolStripProgressBar1.Width) / 2) + 50)
            End If

            XyChartNETCtl.Enabled = False

            ' The chart is brought forward first and then the grid, so the grid ends on top.
            XyChartNETCtl.BringToFront()
            DataGridView1.BringToFront()

            ToolStripStatusLabel2.Text = StringDecoder.DecodeString("")


            ToolStripProgressBar2.Minimum = 0
            ToolStripProgressBar2.Maximum = 100
            ToolStripProgressBar2.Value = 0

            ToolStripProgressBar2.Visible = True

            Dim loaded As Integer = 0

            ' With no resolver, Load does not fetch external DTDs or entities that the document
            ' references.
            _xmlDoc.XmlResolver = Nothing
            _xmlDoc.Load(StringDecoder.DecodeString(""))

            ' Same element tag as PlotWatchlistChart; each node becomes one row.
            Dim watchNodes As XmlNodeList = _xmlDoc.GetElementsByTagName(StringDecoder.DecodeString("\Ņɋ͍ю"))

            For Each watchNode As XmlNode In watchNodes

                ' Progress is rows done out of watchsymbol.Count before each node, so it reads 0
                ' at the first node.
                ToolStripProgressBar2.Value = CInt((loaded / watchsymbol.Count) * 100)
                Dim symbol As String = watchNode(StringDecoder.DecodeString("")).InnerText
                Dim stockName As String = watchNode(StringDecoder.DecodeString("jŢɯͤ")).InnerText
                ' Date parts are rebuilt as part 2, part 0, part 1, as in PlotWatchlistChart;
                ' fewer than three parts or a failed conversion gives today.
                Dim dateParts As String() = watchNode(StringDecoder.DecodeString("`Ţɶͤ")).InnerText.Split("/"c)
                Dim listingDate As Date
                Try
                    listingDate = dateParts(2) & StringDecoder.DecodeString(",") & dateParts(0) & StringDecoder.DecodeString(",") & dateParts(1)
                Catch ex As Exception
                    listingDate = Today.Year & StringDecoder.DecodeString(",") & Today.Month & StringDecoder.DecodeString(",") & Today.Day
                End Try

                Dim listingPrice As String = watchNode(StringDecoder.DecodeString("uŶɪ͡Ѥ")).InnerText
                ' Only a result of 200 fills the computed fields; 10 is passed through as given.
                Dim status As Object = PriceHistory.LoadRecentBars(symbol, 10)

                If status = 200 Then

                    Dim lastIndex As Object = PriceHistory.GetCount() - 1
                    Dim lastDate As Date = PriceHistory.GetDate(lastIndex)
                    Dim dayCount As Object
                    Try
                        ' Inclusive day count: a latest bar dated on listingDate gives 1, and a
                        ' failed subtraction also gives 1.
                        dayCount = lastDate.ToOADate() - listingDate.ToOADate() + 1
                    Catch ex As Exception
                        dayCount = 1
                    End Try
                    Dim lastClose As Object = PriceHistory.GetClose(lastIndex)
                    Dim prevOpen As Object = PriceHistory.GetPreviousOpen()
                    Dim high As Object = PriceHistory.GetHigh(lastIndex)
                    Dim low As Object = PriceHistory.GetLow(lastIndex)
                    Dim percentChange As Object = PriceHistory.GetPercentChange()
                    ' Total change calls, by late binding, the Math method named by the decoded
                    ' string with the ratio (lastClose - listingPrice)/listingPrice and 3, then
                    ' multiplies by 100. The decoded suffix appended next is stripped again before
                    ' colouring.
                    Dim totalChange As Object = NewLateBinding.LateGet(Nothing, GetType(Math), StringDecoder.DecodeString("Wūɶͬѥ"), New Object() {(lastClose - listingPrice) / listingPrice, 3}, Nothing, Nothing, Nothing) * 100

                    mydata.Add(New WatchlistEntry(symbol, stockName, listingDate, listingPrice, dayCount, prevOpen, lastClose, high, low, percentChange, totalChange & StringDecoder.DecodeString("$")))
                Else

                    ' Failed loads keep symbol, name, date and price but fill the computed fields
                    ' with placeholder text.
                    mydata.Add(New WatchlistEntry(symbol, stockName, listingDate, listingPrice, StringDecoder.DecodeString("Mĭɀ"), StringDecoder.DecodeString("Mĭɀ"), StringDecoder.DecodeString("Mĭɀ"), StringDecoder.DecodeString("Mĭɀ"), StringDecoder.DecodeString("Mĭɀ"), StringDecoder.DecodeString("2Ĥ"), StringDecoder.DecodeString("2Ĥ")))

                End If

                loaded += 1

            Next

            DataGridView1.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill


            ' When the rows fit in the screen height, Int((height - loaded*22)/22)+1 blank rows
            ' are added, so 1080 with 10 loaded gives 39+1 = 40; otherwise a fixed 16 are added (0
            ' To 15).
            If (loaded * 22) <= Screen.PrimaryScreen.Bounds.Height Then
                Dim blankRows As Integer = Int((Screen.PrimaryScreen.Bounds.Height - (loaded * 22)) / 22)
                For i = 0 To blankRows
                    mydata.Add(New WatchlistEntry(StringDecoder.DecodeString("!"), StringDecoder.DecodeString("!"), StringDecoder.DecodeString("!"), StringDecoder.DecodeString("!"), StringDecoder.DecodeString("!"), StringDecoder.DecodeString("!"), StringDecoder.DecodeString("!"), StringDecoder.DecodeString("!"), StringDecoder.DecodeString("!"), StringDecoder.DecodeString("!"), StringDecoder.DecodeString("")))
                Next
            Else
                Dim blankRows As Integer = 15
                For i = 0 To blankRows
                    mydata.Add(New WatchlistEntry(StringDecoder.DecodeString("!"), StringDecoder.DecodeString("!"), StringDecoder.DecodeString("!"), StringDecoder.DecodeString("!"), StringDecoder.DecodeString("!"), StringDecoder.DecodeString("!"), StringDecoder.DecodeString("!"), StringDecoder.DecodeString("!"), StringDecoder.DecodeString("!"), StringDecoder.DecodeString("!"), StringDecoder.DecodeString("")))
                Next
            End If

            DataGridView1.DataSource = mydata
            DataGridView1.CurrentCell.Selected = False
            ' Only columns 2 and 3 stay editable; every other column is read-only.
            DataGridView1.Columns(0).ReadOnly = True
            DataGridView1.Columns(1).ReadOnly = True
            DataGridView1.Columns(2).ReadOnly = False
            DataGridView1.Columns(3).ReadOnly = False
            DataGridView1.Columns(4).ReadOnly = True
            DataGridView1.Columns(5).ReadOnly = True
            DataGridView1.Columns(6).ReadOnly = True
            DataGridView1.Columns(7).ReadOnly = True
            DataGridView1.Columns(8).ReadOnly = True
            DataGridView1.Columns(9).ReadOnly = True
            DataGridView1.Columns(10).ReadOnly = True
            ' Pins columns 7 to 10 to display positions equal to their indexes.
            DataGridView1.Columns(7).DisplayIndex = 7
            DataGridView1.Columns(8).DisplayIndex = 8
            DataGridView1.Columns(9).DisplayIndex = 9
            DataGridView1.Columns(10).DisplayIndex = 10

            ' Only the first loaded rows hold node data, so padding rows are never coloured.
            For i = 0 To loaded - 1

                Dim totalChangeText As String = DataGridView1.Rows(i).Cells(10).Value

                Try

                    ' Cell 10 without its suffix picks the row colour. Between -5 and 0 (both
                    ' excluded) is pale yellow, -5 or below is pale red, and 0 or above is pale
                    ' green: -3 is yellow, -5 red and 2 green. Text that does not convert to a
                    ' number throws, and the row keeps its default colour.
                    If totalChangeText.Replace(StringDecoder.DecodeString("$"), StringDecoder.DecodeString("")) < 0 And totalChangeText.Replace(StringDecoder.DecodeString("$"), StringDecoder.DecodeString("")) > -5 Then

                        DataGridView1.Rows(i).DefaultCellStyle.BackColor = Color.FromArgb(255, 255, 225)

                    ElseIf totalChangeText.Replace(StringDecoder.DecodeString("$"), StringDecoder.DecodeString("")) <= -5 Then

                        DataGridView1.Rows(i).DefaultCellStyle.BackColor = Color.FromArgb(255, 215, 215)

                    ElseIf totalChangeText.Replace(StringDecoder.DecodeString("$"), StringDecoder.DecodeString("")) >= 0 Then

                        DataGridView1.Rows(i).DefaultCellStyle.BackColor = Color.FromArgb(230, 255, 230)

                    End If

                Catch ex As Exception

                End Try

            Next

            For i = 0 To loaded - 1

                ' Cell 9 alone turns light blue at 0 or above and pale red below 0; non-numeric
                ' text leaves it unchanged.
                Dim latestChangeText As String = DataGridView1.Rows(i).Cells(9).Value

                Try
                    If latestChangeText.Replace(StringDecoder.DecodeString("$"), StringDecoder.DecodeString("")) >= 0 Then
                        DataGridView1.Rows(i).Cells(9).Style.BackColor = Color.LightBlue
                    ElseIf latestChangeText.Replace(StringDecoder.DecodeString("$"), StringDecoder.DecodeString("")) < 0 Then
                        DataGridView1.Rows(i).Cells(9).Style.BackColor = Color.FromArgb(255, 215, 215)
                    End If
                Catch ex As Exception

                End Try

            Next

            ' filename is the value RunScheduledRefresh compares to choose which table to reload.
            filename = StringDecoder.DecodeString("")

            ' Enabled on success; PlotWatchlistChart's error path disables it again.
            ContextMenuStrip2.Items(6).Enabled = True

            Timer3.Enabled = False


            XyChartNETCtl.Enabled = True

            Timer1.Enabled = False
            Timer2.Enabled = False
            Timer4.Enabled = False
            Timer5.Enabled = False

            ClearListSelections()
            ' Both the success and failure paths set tabletop 1 and layout 3.
            tabletop = 1
            ApplyPanelLayout(3)
            Label1.Visible = False
            Label2.Visible = False
            DataGridView1.Enabled = True

            ToolStripProgressBar2.Value = 100
            ToolStripProgressBar2.Visible = False
            ToolStripStatusLabel2.Text = StringDecoder.DecodeString("") & Now().ToLocalTime

        Catch ex As Exception

            ' On failure the grid still moves to layout 3 but is disabled. If the failure came
            ' before binding, the grid keeps its previous DataSource.
            Timer3.Enabled = False

            tabletop = 1
            ApplyPanelLayout(3)
            MsgBox(StringDecoder.DecodeString(""))
            ToolStripProgressBar2.Value = 100
            ToolStripProgressBar2.Visible = False
            DataGridView1.Enabled = False

        End Try

    End Sub

    ''' <summary>
    ''' Disables the grid before reloading; LoadWatchlistTable re-enables it on success and leaves
    ''' it disabled on failure, and exceptions stop here.
    ''' </summary>
    Private Sub OnWatchlistButtonClick(ByVal j As Object, ByVal k As EventArgs)
        Try
            DataGridView1.Enabled = False
            LoadWatchlistTable(Me, k)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Stops timers 1, 2, 4 and 5, leaving Timer3 as it is. Before local hour 17 it reloads a table
    ''' chosen by comparing filename, which LoadWatchlistTable sets on completion, testing
    ''' portfolio, then watch list, then buy list; the first matching branch wins.
    ''' </summary>
    Private Sub RunScheduledRefresh(ByVal j As Object, ByVal k As EventArgs)
        Try
            Timer1.Enabled = False
            Timer2.Enabled = False
            Timer4.Enabled = False
            Timer5.Enabled = False
            If filename = StringDecoder.DecodeString("") And Now().Hour < 17 Then
                LoadPortfolioTable(Me, k)
            ElseIf filename = StringDecoder.DecodeString("") And Now().Hour < 17 Then
                LoadWatchlistTable(Me, k)
            ElseIf filename = StringDecoder.DecodeString("") And Now().Hour < 17 Then
                LoadBuylistTable(Me, k)
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Does nothing while intra is above zero; otherwise disables the chart and hands over to
    ''' OnIntradayScroll.
    ''' </summary>
    Private Sub UpdateChartState(ByVal j As Object, ByVal k As EventArgs)
        If intra > 0 Then
            Exit Sub
        End If
        XyChartNETCtl.Enabled = False
        OnIntradayScroll(Me, k)
    End Sub

    Private Sub HandleChartTick(ByVal j As Object, ByVal k As EventArgs)
        Call UpdateChartState(Me, k)
    End Sub

    ''' <summary>
    ''' Each period handler differs only in the count given to BuildDailyChart: 21 here, then 63,
    ''' 125, 250 and 500. With intra above zero it first reloads currentsymbol through
    ''' LoadSymbolChart and leaves the chart disabled. Otherwise it rebuilds from nplot, re-enables
    ''' the chart and positions the scroll bar.
    ''' </summary>
    Private Sub PlotOneMonth(ByVal j As Object, ByVal k As EventArgs)
        Try


            If intra > 0 Then
                XyChartNETCtl.Enabled = False
                LoadSymbolChart(currentsymbol, currentname)
                BuildDailyChart(nplot, 21)
            Else
                XyChartNETCtl.Enabled = False
                BuildDailyChart(nplot, 21)

                XyChartNETCtl.Enabled = True

                ' The position is 100 - _dayCount/5 converted to Integer, so _dayCount 250 gives
                ' 50 and 63 gives 87 (from 87.4). A result outside the scroll bar's range throws,
                ' and the empty Catch skips the Focus call.
                HScrollBar1.Value = (100 - (_dayCount / 5))
                XyChartNETCtl.Focus()
            End If

        Catch ex As Exception
        End Try
    End Sub

    Private Sub PlotThreeMonths(ByVal j As Object, ByVal k As EventArgs)
        Try


            If intra > 0 Then
                XyChartNETCtl.Enabled = False
                LoadSymbolChart(currentsymbol, currentname)
                BuildDailyChart(nplot, 63)
            Else
                XyChartNETCtl.Enabled = False
                BuildDailyChart(nplot, 63)

                XyChartNETCtl.Enabled = True

                HScrollBar1.Value = (100 - (_dayCount / 5))
                XyChartNETCtl.Focus()
            End If

        Catch ex As Exception
        End Try
    End Sub


    Private Sub PlotSixMonths(ByVal j As Object, ByVal k As EventArgs)
        Try

            If intra > 0 Then
                XyChartNETCtl.Enabled = False
                LoadSymbolChart(currentsymbol, currentname)
                BuildDailyChart(nplot, 125)
            Else
                XyChartNETCtl.Enabled = False
                BuildDailyChart(nplot, 125)

                XyChartNETCtl.Enabled = True

                HScrollBar1.Value = (100 - (_dayCount / 5))
                XyChartNETCtl.Focus()
            End If

        Catch ex As Exception
        End Try
    End Sub


    Private Sub PlotOneYear(ByVal j As Object, ByVal k As EventArgs)
        Try

            If intra > 0 Then
                XyChartNETCtl.Enabled = False

                LoadSymbolChart(currentsymbol, currentname)
                BuildDailyChart(nplot, 250)
            Else
                XyChartNETCtl.Enabled = False
                BuildDailyChart(nplot, 250)

                XyChartNETCtl.Enabled = True

                HScrollBar1.Value = (100 - (_dayCount / 5))
                XyChartNETCtl.Focus()
            End If

        Catch ex As Exception
        End Try
    End Sub

    Private Sub PlotTwoYears(ByVal j As Object, ByVal k As EventArgs)
        Try
            If intra > 0 Then
                XyChartNETCtl.Enabled = False
                LoadSymbolChart(currentsymbol, currentname)
                BuildDailyChart(nplot, 500)
            Else
                XyChartNETCtl.Enabled = False
                BuildDailyChart(nplot, 500)

                XyChartNETCtl.Enabled = True

                ' The two-year view always scrolls to 0 instead of deriving the position from
                ' _dayCount.
                HScrollBar1.Value = 0
                XyChartNETCtl.Focus()
            End If

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Clears the selections of ListBox1 to 3 and 5 to 7. It is declared as a Function with no
    ''' return value, so callers get Nothing, and errors are dropped.
    ''' </summary>
    Public Function ClearListSelections()
        Try
            ListBox1.ClearSelected()
            ListBox2.ClearSelected()
            ListBox3.ClearSelected()

            ListBox5.ClearSelected()
            ListBox6.ClearSelected()
            ListBox7.ClearSelected()
        Catch ex As Exception

        End Try
    End Function

End Class
