Imports System.Xml
Partial Public Class ChartForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds the watchlist grid from the XML grid file. It adds one row per element, filled with
    ''' the latest bars for that symbol, then placeholder rows to fill the screen. It then colours
    ''' rows by change. All five timers are off when it finishes.
    ''' </summary>
    Private Sub LoadBuylistTable(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim dayCount
        Dim gridRows As New List(Of WatchlistEntry)
        Dim symbols As New Collections.ArrayList
        Dim names As New Collections.ArrayList
        Dim dates As New Collections.ArrayList
        Dim prices As New Collections.ArrayList

        symbols.Clear()
        names.Clear()
        dates.Clear()
        prices.Clear()

        Try
            ' Timers are stopped before the grid is rebuilt. None of them is switched back on in
            ' this method.
            Timer1.Enabled = False
            Timer2.Enabled = False
            Timer3.Enabled = False
            Timer4.Enabled = False
            Timer5.Enabled = False

            ' This first pass over the file only counts the entries. symbols.Count decides the
            ' empty case and is the divisor for the progress bar.
            _xmlDoc.Load(My.Settings.gridfile)
            Dim xnList2 As XmlNodeList = _xmlDoc.GetElementsByTagName(My.Settings.kjgrid)
            Dim xe2 As XmlNode
            For Each xe2 In xnList2
                symbols.Add(xe2.Item(My.Settings.gridsymbol).InnerText)
                names.Add(xe2.Item(My.Settings.gridsdate).InnerText)
                dates.Add(xe2.Item(My.Settings.gridedate).InnerText)
                prices.Add(xe2.Item(My.Settings.gridstatus).InnerText)
            Next
            news = 0

            ' With no entries, the grid is filled with "!" placeholder rows, a message is shown,
            ' and the method returns early.
            If symbols.Count = 0 Then

                XyChartNETCtl.BringToFront()
                DataGridView1.BringToFront()

                ToolStripProgressBar2.Value = 0
                ToolStripProgressBar2.Visible = False

                DataGridView1.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
                ' Rows are treated as 22 pixels high. A 1080-pixel screen gives Int(1080 / 22) =
                ' 49, and the loop adds 50 rows.
                Dim emptyRows = Int(Screen.PrimaryScreen.Bounds.Height / 22)
                Dim emptyRow As Integer = 0

                While emptyRow < emptyRows + 1
                    gridRows.Add(New WatchlistEntry("!", "!", "!", "!", "!", "!", "!", "!", "!", "!", ""))
                    emptyRow += 1
                End While

                DataGridView1.DataSource = gridRows

                filename = ""
                DataGridView1.CurrentCell.Selected = False
                tabletop = 1
                Call ApplyPanelLayout(3)

                MsgBox(My.Settings.hollllk, MsgBoxStyle.OkOnly)
                DataGridView1.Enabled = True
                Return
            End If

            Dim lasttext As ToolStripStatusLabel = ToolStripStatusLabel1

            ' Widens the first status label to roughly half the client width, leaving room for the
            ' progress bar when it is shown.
            If ToolStripProgressBar1.Visible = True Then
                lasttext.Width = ((Me.ClientRectangle.Width - ToolStripProgressBar1.Width) / 2) + 50
            Else
                lasttext.Width = (Me.ClientRectangle.Width / 2) + 150
            End If

            lasttext = Nothing

            ToolStripStatusLabel2.Text = ""

            ToolStripProgressBar2.Minimum = 0
            ToolStripProgressBar2.Maximum = 100

            ToolStripProgressBar2.Value = 0
            ToolStripProgressBar2.Visible = True

            XyChartNETCtl.Enabled = False

            XyChartNETCtl.BringToFront()
            DataGridView1.BringToFront()

            Dim loaded As Integer = 0

            ' The file is loaded again and walked in the same order, so loaded counts rows in step
            ' with symbols.
            _xmlDoc.Load(My.Settings.gridfile)
            Dim xnList21 As XmlNodeList = _xmlDoc.GetElementsByTagName(My.Settings.kjgrid)
            Dim xe21 As XmlNode
            For Each xe21 In xnList21
                ' symbols.Count is at least 1 here because of the early return above.
                ToolStripProgressBar2.Value = (loaded / symbols.Count) * 100
                Dim symbol = xe21.Item(My.Settings.gridsymbol).InnerText
                Dim stockName = xe21.Item(My.Settings.gridsdate).InnerText
                Dim dateText As String = xe21.Item(My.Settings.gridedate).InnerText
                ' The text is split on "/" and rebuilt as part 2, part 0, part 1 for CDate. Text
                ' that does not split into three parsable parts falls back to today's date.
                Dim dateParts As String() = dateText.Split("/")
                Dim listingDate As Date

                Try
                    listingDate = CDate(dateParts(2) & "," & dateParts(0) & "," & dateParts(1))
                Catch ex As Exception
                    listingDate = CDate(Date.Today.Year & "," & Date.Today.Month & "," & Date.Today.Day)
                End Try


                Dim listingPrice = xe21.Item(My.Settings.gridstatus).InnerText
                ' Only status 200 is treated as success. Any other status gives a row whose price
                ' columns hold settings text.
                Dim status = PriceHistory.LoadRecentBars(symbol, 10)
                Dim totalChange
                If status = 200 Then

                    Dim lastIndex = PriceHistory.GetCount() - 1

                    Dim lastDate As Date = CDate(PriceHistory.GetDate(lastIndex))
                    Try
                        ' Inclusive day count: a listing on the same day as the last bar gives 1.
                        dayCount = lastDate.ToOADate - listingDate.ToOADate + 1
                    Catch ex As Exception
                        dayCount = 0
                    End Try

                    Dim lastClose = PriceHistory.GetClose(lastIndex)
                    Dim prevOpen = PriceHistory.GetPreviousOpen()
                    Dim high = PriceHistory.GetHigh(lastIndex)
                    Dim low = PriceHistory.GetLow(lastIndex)
                    Dim pchange = PriceHistory.GetPercentChange()

                    ' On the first day the change is measured against the previous open; after
                    ' that it is measured against the listing price.
                    If dayCount = 1 Then
                        ' Rounding the ratio to 3 places and multiplying by 100 leaves one
                        ' decimal. A close of 112.34 against 100 gives 0.1234, then 0.123, then
                        ' 12.3.
                        totalChange = Math.Round(((lastClose - prevOpen) / prevOpen), 3) * 100
                    Else
                        totalChange = Math.Round(((lastClose - listingPrice) / listingPrice), 3) * 100
                    End If

                    ' The "$" appended to totalChange is stripped again before colouring.
                    gridRows.Add(New WatchlistEntry(CStr(symbol), CStr(stockName), CStr(listingDate), CStr(listingPrice), CStr(dayCount), CStr(prevOpen), CStr(lastClose), CStr(high), CStr(low), CStr(pchange), CStr(totalChange & "$")))
                Else
                    gridRows.Add(New WatchlistEntry(CStr(symbol), CStr(stockName), CStr(listingDate), CStr(listingPrice), My.Settings.soudo, My.Settings.soudo, My.Settings.soudo, My.Settings.soudo, My.Settings.soudo, My.Settings.maxnum, My.Settings.maxnum))
                End If

                loaded += 1
            Next

            DataGridView1.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill

            Dim blankRows
            ' Tops the grid up with blank rows to the screen height. Once the real rows exceed the
            ' screen, 15 are added instead; the loop adds one more row in either case.
            If (loaded * 22) <= Screen.PrimaryScreen.Bounds.Height Then
                blankRows = Int(((Screen.PrimaryScreen.Bounds.Height - (loaded * 22)) / 22))
            Else
                blankRows = 15
            End If

            Dim i As Integer = 0
            While i < blankRows + 1
                gridRows.Add(New WatchlistEntry("!", "!", "!", "!", "!", "!", "!", "!", "!", "!", ""))
                i += 1
            End While

            DataGridView1.DataSource = gridRows

            ' Setting these after the DataSource is assigned matters, because binding creates the
            ' columns.
            DataGridView1.Columns(0).ReadOnly = True
            DataGridView1.Columns(1).ReadOnly = True
            DataGridView1.Columns(2).ReadOnly = True
            DataGridView1.Columns(3).ReadOnly = True
            DataGridView1.Columns(4).ReadOnly = True
            DataGridView1.Columns(5).ReadOnly = True
            DataGridView1.Columns(6).ReadOnly = True
            DataGridView1.Columns(7).ReadOnly = True
            DataGridView1.Columns(8).ReadOnly = True
            DataGridView1.Columns(9).ReadOnly = True
            DataGridView1.Columns(10).ReadOnly = True
            DataGridView1.Columns(7).DisplayIndex = 7
            DataGridView1.Columns(8).DisplayIndex = 8
            DataGridView1.Columns(9).DisplayIndex = 9
            DataGridView1.Columns(10).DisplayIndex = 10


            Dim rowIndex As Integer = 0

            ' Only the first loaded rows are coloured, so the placeholder rows keep the default
            ' style.
            While rowIndex < loaded
                Dim totalChangeText As String = DataGridView1.Rows(rowIndex).Cells(10).Value
                Try
                    ' Column 4 holds dayCount. A first-day row is green whatever its change.
                    If CStr(DataGridView1.Rows(rowIndex).Cells(4).Value) = "1" Then
                        DataGridView1.Rows(rowIndex).DefaultCellStyle.BackColor = Color.FromArgb(230, 255, 230)
                    ElseIf CDbl(totalChangeText.Replace("$", "")) < 0 Then
                        DataGridView1.Rows(rowIndex).DefaultCellStyle.BackColor = Color.FromArgb(255, 215, 215)
                    ElseIf CDbl(totalChangeText.Replace("$", "")) > 0 Then
                        DataGridView1.Rows(rowIndex).DefaultCellStyle.BackColor = Color.FromArgb(230, 255, 230)
                    ElseIf CDbl(totalChangeText.Replace("$", "")) = 0 Then
                        DataGridView1.Rows(rowIndex).DefaultCellStyle.BackColor = Color.FromArgb(255, 255, 225)
                    End If
                Catch ex As Exception

                End Try

                rowIndex += 1
            End While

            Dim changeRowIndex As Integer = 0
            While changeRowIndex < loaded
                ' Column 9 holds the latest percent change. It is blue when zero or above and pink
                ' when negative.
                Dim latestChangeText As String = DataGridView1.Rows(changeRowIndex).Cells(9).Value
                Try
                    If CDbl(latestChangeText.Replace("$", "")) >= 0 Then
                        DataGridView1.Rows(changeRowIndex).Cells(9).Style.BackColor = Color.LightBlue
                    ElseIf CDbl(latestChangeText.Replace("$", "")) < 0 Then
                        DataGridView1.Rows(changeRowIndex).Cells(9).Style.BackColor = Color.FromArgb(255, 215, 215)
                    End If
                Catch ex As Exception

                End Try

                changeRowIndex += 1
            End While

            filename = ""

            ' Timer3 and the others are switched off again, so every timer is off when the grid
            ' finishes loading.
            Timer3.Enabled = False

            ContextMenuStrip2.Items(6).Enabled = True

            DataGridView1.CurrentCell.Selected = False
            XyChartNETCtl.Enabled = True

            Timer1.Enabled = False
            Timer2.Enabled = False
            Timer4.Enabled = False
            Timer5.Enabled = False

            Call ClearListSelections()
            Call ApplyPanelLayout(3)
            tabletop = 1
            Label1.Visible = False
            Label2.Visible = False

            DataGridView1.Enabled = True

            ToolStripProgressBar2.Value = 100
            ToolStripProgressBar2.Visible = False
            ToolStripStatusLabel2.Text = My.Settings.jdj & Now.ToLocalTime

        Catch ex As Exception
            ' Any failure still leaves the table layout in place and hides the progress bar.
            Call ApplyPanelLayout(3)
            tabletop = 1
            MsgBox("Internal errors", MsgBoxStyle.Exclamation)

            ToolStripProgressBar2.Value = 100
            ToolStripProgressBar2.Visible = False
            ToolStripStatusLabel2.Text = My.Settings.jdj & Now.ToLocalTime

        End Try
    End Sub

End Class
