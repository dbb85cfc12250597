Imports XYChartNet
Imports System.Xml

Partial Public Class ChartForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Copies the grid into a new, visible Excel workbook, and separately draws the tradebook
    ''' chart. The export starts Excel through late-bound COM and writes cells one at a time. The
    ''' chart gives each tbook entry a two-point line, from the origin to that trade's (days held,
    ''' percent change), with values read from stock-x.xml. BuildTradebookChart follows a fixed
    ''' order: stop the form's timers, configure the chart control, size DataArray, fill DataArray
    ''' with one x/y column pair per profile, assign it to ChartData, then call ApplyPanelLayout(1)
    ''' to lock the toolbar.
    ''' </summary>
    Private Sub ExportGridToExcel(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            Dim columnIndex As Integer

            ' An empty grid only shows a message, and Excel is never started.
            If DataGridView1.Rows.Count > 0 Then
                ' The grid stays disabled while cells are copied. It is enabled again after the
                ' copy or in the Catch block.
                DataGridView1.Enabled = False

                Dim objExcel
                Dim objBook
                Dim sheet

                ' CreateObject fails if Excel cannot be started through COM, which sends control
                ' to the Catch block.
                objExcel = CreateObject("Excel.Application")
                With objExcel
                    ' The workbook is shown to the user and left open and unsaved. Nothing here
                    ' closes Excel.
                    .Visible = True

                    objBook = .Workbooks.Add
                    sheet = objBook.Worksheets(1)

                    ' Excel cells are 1-based, so grid column c goes to sheet column c + 1. Row 1
                    ' holds the bold header texts.
                    For columnIndex = 0 To DataGridView1.Columns.Count - 1
                        sheet.Cells(1, columnIndex + 1).Value = DataGridView1.Columns(columnIndex).HeaderText
                        sheet.Cells(1, columnIndex + 1).Font.Bold = True
                    Next
                    ' Data starts on sheet row 2. For example, grid cell (row 0, column 3) lands
                    ' in Excel cell (2, 4). A cell whose Value is Nothing makes ToString throw,
                    ' which ends the copy in the Catch block.
                    For ix = 0 To DataGridView1.Rows.Count - 1
                        For jx = 0 To DataGridView1.Columns.Count - 1
                            sheet.Cells(ix + 2, jx + 1).Value = DataGridView1.Item(jx, ix).Value.ToString
                        Next
                    Next
                    DataGridView1.Enabled = True
                    sheet.Columns.AutoFit()
                End With
                ' Dropping the references does not close Excel, because the application was made
                ' visible.
                sheet = Nothing
                objBook = Nothing
                objExcel = Nothing

            Else
                MsgBox("")
            End If
        Catch ex As Exception
            MsgBox("")
            ' On any failure the grid is enabled again and the first context-menu item is turned
            ' off.
            DataGridView1.Enabled = True
            ContextMenuStrip1.Items(0).Enabled = False

        End Try
    End Sub

    ''' <summary>
    ''' Plots each tbook entry as its own line. Profile n takes its label from tbook item n and its
    ''' end point from the nth trade node in stock-x.xml.
    ''' </summary>
    Private Sub BuildTradebookChart(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            ' Each profile holds exactly two samples: the origin and the trade's end point.
            Dim samplesPerProfile As Integer = 2

            ' Returns before any timer, chart or layout state is touched.
            If tbook.Count = 0 Then
                MsgBox("")
                Exit Sub
            End If

            news = 0

            ' All five timers are stopped, and nothing in this method starts them again.
            Timer1.Enabled = False
            Timer2.Enabled = False
            Timer3.Enabled = False
            Timer4.Enabled = False
            Timer5.Enabled = False

            Label3.Visible = False
            XyChartNETCtl.Enabled = False
            With ToolStripStatusLabel1
                ' The status label is narrower while the progress bar shows. With a client width
                ' of 1000 and a bar width of 100 it gets (1000 - 100) / 2 + 50 = 500; without the
                ' bar it gets 1000 / 2 + 150 = 650.
                If ToolStripProgressBar1.Visible = True Then
                    .Width = (Me.ClientRectangle.Width - ToolStripProgressBar1.Width) / 2 + 50
                Else
                    .Width = Me.ClientRectangle.Width / 2 + 150
                End If
            End With

            With XyChartNETCtl
                .NumProfiles = tbook.Count
                .NumXScales = 1
                .NumYScales = 1
                .YStacking = False

                .Title.Label = ""
                .XAxis(0).Scale.Label = ""
                .XAxis(0).Scale.FormatStyle = XYChartNet.XYChartNETCtl.FormatStyles._UNDEFINED
                .XAxis(0).Scale.ScaleMode = XYChartNet.XYChartNETCtl.ScaleModes.MINMAX

                .YAxis(0).Scale.ScaleMode = XYChartNet.XYChartNETCtl.ScaleModes.MINMAX
                .YAxis(0).Scale.LabelVertical = ""

                Dim sampleIdx As Integer = 0
                Do While sampleIdx < tbook.Count
                    .Profile(sampleIdx).NumSamples = samplesPerProfile
                    sampleIdx += 1
                Loop

                Dim labelIdx As Integer = 0
                Do While labelIdx < tbook.Count
                    .Profile(labelIdx).Label = tbook.Item(labelIdx)
                    labelIdx += 1
                Loop

                Dim widthIdx As Integer = 0
                Do While widthIdx < tbook.Count
                    .Profile(widthIdx).LineWidth = XYChartNet.XYChartNETCtl.WidthOptions.LINEWIDTH_3
                    widthIdx += 1
                Loop

                Dim lastx As Integer = 0
                Dim random As New Random()
                Dim computercolors As Object() = {"Red", "Green", "Blue", "Yellow", "Black", "Brown", "Pink", "Cyan", "Gold", "DeepPink", "Lavender", "SeaGreen", "SkyBlue", "Tan", "Azure", "DarkKhaki", "BlueViolet", "Crimson", "LightGreen", "Coral", "DarkMagenta", "DarkOrange", "DarkOrchid", "DarkRed", "DarkSlateBlue", "DarkSlateGray", "DarkTurquoise", "DarkViolet"}
                ' Profiles 0 to 26 take named colours from the table. Any later profile gets a
                ' random opaque colour, which changes on every call.
                Do While lastx < tbook.Count
                    If lastx < 27 Then
                        .Profile(lastx).LineColor = System.Drawing.Color.FromName(computercolors(lastx))
                    Else
                        .Profile(lastx).LineColor = System.Drawing.Color.FromArgb(255, random.Next(0, 255), random.Next(0, 255), random.Next(0, 255))
                    End If
                    lastx += 1
                Loop

                ' The ReDim upper bounds are inclusive. This gives NumSamples + 1 rows, of which
                ' only rows 0 and 1 are filled, and 2 * NumProfiles columns. Profile p uses
                ' columns 2p (x) and 2p + 1 (y); for 3 profiles that is columns 0 to 5.
                ReDim DataArray(.Profile(0).NumSamples, (2 * .NumProfiles) - 1)

            End With

            Dim daysHeldList As New ArrayList
            Dim percentChangeList As New ArrayList

            ' The relative path resolves against the current working directory.
            _xmlDoc.Load("stock-x.xml")

            Dim tradeNodes As XmlNodeList = _xmlDoc.GetElementsByTagName("")
            For Each listNode As XmlNode In tradeNodes

                ' Date text a/b/c is rebuilt as "c,a,b" and converted implicitly to Date. Text
                ' with fewer than three parts throws and ends the method in the Catch block.
                Dim openDateParts() As String = listNode.Item("").InnerText.Split("/")
                Dim openDate As Date = openDateParts(2) + "," + openDateParts(0) + "," + openDateParts(1)

                Dim closeDateParts() As String = listNode.Item("").InnerText.Split("/")
                Dim closeDate As Date = closeDateParts(2) + "," + closeDateParts(0) + "," + closeDateParts(1)

                ' Both ends are counted, so a trade opened and closed on the same day gives 1 day
                ' held.
                Dim daysHeld As Object = closeDate.ToOADate() - openDate.ToOADate() + 1

                Dim open As Object = listNode.Item("").InnerText
                Dim cur As Object = listNode.Item("").InnerText

                ' The two InnerText values are Strings held as Object, so the arithmetic uses
                ' late-bound conversion. With an open of 50 and a current value of 55 the result
                ' is 10.0.
                Dim percentChange As Object = Math.Round(((cur - open) / open) * 100, 1)

                daysHeldList.Add(daysHeld)
                percentChangeList.Add(percentChange)
            Next

            ' Row 0 of every pair is (0, 0), so each line starts at the origin.
            Dim startProfile As Integer = 0
            Dim startColumn As Integer = 0
            Do While startProfile < tbook.Count
                DataArray(0, startColumn) = 0
                DataArray(0, startColumn + 1) = 0
                startColumn += 2
                startProfile += 1
            Loop

            Dim endProfile As Integer = 0
            Dim endColumn As Integer = 0
            Do While endProfile < tbook.Count
                ' Both conditions are always evaluated, because this is Or. A negative day count
                ' or a change above 200 collapses that line to the origin. Fewer trade nodes than
                ' tbook entries makes the list indexing throw.
                If daysHeldList(endProfile) < 0 Or percentChangeList(endProfile) > 200 Then
                    DataArray(1, endColumn) = 0
                    DataArray(1, endColumn + 1) = 0

                Else
                    DataArray(1, endColumn) = daysHeldList(endProfile)
                    DataArray(1, endColumn + 1) = percentChangeList(endProfile)
                End If

                endColumn += 2
                endProfile += 1
            Loop

            ListBox1.ClearSelected()
            ListBox2.ClearSelected()
            ListBox3.ClearSelected()
            ListBox5.ClearSelected()
            ListBox6.ClearSelected()

            ' Context-menu items 0 to 3, 5 and 6 are disabled. Item 4 is left as it was.
            ContextMenuStrip1.Items(0).Enabled = False
            ContextMenuStrip1.Items(1).Enabled = False
            ContextMenuStrip1.Items(2).Enabled = False
            ContextMenuStrip1.Items(3).Enabled = False

            ContextMenuStrip1.Items(5).Enabled = False
            ContextMenuStrip1.Items(6).Enabled = False

            XyChartNETCtl.Enabled = True
            ' The chart only receives DataArray after every pair is filled, and Refresh then
            ' redraws it.
            XyChartNETCtl.ChartData = DataArray
            XyChartNETCtl.Refresh()

            Label1.Visible = False
            Label2.Visible = False
            FlowLayoutPanel1.Visible = False
            FlowLayoutPanel2.Visible = False
            XyChartNETCtl.BringToFront()

            tabletop = 0
            ' Mode 1 disables the toolbar buttons and drop-downs and repositions Panel1.
            ApplyPanelLayout(1)

        Catch ex As Exception
            ' On failure the timers stay stopped, and item 6 of ContextMenuStrip2 is disabled.
            MsgBox("")
            ContextMenuStrip2.Items(6).Enabled = False
        End Try

    End Sub


End Class
