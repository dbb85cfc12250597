Imports System.Xml
Imports XYChartNet

Partial Public Class ChartForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Rebuilds DataGridView1 as the open-positions table. Each position element in the portfolio
    ''' XML becomes one row, priced from the last bar that PriceHistory.LoadRecentBars loads for its
    ''' symbol. Filler rows are then added so the grid fills the screen height. The running sums n
    ''' (profit), d (cost, price times quantity) and u (market value, last close times quantity) are
    ''' written into rows i to i+3, just after the data. Setting news to 0 makes OnDocumentCompleted
    ''' send the browser panel back instead of raising it.
    ''' </summary>
    Private Sub LoadPortfolioTable(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim n As Integer = 0
        Dim d As Double = 0
        Dim u As Double = 0
        Dim v As Integer = 0
        Dim parlist As New List(Of OpenPosition)
        Try
            news = 0
            Timer1.Enabled = False
            Timer2.Enabled = False
            Timer3.Enabled = False
            Timer4.Enabled = False
            Timer5.Enabled = False

            ' With no portfolio symbols the XML is never read. The grid gets only filler rows, the
            ' same layout and a message, and the method returns.
            If portsymbol.Count = 0 Then
                DataGridView1.BringToFront()
                ToolStripProgressBar2.Visible = False
                DataGridView1.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
                ' The grid gets one filler row per 22 pixels of primary screen height, plus one. A
                ' 1080-pixel screen gives Int(49.09) = 49, so the loop adds 50 rows.
                Dim r As Object = Int(System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height / 22)
                Dim s As Integer = 0
                While s < r + 1
                    parlist.Add(New OpenPosition(StringDecoder.DecodeString("!"), StringDecoder.DecodeString("!"), StringDecoder.DecodeString("!"), StringDecoder.DecodeString("!"), StringDecoder.DecodeString("!"), StringDecoder.DecodeString("!"), StringDecoder.DecodeString("!"), StringDecoder.DecodeString("!"), StringDecoder.DecodeString("!"), StringDecoder.DecodeString("!"), StringDecoder.DecodeString("")))
                    s += 1
                End While
                DataGridView1.DataSource = parlist
                DataGridView1.CurrentCell.Selected = False
                filename = StringDecoder.DecodeString("")
                XyChartNETCtl.BringToFront()
                DataGridView1.BringToFront()
                tabletop = 1
                ApplyPanelLayout(3)
                MsgBox(StringDecoder.DecodeString(""))
                ' DataGridView1 is enabled again on every exit path, undoing the disable done by
                ' OnPortfolioButtonClick.
                DataGridView1.Enabled = True
                Exit Sub
            End If

            With ToolStripStatusLabel1
                ' The status label takes about half the client width, less the progress bar's
                ' share when that bar is visible.
                If ToolStripProgressBar1.Visible = True Then
                    .Width = (Me.ClientRectangle.Width - ToolStripProgressBar1.Width) / 2 + 50
                Else
                    .Width = Me.ClientRectangle.Width / 2 + 150
                End If
            End With

            XyChartNETCtl.Enabled = False
            XyChartNETCtl.BringToFront()
            DataGridView1.BringToFront()
            ToolStripStatusLabel2.Text = StringDecoder.DecodeString("")
            ToolStripProgressBar2.Minimum = 0
            ToolStripProgressBar2.Maximum = 100
            ToolStripProgressBar2.Value = 0
            ToolStripProgressBar2.Visible = True
            Dim i As Integer = 0
            ' A null XmlResolver keeps XmlDocument from fetching external DTDs or entities while
            ' it loads.
            _xmlDoc.XmlResolver = Nothing
            _xmlDoc.Load(StringDecoder.DecodeString(""))
            Dim xmlnode As XmlNodeList
            xmlnode = _xmlDoc.GetElementsByTagName(StringDecoder.DecodeString("\Ņɋ͍ю"))
            For Each xn As XmlNode In xmlnode
                ' Progress is the number of positions already handled, scaled by the symbol count:
                ' 3 of 12 gives 25.
                ToolStripProgressBar2.Value = (i / portsymbol.Count) * 100
                Dim symbol
                symbol = xn(StringDecoder.DecodeString("")).InnerText
                Dim name_s
                name_s = xn(StringDecoder.DecodeString("jŢɯͤ")).InnerText
                Dim date_s As Date
                Dim date1 As String = xn(StringDecoder.DecodeString("`Ţɶͤ")).InnerText
                Dim ccc() As String
                ' The stored date is split on '/' and put back together as parts 2, 0, 1, so a
                ' month/day/year value becomes year, month, day before CDate. Fewer than three
                ' parts, or a result CDate rejects, falls back to today's date.
                ccc = date1.Split("/")
                Try
                    date_s = CDate(ccc(2) & StringDecoder.DecodeString(",") & ccc(0) & StringDecoder.DecodeString(",") & ccc(1))
                Catch ex As Exception
                    date_s = CDate(DateTime.Today.Year & StringDecoder.DecodeString(",") & DateTime.Today.Month & StringDecoder.DecodeString(",") & DateTime.Today.Day)
                End Try
                Dim price
                price = xn(StringDecoder.DecodeString("uŶɪ͡Ѥ")).InnerText
                Dim num
                num = xn(StringDecoder.DecodeString("")).InnerText
                ' LoadRecentBars replaces the bars held by the shared PriceHistory. The GetCount,
                ' GetDate and GetClose calls below read this symbol only because they come right
                ' after this call in the same pass.
                Dim status = PriceHistory.LoadRecentBars(symbol, 10)
                ' Only a status of 200 gives priced values and adds to the totals. Any other
                ' status adds a row with placeholder text in every computed column.
                If status = 200 Then
                    Dim lastIndex = PriceHistory.GetCount() - 1
                    Dim Lastdate As Date = PriceHistory.GetDate(lastIndex)
                    Dim processval
                    Dim Lastprice
                    Dim mark_v
                    Dim mark
                    Dim profit
                    Try
                        ' Days held, counting both ends: a last bar ten days after purchase gives
                        ' 11, and a same-day purchase gives 1.
                        processval = CDbl(Lastdate.ToOADate) - CDbl(date_s.ToOADate) + 1
                        Lastprice = PriceHistory.GetClose(lastIndex)
                        mark_v = PriceHistory.GetPercentChange()
                        ' The ratio is rounded to three decimals before scaling. Bought at 20 with
                        ' a last close of 23.10 gives 0.155, shown as 15.5.
                        mark = Math.Round((Lastprice - price) / price, 3) * 100
                        ' Profit is in whole units: (23.10 - 20) * 100 shares = 310.
                        profit = Math.Round((Lastprice - price) * num, 0)
                    Catch ex As Exception
                        ' If any value can't be computed, fixed fallbacks are used. processval is
                        ' 1 and profit is 0, so the profit total is unchanged.
                        processval = 1
                        Lastprice = StringDecoder.DecodeString("1")
                        mark_v = StringDecoder.DecodeString("Mĭɀ")
                        mark = StringDecoder.DecodeString("Mĭɀ")
                        profit = 0
                    End Try
                    n += profit
                    ' d and u are still added in the fallback case, with u taking the fallback
                    ' Lastprice.
                    d += price * num
                    u += Lastprice * num
                    parlist.Add(New OpenPosition(symbol, name_s, date_s, price, num, Lastdate, Lastprice, processval, mark_v, mark & StringDecoder.DecodeString("$"), profit))
                Else
                    parlist.Add(New OpenPosition(symbol, name_s, date_s, price, num, StringDecoder.DecodeString("Mĭɀ"), StringDecoder.DecodeString("Mĭɀ"), StringDecoder.DecodeString("Mĭɀ"), StringDecoder.DecodeString("Mĭɀ"), StringDecoder.DecodeString("Mĭɀ"), StringDecoder.DecodeString("Mĭɀ")))
                End If
                i = i + 1
            Next

            DataGridView1.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            Dim r2
            ' With 10 positions on a 1080-pixel screen, (1080 - 220) / 22 gives 39, so 40 filler
            ' rows are added. When the positions alone are taller than the screen, a fixed 15
            ' gives 16 rows.
            If (i * 22) <= (System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height) Then
                r2 = Int((System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height - (i * 22)) / 22)
            Else
                r2 = 15
            End If

            Dim t As Integer = 0
            While t < r2 + 1
                parlist.Add(New OpenPosition(StringDecoder.DecodeString("!"), StringDecoder.DecodeString("!"), StringDecoder.DecodeString("!"), StringDecoder.DecodeString("!"), StringDecoder.DecodeString("!"), StringDecoder.DecodeString("!"), StringDecoder.DecodeString("!"), StringDecoder.DecodeString("!"), StringDecoder.DecodeString("!"), StringDecoder.DecodeString("!"), StringDecoder.DecodeString("")))
                t += 1
            End While

            DataGridView1.DataSource = parlist
            DataGridView1.CurrentCell.Selected = False

            ' The four rows right after the last position are the first filler rows. Their columns
            ' 9 and 10 carry profit, cost, market value and then profit as a percent of cost.
            DataGridView1.Rows(i).Cells(9).Value = StringDecoder.DecodeString(" ")
            DataGridView1.Rows(i).Cells(10).Value = n

            DataGridView1.Rows(i + 1).Cells(9).Value = StringDecoder.DecodeString(" ")
            DataGridView1.Rows(i + 1).Cells(10).Value = d

            DataGridView1.Rows(i + 2).Cells(9).Value = StringDecoder.DecodeString(" ")
            DataGridView1.Rows(i + 2).Cells(10).Value = u

            DataGridView1.Rows(i + 3).Cells(9).Value = StringDecoder.DecodeString("QōɈ")
            ' Return on cost is rounded to one decimal: n = 310 and d = 2000 give 15.5, followed
            ' by the decoded suffix.
            DataGridView1.Rows(i + 3).Cells(10).Value = Math.Round((n / d) * 100, 1) & StringDecoder.DecodeString("$")
            Dim b2 As New System.Drawing.Font(StringDecoder.DecodeString(""), 8, FontStyle.Bold)
            DataGridView1.Rows(i).Cells(9).Style.Font = b2
            DataGridView1.Rows(i).Cells(10).Style.Font = b2
            DataGridView1.Rows(i + 1).Cells(9).Style.Font = b2
            DataGridView1.Rows(i + 1).Cells(10).Style.Font = b2
            DataGridView1.Rows(i + 2).Cells(9).Style.Font = b2
            DataGridView1.Rows(i + 2).Cells(10).Style.Font = b2
            DataGridView1.Rows(i + 3).Cells(9).Style.Font = b2
            DataGridView1.Rows(i + 3).Cells(10).Style.Font = b2

            ' Only columns 2, 3 and 4 stay editable.
            DataGridView1.Columns(0).ReadOnly = True
            DataGridView1.Columns(1).ReadOnly = True
            DataGridView1.Columns(2).ReadOnly = False
            DataGridView1.Columns(3).ReadOnly = False
            DataGridView1.Columns(4).ReadOnly = False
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

            ' Each position row is tinted by the number in its column 9 once the decoded suffix is
            ' removed. Below 0 but above -5 is pale yellow, -5 or below is pale red, and 0 or
            ' above is pale green, so -3.2 turns yellow and -7 red. Placeholder text fails CDbl
            ' and the row keeps its default color.
            For v = 0 To i - 1
                Dim cdv As String = DataGridView1.Rows(v).Cells(9).Value
                Try
                    If CDbl(cdv.Replace(StringDecoder.DecodeString("$"), StringDecoder.DecodeString(""))) < 0 And CDbl(cdv.Replace(StringDecoder.DecodeString("$"), StringDecoder.DecodeString(""))) > -5 Then
                        DataGridView1.Rows(v).DefaultCellStyle.BackColor = Color.FromArgb(255, 255, 225)
                    ElseIf CDbl(cdv.Replace(StringDecoder.DecodeString("$"), StringDecoder.DecodeString(""))) <= -5 Then
                        DataGridView1.Rows(v).DefaultCellStyle.BackColor = Color.FromArgb(255, 215, 215)
                    ElseIf CDbl(cdv.Replace(StringDecoder.DecodeString("$"), StringDecoder.DecodeString(""))) >= 0 Then
                        DataGridView1.Rows(v).DefaultCellStyle.BackColor = Color.FromArgb(230, 255, 230)
                    End If
                Catch ex As Exception
                End Try
            Next
            ' Column 8 colors only its own cell: light blue at zero or above, pale red below zero.
            For A As Integer = 0 To i - 1
                Dim cdv As String = DataGridView1.Rows(A).Cells(8).Value
                Try
                    If CDbl(cdv.Replace(StringDecoder.DecodeString("$"), StringDecoder.DecodeString(""))) >= 0 Then
                        DataGridView1.Rows(A).Cells(8).Style.BackColor = Color.LightBlue
                    ElseIf CDbl(cdv.Replace(StringDecoder.DecodeString("$"), StringDecoder.DecodeString(""))) < 0 Then
                        DataGridView1.Rows(A).Cells(8).Style.BackColor = Color.FromArgb(255, 215, 215)
                    End If
                Catch ex As Exception
                End Try
            Next
            filename = StringDecoder.DecodeString("")

            ' Context menu item 6 and the chart control are enabled only after a full load.
            ContextMenuStrip2.Items(6).Enabled = True
            Timer3.Enabled = False
            XyChartNETCtl.Enabled = True
            XyChartNETCtl.BringToFront()
            DataGridView1.BringToFront()
            DataGridView1.Enabled = True
            Timer1.Enabled = False
            Timer2.Enabled = False
            Timer4.Enabled = False
            Timer5.Enabled = False

            ' ClearListSelections, tabletop = 1 and ApplyPanelLayout(3) give the same layout as
            ' the empty-portfolio path.
            ClearListSelections()
            tabletop = 1
            ApplyPanelLayout(3)
            Label1.Visible = False
            Label2.Visible = False
            DataGridView1.ClearSelection()
            ToolStripProgressBar2.Value = 100
            ToolStripProgressBar2.Visible = False
            ToolStripStatusLabel2.Text = StringDecoder.DecodeString("") & Now.ToLocalTime
        Catch ex As Exception
            ' Any failure lands here, such as a missing file, a missing element or too few grid
            ' rows. If the failure comes before the DataSource assignment, the grid keeps its
            ' previous data, but it is still shown in layout 3 and enabled.
            Timer3.Enabled = False
            XyChartNETCtl.BringToFront()
            DataGridView1.BringToFront()

            tabletop = 1
            ApplyPanelLayout(3)
            DataGridView1.Enabled = True
            MsgBox(StringDecoder.DecodeString(""))
            ToolStripProgressBar2.Value = 100
            ToolStripProgressBar2.Visible = False
            Exit Sub
        End Try
    End Sub

    Private Sub OnTradebookButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            ' Exceptions from LoadTradebookTable are discarded.
            LoadTradebookTable(Me, e)
        Catch ex As Exception
        End Try
    End Sub

    Private Sub OnPortfolioButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Try
            ' The grid is disabled during the reload, and LoadPortfolioTable enables it again on
            ' each of its exits.
            DataGridView1.Enabled = False
            LoadPortfolioTable(Me, e)
        Catch ex As Exception
        End Try

    End Sub

End Class
