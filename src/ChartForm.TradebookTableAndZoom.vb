Imports System.Runtime.InteropServices
Imports System.Threading
Imports XYChartNet
Imports System.Xml

Partial Public Class ChartForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds the closed-trades table from the "layout" nodes of \default..xml: one SoldPosition
    ''' per trade, then filler rows of "!", then profit totals and red or green row colours. All
    ''' five timers are stopped first, just as LoadSymbolChart does.
    ''' </summary>
    Private Sub LoadTradebookTable(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try


            news = 0
            Timer1.Enabled = False
            Timer2.Enabled = False
            Timer3.Enabled = False
            Timer4.Enabled = False
            Timer5.Enabled = False

            XyChartNETCtl.BringToFront()
            DataGridView1.BringToFront()
            Dim n As Integer = 1
            Dim open, close As Object
            Dim purchaseDate, sellingDate As Date
            Dim pct, gain, sharesSold, quantity As Object
            Dim delta As Double
            Dim totalProfit As Integer = 0
            Dim totalCost As Integer = 0
            Dim v As New List(Of SoldPosition)


            _xmlDoc.Load("\default..xml")
            Dim nodelist = _xmlDoc.GetElementsByTagName("layout")

            For Each trade As XmlNode In nodelist

                Dim dateText As String
                Dim dateParts As String()

                dateText = trade("maximum").InnerText
                dateParts = dateText.Split("/"c)
                ' A month/day/year text is rearranged into "year,month,day" and converted to Date
                ' by implicit conversion. A value with fewer than three parts throws and lands in
                ' the Catch.
                purchaseDate = (dateParts(2) & "," & dateParts(0) & "," & dateParts(1))


                dateText = trade("minimum").InnerText
                dateParts = dateText.Split("/"c)
                sellingDate = (dateParts(2) & "," & dateParts(0) & "," & dateParts(1))

                ' The holding period counts both end days, so a trade bought and sold on the same
                ' day gives 1.
                delta = sellingDate.ToOADate - purchaseDate.ToOADate + 1
                open = trade("open").InnerText
                close = trade("close").InnerText
                sharesSold = trade("max").InnerText
                quantity = trade("min").InnerText

                ' open and close are strings, and the arithmetic converts them to Double. For
                ' example, open 20 and close 25 give pct 25.0, and with 100 shares sold the gain
                ' is 500.
                pct = Math.Round(((close - open) / open) * 100, 1)
                gain = Math.Round((close - open) * sharesSold, 0)
                ' totalProfit and totalCost are Integers, so each added gain and cost is rounded
                ' on addition. With no trades, totalCost stays 0 and the percentage below becomes
                ' a non-number result instead of an exception.
                totalProfit += gain
                totalCost += (open * quantity)


                v.Add(New SoldPosition(trade("TICKER").InnerText, trade("NAME").InnerText, trade("cl2").InnerText, CStr(open), CStr(quantity), trade("cl1").InnerText,
                      CStr(close), CStr(sharesSold), CStr(delta), CStr(pct & "$"), CStr(gain)))
                n = n + 1
            Next
            DataGridView1.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill

            Dim blankRows As Object
            ' Rows are assumed to be 22 pixels high. For a 1080-pixel screen and n = 11, this
            ' gives Int(838/22) = 38. The loop from 0 runs one extra time, so it adds 39 filler
            ' rows.
            If (n * 22 <= System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height) Then
                blankRows = Int((System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height - n * 22) / 22)
            Else
                blankRows = 15
            End If

            For i As Integer = 0 To blankRows
                v.Add(New SoldPosition("!", "!", "!", "!", "!", "!", "!", "!", "!", "!", "!"))
            Next
            DataGridView1.DataSource = v

            DataGridView1.CurrentCell.Selected = False

            ' n starts at 1 and grows once per trade, so k trades give n = k+1. Trade rows are 0
            ' to k-1, row k stays a blank filler, and the totals go in rows k+1 and k+2. This
            ' needs at least three filler rows; with fewer, the indexing throws into the Catch.
            DataGridView1.Rows(n).Cells(9).Value = ""
            DataGridView1.Rows(n).Cells(10).Value = CStr(totalProfit)
            DataGridView1.Rows(n + 1).Cells(9).Value = "%"
            DataGridView1.Rows(n + 1).Cells(10).Value = (Math.Round(((totalProfit / totalCost) * 100), 1) & "$")


            Dim myfont As New Font("", 8, FontStyle.Bold)
            DataGridView1.Rows(n).Cells(9).Style.Font = myfont
            DataGridView1.Rows(n).Cells(10).Style.Font = myfont
            DataGridView1.Rows(n + 1).Cells(9).Style.Font = myfont
            DataGridView1.Rows(n + 1).Cells(10).Style.Font = myfont


            ' Only columns 2 to 7 are editable; the ticker, name and computed columns 8 to 10 are
            ' read-only.
            DataGridView1.Columns(0).ReadOnly = True
            DataGridView1.Columns(1).ReadOnly = True
            DataGridView1.Columns(2).ReadOnly = False
            DataGridView1.Columns(3).ReadOnly = False
            DataGridView1.Columns(4).ReadOnly = False
            DataGridView1.Columns(5).ReadOnly = False
            DataGridView1.Columns(6).ReadOnly = False
            DataGridView1.Columns(7).ReadOnly = False
            DataGridView1.Columns(8).ReadOnly = True
            DataGridView1.Columns(9).ReadOnly = True
            DataGridView1.Columns(10).ReadOnly = True

            DataGridView1.Columns(7).DisplayIndex = 7
            DataGridView1.Columns(8).DisplayIndex = 8
            DataGridView1.Columns(9).DisplayIndex = 9
            DataGridView1.Columns(10).DisplayIndex = 10


            ' Rows 0 to n-2 are exactly the trade rows. Each one is tinted red when its gain in
            ' column 10 is negative and green otherwise, with the text value compared numerically.
            For i As Integer = 0 To n - 2
                If (DataGridView1.Rows(i).Cells(10).Value < 0) Then
                    DataGridView1.Rows(i).DefaultCellStyle.BackColor = Color.FromArgb(255, 215, 215)
                ElseIf (DataGridView1.Rows(i).Cells(10).Value >= 0) Then
                    DataGridView1.Rows(i).DefaultCellStyle.BackColor = Color.FromArgb(230, 255, 230)
                End If
            Next
            filename = ""

            ContextMenuStrip2.Items(6).Enabled = True


            ClearListSelections()
            ApplyPanelLayout(3)
            tabletop = 1


            Label1.Visible = False
            Label2.Visible = False

        Catch ex As Exception
            ' Layout 3 and tabletop = 1 are applied even on failure, so the table view is switched
            ' to either way.
            ApplyPanelLayout(3)
            tabletop = 1
            MsgBox("An error has ocurred while plotting a stock!", MsgBoxStyle.Critical)
        End Try

    End Sub

    ''' <summary>
    ''' Reloads the current symbol only while a chart is loaded (context menu item 0 enabled) and
    ''' the local hour is before 17. Otherwise Timer4 is turned off. LoadSymbolChart itself also
    ''' disables Timer4.
    ''' </summary>
    Private Sub RefreshQuote(sender As Object, e As EventArgs)
        Try
            Timer1.Enabled = False
            Timer2.Enabled = False
            Timer3.Enabled = False
            Timer5.Enabled = False
            If ContextMenuStrip1.Items(0).Enabled = True And Now.Hour < 17 Then
                LoadSymbolChart(currentsymbol, currentname)
            Else
                Timer4.Enabled = False
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Maps the scroll-bar value to the number of bars shown, then reads the thumb position back
    ''' from the resulting count. For intraday charts the count is value*3, so 40 shows 120 bars.
    ''' For daily charts it is 500 - value*5, so 60 shows 200 days and 0 shows 500.
    ''' </summary>
    Private Sub OnZoomScroll(ByVal sender As Object, e As ScrollEventArgs)
        Try
            If ContextMenuStrip1.Items(0).Enabled = False Then
                Return
            End If
            If intra > 0 Then
                XyChartNETCtl.Enabled = False
                If (nodintra / 3) <= 100 Then
                    BuildIntradayChart(nplot, (HScrollBar1.Value) * 3, 1, 0)
                    HScrollBar1.Value = (nodintra / 3)
                End If
                XyChartNETCtl.Enabled = True
                XyChartNETCtl.Focus()
                Exit Sub
            End If
            If ContextMenuStrip1.Items(0).Enabled = True Then
                XyChartNETCtl.Enabled = False
                ' A day count of 500 or more is rebuilt at 499 with the thumb at 0. This keeps the
                ' thumb formula 100 - days/5 from going below zero.
                If (_dayCount / 5) < 100 Then
                    BuildDailyChart(nplot, 500 - (HScrollBar1.Value * 5))
                    HScrollBar1.Value = 100 - (_dayCount / 5)
                ElseIf _dayCount >= 500 Then
                    BuildDailyChart(nplot, 499)
                    HScrollBar1.Value = 0
                End If
                XyChartNETCtl.Enabled = True
                XyChartNETCtl.Focus()
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Zooms with the mouse wheel. Each 120-unit notch changes the intraday bar count by 12 and the
    ''' daily day count by 12. The chart is disabled while it is rebuilt, then re-enabled and
    ''' focused.
    ''' </summary>
    Private Sub OnChartMouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

        Try
            If ContextMenuStrip1.Items(0).Enabled = False Then
                Return
            End If

            If intra > 0 Then
                XyChartNETCtl.Enabled = False
                ' Wheel-up adds bars while the count is under 300 and snaps to 300 above it; at
                ' exactly 300 no branch runs. Wheel-down below 60 resets the count to 0.
                If e.Delta > 0 And nodintra < 300 Then
                    BuildIntradayChart(nplot, nodintra + e.Delta * 0.1, 1, 0)
                ElseIf e.Delta > 0 And nodintra > 300 Then
                    BuildIntradayChart(nplot, 300, 1, 0)
                ElseIf e.Delta < 0 And nodintra < 60 Then
                    BuildIntradayChart(nplot, 0, 1, 0)
                ElseIf e.Delta < 0 And nodintra >= 60 Then
                    BuildIntradayChart(nplot, nodintra + e.Delta * 0.1, 1, 0)
                End If

                If (nodintra / 3) <= 100 Then
                    HScrollBar1.Value = (nodintra / 3)
                End If

                XyChartNETCtl.Enabled = True
                XyChartNETCtl.Focus()
                Exit Sub
            End If
            If ContextMenuStrip1.Items(0).Enabled = True Then
                XyChartNETCtl.Enabled = False
                ' Wheel-up (positive delta) removes days, which zooms in, and wheel-down adds
                ' them. With delta 120 the guard requires more than 24 days, while a negative
                ' delta always passes for a positive count.
                If (_dayCount > (e.Delta * 0.2) And _dayCount < 500) Then
                    BuildDailyChart(nplot, _dayCount - (e.Delta * 0.1))
                    If (_dayCount / 5) < 100 Then
                        HScrollBar1.Value = 100 - (_dayCount / 5)
                    End If
                ElseIf _dayCount >= 500 Then
                    BuildDailyChart(nplot, 499)
                    HScrollBar1.Value = 0
                End If
                XyChartNETCtl.Enabled = True
                XyChartNETCtl.Focus()
            End If
        Catch ex As Exception

        End Try

    End Sub
End Class
