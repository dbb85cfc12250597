Partial Public Class ChartForm
    Inherits Form

#Region "Dimension database/table specific global variables"
#End Region

#Region "Market variables"
#End Region

#Region "Controls"
#End Region

#Region "Download watch list data into chart"
    ''' <summary>
    ''' Draws every watch-list symbol as a two-point line on XyChartNETCtl. The first point is the
    ''' origin. The second has x equal to the days since the node's date plus one, and y equal to
    ''' the percent move of the latest close against the node's reference value. Timers stay off
    ''' during the load and afterwards, and the chart is left on top with tabletop 0 and panel
    ''' layout 1.
    ''' </summary>
    Private Sub PlotWatchlistChart(ByVal j As Object, ByVal k As System.EventArgs)
        Dim sample As Integer = 2
        Dim i As Integer
        Dim dateFrom As Date


        Try
            ' With no symbols the chart is not touched; only a message appears.
            If watchsymbol.Count = 0 Then
                MsgBox(StringDecoder.DecodeString("„Ž¶ë驼瑅耟ꁥ弓甤Ž篧ꩦ±´"))
                Exit Sub
            End If

            news = 0
            'Disable timers
            Timer1.Enabled = False
            Timer2.Enabled = False
            Timer3.Enabled = False
            Timer4.Enabled = False
            Timer5.Enabled = False
            Label3.Visible = False
            ' The chart stays disabled while its profiles and DataArray are rebuilt, and is
            ' re-enabled after the loop or in the Catch.
            XyChartNETCtl.Enabled = False
            With ToolStripStatusLabel1
                ' The width leaves room for the first progress bar when it shows: client width
                ' 1000 with a 200-wide bar gives (1000-200)/2+50 = 450, otherwise 1000/2+150 =
                ' 650.
                If ToolStripProgressBar1.Visible Then .Width = (Me.ClientRectangle.Width - ToolStripProgressBar1.Width) / 2 + 50 Else .Width = Me.ClientRectangle.Width / 2 + 150
            End With
            With XyChartNETCtl
                ' One profile per watch symbol, each with two samples; the ReDim below uses
                ' NumSamples as its row upper bound.
                .NumProfiles = watchsymbol.Count
                .NumXScales = 1
                .NumYScales = 1
                .YStacking = False
                .Title.Label = StringDecoder.DecodeString("")
                .XAxis(0).Scale.Label = StringDecoder.DecodeString("")
                .XAxis(0).Scale.FormatStyle = XYChartNet.XYChartNETCtl.FormatStyles.OneDecimal
                .XAxis(0).Scale.ScaleMode = XYChartNet.XYChartNETCtl.ScaleModes.MinMax
                .YAxis(0).Scale.ScaleMode = XYChartNet.XYChartNETCtl.ScaleModes.MinMax
                .YAxis(0).Scale.LabelVertical = StringDecoder.DecodeString("")
                For i = 0 To watchsymbol.Count - 1
                    .Profile(i).NumSamples = sample
                Next

                For i = 0 To watchsymbol.Count - 1
                    ' Points are later written per XML node in document order, not looked up by
                    ' symbol, so a profile's data comes from the node at the same position as its
                    ' label.
                    .Profile(i).Label = watchsymbol(i)
                Next

                For i = 0 To watchsymbol.Count - 1
                    .Profile(i).LineWidth = XYChartNet.XYChartNETCtl.WidthOptions.Medium
                Next

                Dim profIter As Integer = 0
                Dim rng As New Random
                ' Each entry is a decoded colour name that Color.FromName resolves for the profile
                ' at the same index.
                Dim myColors() As Object = {StringDecoder.DecodeString("fůɷͤ"), StringDecoder.DecodeString("qŧɥ"), StringDecoder.DecodeString("bŶɦͧѯ"), StringDecoder.DecodeString("gŨɢ͡Ѫ"), StringDecoder.DecodeString("gŶɬ͵ѯ"), StringDecoder.DecodeString("ĹƲ"), StringDecoder.DecodeString("ȣˑ"), StringDecoder.DecodeString("hŪɯͤ"), StringDecoder.DecodeString("ɈʾսɊ"), StringDecoder.DecodeString("Ɉʾ֯"), StringDecoder.DecodeString("gźɣͯ"), StringDecoder.DecodeString("tŪɬͪ"), StringDecoder.DecodeString("wţɯ"), StringDecoder.DecodeString("Ļŀ"), StringDecoder.DecodeString("Ɉʾս"), StringDecoder.DecodeString("ĻŰ"), StringDecoder.DecodeString("ń"), StringDecoder.DecodeString("cŬɮͥ"), StringDecoder.DecodeString("ĶĽŴ"), StringDecoder.DecodeString("ॗॵցɇ൭ՂॡᶝĻŰ"), StringDecoder.DecodeString("ऒॏਠ૪ஈ͢attleĤŸŶśłuntryűū"), StringDecoder.DecodeString("nŬɢͩѨ"), StringDecoder.DecodeString("ǖɓΥϿͭİअॉহૡĻŰ"), StringDecoder.DecodeString(""), StringDecoder.DecodeString("Ļŀ"), StringDecoder.DecodeString("ĩѸ"), StringDecoder.DecodeString("૪ஈͬৱŶǧƽˮͤςழƴˮmajentaǧŶǴͤςழƜّgothࣄśłࣄੳँছ౳udayĤũŴ"), StringDecoder.DecodeString(""), StringDecoder.DecodeString("")}
                For profIter = 0 To watchsymbol.Count - 1
                    ' Profiles 0 to 26 take the named colour at their own index. From the 28th
                    ' profile on, a random opaque colour is used, with each channel from 0 to 254
                    ' because Random.Next excludes its upper bound.
                    If profIter < 27 Then
                        .Profile(profIter).LineColor = Color.FromName(myColors(profIter))
                    Else
                        .Profile(profIter).LineColor = Color.FromArgb(255, rng.Next(0, 255), rng.Next(0, 255), rng.Next(0, 255))
                    End If
                Next
                ' Column 2p holds x and column 2p+1 holds y for profile p: with three symbols the
                ' columns run 0 to 5 and profile 1 uses columns 2 and 3; rows run 0 to NumSamples.
                ReDim DataArray(.Profile(0).NumSamples, (2 * .NumProfiles) - 1)
            End With

            ToolStripStatusLabel2.Text = StringDecoder.DecodeString("‪ƜˮŷŵōĻüৰôtә")
            With ToolStripProgressBar2
                .Minimum = 0
                .Maximum = 100
                .Value = 0
                .Visible = True
            End With

            Dim increment As Integer = 0
            Dim completed As Integer = 0

            ' DTD declarations in the feed are ignored instead of making XmlReader throw, and Load
            ' replaces whatever _xmlDoc held before.
            Dim feedSettings As New Xml.XmlReaderSettings()
            feedSettings.DtdProcessing = Xml.DtdProcessing.Ignore
            Using feedReader As Xml.XmlReader = Xml.XmlReader.Create(StringDecoder.DecodeString("āŻõĹō˳˳Ō.ĻĶŁŸɔɮϰżݤൺয়.ürname=abc;pasěvoidado"), feedSettings)
                _xmlDoc.Load(feedReader)
            End Using
            Dim nodelist As Xml.XmlNodeList
            ' Each element with this tag is one watch-list entry; its child elements are read by
            ' name below.
            nodelist = _xmlDoc.GetElementsByTagName(StringDecoder.DecodeString("\Ņɋ͍ю"))

            For Each node As Xml.XmlNode In nodelist
                'Update Progress bar
                ToolStripProgressBar2.Value = (completed / watchsymbol.Count) * 100

                ' The progress value set above is the share already finished: when the third of
                ' four nodes starts it shows 2/4*100 = 50.
                Dim symbol As String = node(StringDecoder.DecodeString("")).InnerText
                Dim price As String = node(StringDecoder.DecodeString("jŢɯͤ")).InnerText
                Dim pathway = node(StringDecoder.DecodeString("`Ţɶͤ")).InnerText
                ' The date text is split on slashes and rebuilt in part order 2, 0, 1 with the
                ' decoded separator, matching the year, month, day order of the fallback, before
                ' the implicit conversion to Date.
                Dim tempy = pathway.Split(New Char() {"/"c})
                Dim fromX As Date
                Try
                    fromX = tempy(2) & StringDecoder.DecodeString(",") & tempy(0) & StringDecoder.DecodeString(",") & tempy(1)
                Catch ex As Exception
                    ' Fewer than three parts, or text that does not convert, falls back to today,
                    ' so x becomes the days since today plus one.
                    fromX = Date.Today.Year & StringDecoder.DecodeString(",") & Date.Today.Month & StringDecoder.DecodeString(",") & Date.Today.Day
                End Try
                Dim dayRange As String = node(StringDecoder.DecodeString("uŶɪ͡Ѥ")).InnerText
                ' Row 0 of each column pair is the origin, so each profile's line starts at (0,0).
                DataArray(0, increment) = 0
                DataArray(0, increment + 1) = 0
                ' Any result other than 200 leaves the point at (1, 0).
                Dim loadResult = PriceHistory.LoadRecentBars(symbol, 10)
                If loadResult = 200 Then
                    Dim lastIndex = PriceHistory.GetCount() - 1
                    dateFrom = PriceHistory.GetDate(lastIndex)
                    Try
                        Dim qty = PriceHistory.GetClose(lastIndex)
                        ' x counts calendar days inclusively: a latest bar ten days after fromX
                        ' gives 11.
                        DataArray(1, increment) = (dateFrom.ToOADate - fromX.ToOADate) + 1
                        ' y is the percent move of the latest close from the node's value, so
                        ' close 110 against 100 gives 10; a failed conversion here drops the point
                        ' to (1, 0).
                        DataArray(1, increment + 1) = (((qty - dayRange) / dayRange) * 100)
                    Catch ex As Exception
                        DataArray(1, increment) = 1
                        DataArray(1, increment + 1) = 0
                    End Try

                Else
                    DataArray(1, increment) = 1
                    DataArray(1, increment + 1) = 0
                End If
                ' Moves on to the next column pair; completed drives the progress bar.
                increment += 2
                completed += 1
            Next
            ClearListSelections()
            ' The chart view disables context menu items 0 to 3, 5 and 6; CheckAndRefresh redraws
            ' only while item 0 stays disabled.
            ContextMenuStrip1.Items(0).Enabled = False
            ContextMenuStrip1.Items(1).Enabled = False
            ContextMenuStrip1.Items(2).Enabled = False
            ContextMenuStrip1.Items(3).Enabled = False
            ContextMenuStrip1.Items(5).Enabled = False
            ContextMenuStrip1.Items(6).Enabled = False
            Timer2.Enabled = False
            XyChartNETCtl.Enabled = True
            ToolStripProgressBar2.Value = 100
            ToolStripProgressBar2.Visible = False
            ToolStripStatusLabel2.Text = StringDecoder.DecodeString("ġüķᏊƜˮŷŵōĻüৰôtә") & Now.ToLocalTime
            ' Data is assigned only after every pair is filled, then the control is redrawn.
            XyChartNETCtl.ChartData = DataArray
            XyChartNETCtl.Refresh()
            Label1.Visible = False
            Label2.Visible = False
            Label4.Visible = False
            FlowLayoutPanel1.Visible = False
            FlowLayoutPanel2.Visible = False
            XyChartNETCtl.BringToFront()
            ' Sets tabletop 0 and layout 1 for the chart, where LoadWatchlistTable uses 1 and 3.
            tabletop = 0
            ApplyPanelLayout(1)
            ' Timers are stopped again after drawing, so this method never leaves a periodic
            ' refresh running.
            Timer1.Enabled = False
            Timer3.Enabled = False
            Timer4.Enabled = False
            Timer5.Enabled = False
        Catch ex As Exception
            ' Any failure, including a failed feed load, re-enables the chart and hides the
            ' progress. It also disables ContextMenuStrip2 item 6, which LoadWatchlistTable
            ' enables on success.
            Timer2.Enabled = False
            XyChartNETCtl.Enabled = True
            MsgBox(StringDecoder.DecodeString("ŴƆɜƱóŴţûĤŪưò"))
            ToolStripProgressBar2.Value = 100
            ToolStripProgressBar2.Visible = False
            ContextMenuStrip2.Items(6).Enabled = False
        End Try
    End Sub
#End Region

#Region "Check time and refresh chart"
    ''' <summary>
    ''' Redraws the watch-list chart only while ContextMenuStrip1 item 0 is disabled, as
    ''' PlotWatchlistChart leaves it, and the local hour is before 17; otherwise Timer2 is turned
    ''' off. Timers 1, 3, 4 and 5 are stopped first either way, and PlotWatchlistChart itself ends
    ''' with Timer2 off.
    ''' </summary>
    Private Sub CheckAndRefresh(ByVal Sender As Object, ByVal e As System.EventArgs)
        Try
            'Disable timers
            Timer1.Enabled = False
            Timer3.Enabled = False
            Timer4.Enabled = False
            Timer5.Enabled = False

            If (Not ContextMenuStrip1.Items(0).Enabled) And Now.Hour < 17 Then
                Call PlotWatchlistChart(Me, e)
            Else
                'disable timer2
                Timer2.Enabled = False
            End If
        Catch ex As Exception
            ' Errors end the call silently.
            Exit Sub
        End Try
    End Sub
#End Region
End Class
