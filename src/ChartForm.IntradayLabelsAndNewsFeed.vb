Imports System.Net
Imports System.IO
Imports System.Xml


Partial Public Class ChartForm
    Inherits System.Windows.Forms.Form

    '******intraday chart*******************
    Public Function LoadChart()
        ' i steps through the QuoteSeries samples and counter indexes the DataArray rows; both
        ' start at zero and rise together in the fill loop, so they always hold the same value.
        Dim i As Integer = 0
        Dim incr As Integer = 0
        Dim counter As Integer = 0
        Dim counter2 As Integer = 0
        Dim x As Integer
        Dim rStat As Object
        Try
            ' intra = 1 marks the form as showing intraday data and news = 0 as not showing news;
            ' LayoutControlsCompact, LayoutControlsWide, PlotIntraday and OnChannelChanged branch
            ' on these flags.
            intra = 1 : news = 0
            SplitContainer1.SendToBack()
            ToolStripProgressBar2.Minimum = 0
            ToolStripProgressBar2.Maximum = 100
            ToolStripProgressBar2.Value = 0
            ToolStripProgressBar2.Visible = True
            ToolStripProgressBar2.Value = 20
            ' The fetch result decides the path: only 200 builds the chart, and any other value
            ' takes Case Else. An exception from the fetch or any later step lands in the Catch,
            ' which also disables the chart control.
            rStat = QuoteSeries.FetchQuotes(currentsymbol)

            Select Case rStat
                Case 200
                    ToolStripStatusLabel2.Text = "last update:"
                    ToolStripProgressBar2.Value = 50
                    ApplyChartStyle()
                    ' All five timers are stopped while the chart is rebuilt, and only Timer5 is
                    ' restarted, at the end of a successful build.
                    Timer1.Enabled = False
                    Timer2.Enabled = False
                    Timer3.Enabled = False
                    Timer4.Enabled = False
                    Timer5.Enabled = False
                    Label3.Visible = False
                    ' This first block sets the layout: two profiles share one x scale, and y is
                    ' split into two stacks with one scale each, 70% of the height for price and
                    ' 30% for volume.
                    With XyChartNETCtl
                        .NumProfiles = 2
                        .NumXScales = 1
                        .NumYScales = 2
                        'yStacking
                        .YStacking = True
                        .NumYStacks = 2

                        .YStack(0).HeightPercentage = 70 '70%

                        .YStack(1).HeightPercentage = 30 '30%

                        .YStack(0).NumYScales = 1
                        .YStack(1).NumYScales = 1

                        'Stack 0

                        'x-axis
                        With .XAxis(0).Scale
                            .LabelColor = Color.Black
                            .TicksColor = Color.Black
                            .FormatStyle = 1 'DateTime 
                            .DateTimeFormat = "hh:mm tt"
                            .Label = "" & FromUnixSeconds(QuoteSeries.GetDate(0)).ToLocalTime().Date & "\"
                            .ScaleMode = 1
                            ' The x range is fixed by hand, from the first sample's local time to
                            ' 23700 seconds (6 h 35 min) later, in OLE Automation date units.
                            .ScaleManualMin = FromUnixSeconds(QuoteSeries.GetDate(0)).ToLocalTime().ToOADate
                            .ScaleManualMax = FromUnixSeconds(QuoteSeries.GetDate(0) + 23700).ToLocalTime().ToOADate
                        End With

                        'y-axis
                        'price
                        With .YAxis(0)
                            With .Scale
                                .Visible = True
                                .LabelVertical = ""
                                .LabelColor = Color.Black
                                .TicksColor = Color.Black
                                'manual
                                .ScaleMode = 1
                                ' The price scale gets 0.1% headroom at each end: a GetMaxEnd of
                                ' 200 and a GetMinEnd of 100 give a range of 99.9 to 200.2.
                                .ScaleManualMax = QuoteSeries.GetMaxEnd() * 1.001
                                .ScaleManualMin = QuoteSeries.GetMinEnd() * 0.999
                            End With 'scale price
                        End With 'yaxis
                        With .YAxis(1)
                            With .Grid
                                .LineOption = 1
                                .LineColor = Color.Green
                            End With
                            With .Scale
                                .Visible = True
                                .LabelColor = Color.Black
                                .LabelVertical = ""
                                .TicksColor = Color.Black
                            End With
                        End With
                        'Stack 1


                        With .Profile(0)
                            ' Profile 0 draws price on y scale 0 (the top stack) and profile 1
                            ' draws volume on y scale 1 (the bottom stack), matching the column
                            ' pairs filled into DataArray below.
                            .XScale = 0
                            .YScale = 0
                            .LineOption = 1
                            .LineWidth = 3
                            .LineStyle = 1
                            .MarkerOption = 0
                            .LineColor = Color.Blue
                        End With 'profile0
                        With .Profile(1)
                            .XScale = 0
                            .YScale = 1
                            .LineOption = 1
                            .LineWidth = 2
                            .LineStyle = 1
                            .MarkerOption = 0
                            .LineColor = Color.Red
                        End With 'profile1

                        .Profile(0).Label = ""
                        .Profile(1).Label = ""


                    End With 'xycode1
                    With XyChartNETCtl
                        .NumProfiles = 2
                        .Profile(0).NumSamples = QuoteSeries.GetCount()
                        .Profile(1).NumSamples = QuoteSeries.GetCount()
                        ' DataArray holds two columns per profile, x then y. The second bound is
                        ' 2*2-1 = 3, giving columns 0–1 for time and close (profile 0) and columns
                        ' 2–3 for time and volume (profile 1).
                        ReDim DataArray(.Profile(1).NumSamples - 0, 2 * .NumProfiles - 1)
                    End With


                    ToolStripProgressBar2.Value = 70

                    While i < QuoteSeries.GetCount()
                        ' Unix seconds become local OLE Automation dates, the same unit as
                        ' ScaleManualMin and ScaleManualMax above, so the samples line up with the
                        ' fixed x range.
                        DataArray(counter, 0) = FromUnixSeconds(QuoteSeries.GetDate(i)).ToLocalTime().ToOADate
                        DataArray(counter, 1) = QuoteSeries.GetClose(i)
                        DataArray(counter, 2) = FromUnixSeconds(QuoteSeries.GetDate(i)).ToLocalTime().ToOADate
                        DataArray(counter, 3) = QuoteSeries.GetVolume(i)
                        i = i + 1
                        counter = counter + 1
                    End While

                    ' The warning font scales with how much of the primary screen's width the form
                    ' covers: a 960-pixel form on a 1920-pixel screen gives Int(14*0.5) = 7
                    ' points.
                    x = Int(14 * (Width / System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width))
                    Dim warnfont As New Font("", x, FontStyle.Bold)

                    ' Equal max and min volume means the volume line is flat. Label3 is then shown
                    ' over the lower quarter of the chart, or moved to mid-height when there is at
                    ' most one sample.
                    If QuoteSeries.GetMaxVolume() = QuoteSeries.GetMinVolume() Then
                        Label3.Top = XyChartNETCtl.Top + XyChartNETCtl.Height * 0.75
                        Label3.Text = ""

                        If QuoteSeries.GetCount() <= 1 Then
                            Label3.Top = XyChartNETCtl.Top + XyChartNETCtl.Height / 2
                            Label3.Text = ""
                        End If
                        Label3.Font = warnfont

                        Label3.Visible = True
                        Label3.BringToFront()
                    End If
                    ' The data is assigned only after the scales and profiles are set, and Refresh
                    ' then redraws with both.
                    XyChartNETCtl.ChartData = DataArray
                    XyChartNETCtl.Refresh()


                    Dim labfont As New Font("", 8, FontStyle.Bold)
                    LinkLabel1.Visible = True : LinkLabel2.Visible = True : LinkLabel3.Visible = True
                    LinkLabel1.Font = labfont : LinkLabel1.Text = "intraday"
                    LinkLabel1.BringToFront()
                    LinkLabel2.BringToFront()
                    LinkLabel3.BringToFront()
                    ' UpdateSummary reads QuoteSeries again for the text panel, so it relies on
                    ' the FetchQuotes call above having succeeded.
                    UpdateSummary()
                    ToolStripProgressBar2.Value = 100
                    ToolStripProgressBar2.Visible = False

                    ToolStripStatusLabel2.Text = "last update:" & Now.ToLocalTime
                    XyChartNETCtl.Enabled = True : XyChartNETCtl.Focus()
                    ApplyPanelLayout(2)
                    ' Timer5 is turned back on only on this success path; Case Else and the Catch
                    ' both leave it off.
                    Timer5.Enabled = True
                Case Else
                    Timer5.Enabled = False
                    MsgBox("selected stock is currently non-tradable.")
                    XyChartNETCtl.Enabled = True
                    ToolStripProgressBar2.Value = 0
                    ToolStripProgressBar2.Visible = False
            End Select


        Catch ex As Exception
            Timer5.Enabled = False
            MsgBox("intraday not available at the moment.")
            ToolStripProgressBar2.Value = 0
            ToolStripProgressBar2.Visible = False
            XyChartNETCtl.Enabled = False
        End Try

    End Function

    Private Sub OnIntradayScroll(ByVal sender As System.Object, ByVal e As System.EventArgs)


        ' LinkLabel1 reads "intraday" once LoadChart has succeeded. In that state a scroll reloads
        ' backfill and rebuilds the intraday chart; otherwise the regular symbol chart is
        ' reloaded.
        If LinkLabel1.Text = "intraday" Then
            PriceHistory.LoadBackfill(currentsymbol, 3)
            BuildIntradayChart(nplot, 0, 0, 1)
            ' The bar is set to nodintra/3 only when that is at most 100: nodintra 240 puts it at
            ' 80, 250 gives 83.33, which rounds to 83 on assignment, and 330 leaves the bar
            ' unchanged.
            If nodintra / 3 <= 100 Then

                HScrollBar1.Value = nodintra / 3
            End If

        Else
            LoadSymbolChart(currentsymbol, currentname)
        End If

    End Sub

    Private Sub OnMarketHoursTimer(ByVal sender As System.Object, ByVal e As System.EventArgs)


        Try
            ' Timers 1–4 are stopped on every tick, so only this market-hours refresh keeps
            ' running.
            Timer1.Enabled = False : Timer2.Enabled = False : Timer3.Enabled = False : Timer4.Enabled = False
            ' Hour > 8 And Hour < 17 accepts 09:00 through 16:59 local time. Outside that window
            ' Timer5 is switched off and nothing is redrawn; any exception in a tick is swallowed.
            If Now.Hour > 8 And Now.Hour < 17 Then
                BuildIntradayChart(nplot, nodintra, 0, 0)
            Else
                Timer5.Enabled = False
            End If
        Catch ex As Exception

        End Try

    End Sub
    '*******intraday textdisplay
    Public Function UpdateSummary()

        Dim i As Integer
        Dim j As Integer
        Dim ioff As Integer = 0
        Dim k As Integer = 0
        Try

            ' The panels and labels are brought in front of the chart and cleared first, so an
            ' early Exit Function below leaves them visible but empty.
            SplitContainer1.SendToBack()
            FlowLayoutPanel1.BringToFront()
            FlowLayoutPanel2.BringToFront()
            Label1.BringToFront() : Label4.BringToFront() : Label2.BringToFront()
            FlowLayoutPanel1.Visible = True
            FlowLayoutPanel2.Visible = True
            Label1.Visible = True : Label4.Visible = True : Label2.Visible = True
            Label1.Text = "" : Label2.Text = "" : Label4.Text = "" : Label5.Text = "" : Label6.Text = "" : Label7.Text = ""
            ' The lab fields are handled as strings. The last sample's close gives the last price,
            ' and the second-to-last close gives the previous value used for the change.
            lablast = QuoteSeries.GetClose(QuoteSeries.GetCount() - 1)

            If lablast = "" Then Exit Function
            labopen = QuoteSeries.GetOpen(0)
            labhigh = QuoteSeries.GetMaxEnd()
            lablow = QuoteSeries.GetMinEnd()
            labpre = QuoteSeries.GetClose(QuoteSeries.GetCount() - 2)
            labexchn = PriceHistory.GetExchangeCode()
            ' Change and percent change are rounded to 2 places: last 101.5 and previous 100 give
            ' 1.5 and 1.5. A previous value of zero or less exits before any label is filled.
            If CDbl(labpre) > 0 Then
                labchn = Math.Round(CDbl(lablast) - CDbl(labpre), 2)
                labpchn = Math.Round(CDbl(labchn) / CDbl(labpre) * 100, 2)
            Else
                Exit Function
            End If

            ' Non-negative changes get a "*" prefix on both values, and every percent value then
            ' gets a "$" suffix.
            If labchn >= 0 Then
                labchn = "*" & labchn
                labpchn = "*" & labpchn
            End If

            labpchn = labpchn & "$"
            ' The position of "/" in the last price drives the trimming below; a "/" at index 6 or
            ' later exits without display.
            i = lablast.IndexOf("/")

            If i >= 6 Then Exit Function


            '******ylast,yopen, yhigh, ylow, yprev decimal format
            j = labchn.IndexOf("/")

            ' ioff keeps the characters up to one past the slash: "12/345" has i = 2 and ioff = 4,
            ' and is cut to "12/3". The other price fields are cut at the same ioff taken from
            ' lablast, and labchn at its own slash position plus 2.
            ioff = i + 2 : k = j + 2
            If lablast.Length > ioff Then
                If lablast.IndexOf("/") >= 2 Then lablast = lablast.Remove(ioff, lablast.Length - ioff)
                If labopen.IndexOf("/") >= 2 Then labopen = labopen.Remove(ioff, labopen.Length - ioff)
                If labhigh.IndexOf("/") >= 2 Then labhigh = labhigh.Remove(ioff, labhigh.Length - ioff)
                If lablow.IndexOf("/") >= 2 Then lablow = lablow.Remove(ioff, lablow.Length - ioff)
                If labpre.IndexOf("/") >= 2 Then labpre = labpre.Remove(ioff, labpre.Length - ioff)
                If labchn.IndexOf("/") >= 0 Then labchn = labchn.Remove(k, labchn.Length - k)
            End If
            ' Exchange codes longer than four characters are title-cased and cut to six
            ' characters, so "LONDON STOCK" becomes "London".
            If labexchn.Length > 4 Then
                labexchn = StrConv(labexchn, VbStrConv.ProperCase)
                labexchn = Strings.Left(labexchn, 6)
            End If
            Label1.Text = ""
            Label2.Text = labexchn & " " & lablast & " " & labopen & " " & labhigh & " " & lablow & " " & labpre
            ' The "$" suffix is removed before the numeric comparison; a negative percent colours
            ' Label4 red.
            If labpchn.Replace("$", "") < 0 Then
                Label4.ForeColor = Color.Red
            Else
                Label4.ForeColor = Color.FromArgb(0, 204, 0)
            End If

            Label4.Text = labchn & " / " & labpchn & " "

        Catch ex As Exception
        End Try

    End Function

    Public Function FetchNewsFeed(ByVal url As String)
        ' request is declared outside the Try so that the Catch can abort it after a failure
        ' partway through.
        Dim request As WebRequest = Nothing
        Dim status As Integer = 0
        ToolStripProgressBar2.Minimum = 0
        ToolStripProgressBar2.Maximum = 100
        ToolStripProgressBar2.Value = 0
        ToolStripProgressBar2.Visible = True
        ToolStripProgressBar2.Value = 20
        Dim response As HttpWebResponse
        Dim desc As String
        Dim n As Integer
        Dim link As String
        Dim pubdate As Date
        Dim doc As XmlDocument
        Dim items As XmlNodeList
        Dim respStream As Stream
        Dim title As String
        Dim node As XmlNode
        Try
            request = WebRequest.Create(url)
            ' No proxy is used, and a request with no response within 15000 ms (15 s) fails into
            ' the Catch.
            request.Proxy = Nothing
            request.Timeout = 15000
            response = CType(request.GetResponse(), HttpWebResponse)
            If Not response Is Nothing Then
                status = response.StatusCode
            End If

            ' Only status 200 parses the body; with any other status the response stream is not
            ' read.
            If status = 200 Then
                ToolStripProgressBar2.Value = 60
                respStream = response.GetResponseStream()
                doc = New XmlDocument()
                doc.Load(respStream)
                items = doc.SelectNodes("")
                title = ""
                link = ""
                desc = ""
                ' Each item's child nodes are appended to titlelist, linklist, descrip and
                ' newsdate. A missing node adds nothing to its list, so the lists stay
                ' index-aligned only when every item has all four. Nothing here clears them, so
                ' repeated calls append.
                For n = 0 To items.Count - 1
                    node = items.Item(n).SelectSingleNode("")
                    If node IsNot Nothing Then
                        title = node.InnerText
                        titlelist.Add(title)
                    Else
                        title = ""
                    End If

                    node = items.Item(n).SelectSingleNode("link")
                    If node IsNot Nothing Then
                        link = node.InnerText
                        linklist.Add(link)
                    Else
                        link = ""
                    End If

                    node = items.Item(n).SelectSingleNode("")
                    If node IsNot Nothing Then
                        desc = node.InnerText
                        descrip.Add(desc)
                    Else
                        desc = ""
                    End If

                    node = items.Item(n).SelectSingleNode("")
                    If node IsNot Nothing Then
                        ' CDate parses using the current culture. A text it cannot parse throws
                        ' and ends the loop in the Catch, leaving the earlier items already added.
                        pubdate = CDate(node.InnerText)
                        newsdate.Add(pubdate)
                    Else
                        pubdate = CDate("")
                    End If

                    ToolStripProgressBar2.Value = 100
                    ToolStripProgressBar2.Visible = False
                Next
            Else
                MsgBox("")
            End If
            ToolStripProgressBar2.Visible = False
            ' Abort releases the request once parsing is done; the Catch does the same whenever
            ' the request was created.
            request.Abort()
        Catch ex As Exception
            ToolStripProgressBar2.Visible = False
            If request IsNot Nothing Then request.Abort()
        End Try

    End Function

    Private Sub LoadChannels(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            ' Combo entries and newschannel are cleared together and refilled in the same order,
            ' so a combo index picks the matching link in OnChannelChanged.
            ClearListSelections()
            ToolStripComboBox2.Items.Clear()

            newschannel.Clear()

            _xmlDoc.Load("http://www.moneyam.com/action/finance-channel/1?changeCoords=yes&arId=0")

            Dim xmlnod As XmlNodeList
            ' Each channel element needs title and link children. A missing one throws and shows
            ' the message below, keeping the entries added so far.
            xmlnod = _xmlDoc.GetElementsByTagName("channel")
            Dim j As XmlNode

            For Each j In xmlnod

                ToolStripComboBox2.Items.Add(j("title").InnerText)
                newschannel.Add(j("link").InnerText)

            Next

            ' When no channel was found, selecting index 0 throws and reaches the same message.
            ToolStripComboBox2.SelectedIndex = 0
        Catch ex As Exception

            MsgBox("financial news not accessible during market hours.")
        End Try

    End Sub

    Private Sub OnChannelChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Try

            ' When the news view is active, the browser is stopped before a new channel is loaded.
            If news = 1 Then
                WebBrowser1.Stop()
            End If

            ' newschannel is indexed by the combo's selected index; an index of -1 or past the end
            ' throws and is swallowed.
            LoadNews(newschannel.Item(ToolStripComboBox2.SelectedIndex))

        Catch ex As Exception

        End Try


    End Sub

End Class
