Imports System.Xml
Partial Public Class ChartForm
    Inherits System.Windows.Forms.Form

    Private Sub LoadBuylistTable(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim dayCount
        Dim b As New List(Of WatchlistEntry)
        Dim tm As New Collections.ArrayList
        Dim par As New Collections.ArrayList
        Dim mon As New Collections.ArrayList
        Dim row As New Collections.ArrayList
        Dim cssa As Integer = 0

        tm.Clear()
        par.Clear()
        mon.Clear()
        row.Clear()

        Try
            Timer1.Enabled = False
            Timer2.Enabled = False
            Timer3.Enabled = False
            Timer4.Enabled = False
            Timer5.Enabled = False

            _xmlDoc.Load(My.Settings.gridfile)
            Dim xnList2 As XmlNodeList = _xmlDoc.GetElementsByTagName(My.Settings.kjgrid)
            Dim xe2 As XmlNode
            For Each xe2 In xnList2
                tm.Add(xe2.Item(My.Settings.gridsymbol).InnerText)
                par.Add(xe2.Item(My.Settings.gridsdate).InnerText)
                mon.Add(xe2.Item(My.Settings.gridedate).InnerText)
                row.Add(xe2.Item(My.Settings.gridstatus).InnerText)
            Next
            news = 0

            If tm.Count = 0 Then

                XyChartNETCtl.BringToFront()
                DataGridView1.BringToFront()

                ToolStripProgressBar2.Value = 0
                ToolStripProgressBar2.Visible = False

                DataGridView1.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
                Dim nu = Int(Screen.PrimaryScreen.Bounds.Height / 22)
                Dim i3 As Integer = 0

                While i3 < nu + 1
                    b.Add(New WatchlistEntry("!", "!", "!", "!", "!", "!", "!", "!", "!", "!", ""))
                    i3 += 1
                End While

                DataGridView1.DataSource = b

                filename = ""
                DataGridView1.CurrentCell.Selected = False
                tabletop = 1
                Call ApplyPanelLayout(3)

                MsgBox(My.Settings.hollllk, MsgBoxStyle.OkOnly)
                DataGridView1.Enabled = True
                Return
            End If

            Dim lasttext As ToolStripStatusLabel = ToolStripStatusLabel1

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

            Dim pr As Integer = 0

            _xmlDoc.Load(My.Settings.gridfile)
            Dim xnList21 As XmlNodeList = _xmlDoc.GetElementsByTagName(My.Settings.kjgrid)
            Dim xe21 As XmlNode
            For Each xe21 In xnList21
                ToolStripProgressBar2.Value = (pr / tm.Count) * 100
                Dim scode = xe21.Item(My.Settings.gridsymbol).InnerText
                Dim spar = xe21.Item(My.Settings.gridsdate).InnerText
                Dim gtn As String = xe21.Item(My.Settings.gridedate).InnerText
                Dim tnw As String() = gtn.Split("/")
                Dim d As Date

                Try
                    d = CDate(tnw(2) & "," & tnw(0) & "," & tnw(1))
                Catch ex As Exception
                    d = CDate(Date.Today.Year & "," & Date.Today.Month & "," & Date.Today.Day)
                End Try


                Dim smh = xe21.Item(My.Settings.gridstatus).InnerText
                Dim ouy = PriceHistory.LoadRecentBars(scode, 10)
                Dim bib
                If ouy = 200 Then

                    Dim bov = PriceHistory.GetCount() - 1

                    Dim send As Date = CDate(PriceHistory.GetDate(bov))
                    Try
                        dayCount = send.ToOADate - d.ToOADate + 1
                    Catch ex As Exception
                        dayCount = 0
                    End Try

                    Dim lastClose = PriceHistory.GetClose(bov)
                    Dim prevOpen = PriceHistory.GetPreviousOpen()
                    Dim high = PriceHistory.GetHigh(bov)
                    Dim low = PriceHistory.GetLow(bov)
                    Dim pchange = PriceHistory.GetPercentChange()

                    If dayCount = 1 Then
                        bib = Math.Round(((lastClose - prevOpen) / prevOpen), 3) * 100
                    Else
                        bib = Math.Round(((lastClose - smh) / smh), 3) * 100
                    End If

                    b.Add(New WatchlistEntry(CStr(scode), CStr(spar), CStr(d), CStr(smh), CStr(dayCount), CStr(prevOpen), CStr(lastClose), CStr(high), CStr(low), CStr(pchange), CStr(bib & "$")))
                Else
                    b.Add(New WatchlistEntry(CStr(scode), CStr(spar), CStr(d), CStr(smh), My.Settings.soudo, My.Settings.soudo, My.Settings.soudo, My.Settings.soudo, My.Settings.soudo, My.Settings.maxnum, My.Settings.maxnum))
                End If

                pr += 1
            Next

            DataGridView1.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill

            Dim iscr
            If (pr * 22) <= Screen.PrimaryScreen.Bounds.Height Then
                iscr = Int(((Screen.PrimaryScreen.Bounds.Height - (pr * 22)) / 22))
            Else
                iscr = 15
            End If

            Dim i As Integer = 0
            While i < iscr + 1
                b.Add(New WatchlistEntry("!", "!", "!", "!", "!", "!", "!", "!", "!", "!", ""))
                i += 1
            End While

            DataGridView1.DataSource = b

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


            Dim yjk As Integer = 0

            While yjk < pr
                Dim tyu As String = DataGridView1.Rows(yjk).Cells(10).Value
                Try
                    If CStr(DataGridView1.Rows(yjk).Cells(4).Value) = "1" Then
                        DataGridView1.Rows(yjk).DefaultCellStyle.BackColor = Color.FromArgb(230, 255, 230)
                    ElseIf CDbl(tyu.Replace("$", "")) < 0 Then
                        DataGridView1.Rows(yjk).DefaultCellStyle.BackColor = Color.FromArgb(255, 215, 215)
                    ElseIf CDbl(tyu.Replace("$", "")) > 0 Then
                        DataGridView1.Rows(yjk).DefaultCellStyle.BackColor = Color.FromArgb(230, 255, 230)
                    ElseIf CDbl(tyu.Replace("$", "")) = 0 Then
                        DataGridView1.Rows(yjk).DefaultCellStyle.BackColor = Color.FromArgb(255, 255, 225)
                    End If
                Catch ex As Exception

                End Try

                yjk += 1
            End While

            Dim iik As Integer = 0
            While iik < pr
                Dim tyh As String = DataGridView1.Rows(iik).Cells(9).Value
                Try
                    If CDbl(tyh.Replace("$", "")) >= 0 Then
                        DataGridView1.Rows(iik).Cells(9).Style.BackColor = Color.LightBlue
                    ElseIf CDbl(tyh.Replace("$", "")) < 0 Then
                        DataGridView1.Rows(iik).Cells(9).Style.BackColor = Color.FromArgb(255, 215, 215)
                    End If
                Catch ex As Exception

                End Try

                iik += 1
            End While

            filename = ""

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
            Call ApplyPanelLayout(3)
            tabletop = 1
            MsgBox("Internal errors", MsgBoxStyle.Exclamation)

            ToolStripProgressBar2.Value = 100
            ToolStripProgressBar2.Visible = False
            ToolStripStatusLabel2.Text = My.Settings.jdj & Now.ToLocalTime

        End Try
    End Sub

End Class
