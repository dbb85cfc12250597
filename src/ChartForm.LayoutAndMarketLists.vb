Imports System.Xml

Partial Public Class ChartForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Places the summary panels, scroll bar and link labels against the chart's right edge using
    ''' the compact offsets, then refreshes the shown data. tabletop = 1 skips all of it.
    ''' </summary>
    Sub LayoutControlsCompact()
        Try
            If tabletop = 1 Then Exit Sub
            With Me.FlowLayoutPanel1
                .BackColor = Color.FromKnownColor(KnownColor.White)
                .Top = Me.ListBox2.Top
                ' Panel offsets here are 52 and 105 pixels from the chart's right edge, against 60
                ' and 140 in LayoutControlsWide.
                .Left = XyChartNETCtl.Left + XyChartNETCtl.Width - 52
            End With
            With Me.FlowLayoutPanel2
                .BackColor = Color.FromKnownColor(KnownColor.White)
                .Top = Me.ListBox2.Top
                .Left = XyChartNETCtl.Left + XyChartNETCtl.Width - 105
            End With
            With Me.HScrollBar1
                ' The scroll bar sits at 60% of the chart height in intraday mode and at half
                ' height plus 12 otherwise: a 500-pixel chart puts it at 300 or 262.
                If intra > 0 Then
                    .Top = XyChartNETCtl.Height * 0.6
                Else
                    .Top = XyChartNETCtl.Height / 2 + 12
                End If
                .Left = XyChartNETCtl.Left + 40
                ' The width leaves room for the 40-pixel left offset and the right-hand panels: an
                ' 800-pixel chart gives 651 pixels here and 616 in LayoutControlsWide.
                .Width = XyChartNETCtl.Width - 149
                .Height = 10
            End With
            LinkLabel1.Left = Me.XyChartNETCtl.Left + Me.XyChartNETCtl.Width - 105
            LinkLabel2.Left = Me.XyChartNETCtl.Left + Me.XyChartNETCtl.Width - 105
            LinkLabel3.Left = Me.XyChartNETCtl.Left + Me.XyChartNETCtl.Width - 105
            ' With context menu item 0 enabled, daily mode and intraday with buffered data both
            ' call RefreshQuotes, while intraday with no data only redraws the text summary. And
            ' evaluates every operand, so intradata.Count is read even in daily mode; an intra
            ' value other than 0 or 1 refreshes nothing.
            If Me.ContextMenuStrip1.Items(0).Enabled And intra = 0 Then
                RefreshQuotes()
            ElseIf Me.ContextMenuStrip1.Items(0).Enabled And intra = 1 And intradata.Count > 0 Then
                RefreshQuotes()
            ElseIf Me.ContextMenuStrip1.Items(0).Enabled And intra = 1 And intradata.Count = 0 Then
                UpdateSummary()
            End If
        Catch ex As Exception
        End Try

    End Sub
    ''' <summary>
    ''' Runs the same steps as LayoutControlsCompact, differing only in the 60, 140 and 184 pixel
    ''' offsets.
    ''' </summary>
    Sub LayoutControlsWide()
        Try
            If tabletop = 1 Then Exit Sub
            With Me.FlowLayoutPanel1
                .BackColor = Color.FromKnownColor(KnownColor.White)
                .Top = Me.ListBox2.Top
                .Left = XyChartNETCtl.Left + XyChartNETCtl.Width - 60
            End With
            With Me.FlowLayoutPanel2
                .BackColor = Color.FromKnownColor(KnownColor.White)
                .Top = Me.ListBox2.Top
                .Left = XyChartNETCtl.Left + XyChartNETCtl.Width - 140
            End With
            With Me.HScrollBar1
                If intra > 0 Then
                    .Top = XyChartNETCtl.Height * 0.6
                Else
                    .Top = XyChartNETCtl.Height / 2 + 12
                End If
                .Left = XyChartNETCtl.Left + 40
                .Width = XyChartNETCtl.Width - 184
                .Height = 10
            End With
            LinkLabel1.Left = Me.XyChartNETCtl.Left + Me.XyChartNETCtl.Width - 140
            LinkLabel2.Left = Me.XyChartNETCtl.Left + Me.XyChartNETCtl.Width - 140
            LinkLabel3.Left = Me.XyChartNETCtl.Left + Me.XyChartNETCtl.Width - 140
            If Me.ContextMenuStrip1.Items(0).Enabled And intra = 0 Then
                RefreshQuotes()
            ElseIf Me.ContextMenuStrip1.Items(0).Enabled And intra = 1 And intradata.Count > 0 Then
                RefreshQuotes()
            ElseIf Me.ContextMenuStrip1.Items(0).Enabled And intra = 1 And intradata.Count = 0 Then
                UpdateSummary()
            End If
        Catch ex As Exception
        End Try

    End Sub
    ''' <summary>
    ''' Redraws with the plot type after nplot, wrapping 9 back to 2. In intraday mode it rebuilds
    ''' the intraday chart; otherwise it builds the indicator chart, and only when context menu item
    ''' 0 is enabled.
    ''' </summary>
    Sub PlotIntraday(ByVal first As Integer, ByVal last As Integer, ByVal kind As Integer)

        Try
            If intra = 1 Then
                ' For example, nplot 4 calls BuildIntradayChart(5, nodintra, 1, 0). An nplot
                ' outside 1–9 matches no case and draws nothing, and nplot itself is not changed
                ' here.
                Select Case nplot
                    Case 1
                        BuildIntradayChart(2, nodintra, 1, 0)
                    Case 2
                        BuildIntradayChart(3, nodintra, 1, 0)
                    Case 3
                        BuildIntradayChart(4, nodintra, 1, 0)
                    Case 4
                        BuildIntradayChart(5, nodintra, 1, 0)
                    Case 5
                        BuildIntradayChart(6, nodintra, 1, 0)
                    Case 6
                        BuildIntradayChart(7, nodintra, 1, 0)
                    Case 7
                        BuildIntradayChart(8, nodintra, 1, 0)
                    Case 8
                        BuildIntradayChart(9, nodintra, 1, 0)
                    Case 9
                        BuildIntradayChart(2, nodintra, 1, 0)
                End Select
            Else
                If ContextMenuStrip1.Items(0).Enabled Then
                    Select Case nplot
                        Case 1
                            BuildIndicatorChart(2)
                        Case 2
                            BuildIndicatorChart(3)
                        Case 3
                            BuildIndicatorChart(4)
                        Case 4
                            BuildIndicatorChart(5)
                        Case 5
                            BuildIndicatorChart(6)
                        Case 6
                            BuildIndicatorChart(7)
                        Case 7
                            BuildIndicatorChart(8)
                        Case 8
                            BuildIndicatorChart(9)
                        Case 9
                            BuildIndicatorChart(2)
                    End Select
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds every market list from data files in a fixed order: exchange choices, the selected
    ''' exchange's stock file, indices, portfolios, the watch list and the book. Any exception shows
    ''' a critical message and End ends the program at once, so a bad file stops it instead of
    ''' leaving partial lists.
    ''' </summary>
    Public Function LoadAllMarketData() 'load existing

        Dim dr As String
        Try

            Me.ComboBox1.Items.Clear()

            Me.ComboBox1.Focus()
            Me.ComboBox1.SelectedText = ""
            ' With XmlResolver set to Nothing, loads do not resolve external resources such as
            ' DTDs. The setting stays on _xmlDoc for every later load in this method.
            _xmlDoc.XmlResolver = Nothing
            _xmlDoc.Load("")
            ' Get a named collection of elements.
            Dim namedNodeMap As XmlNodeList = _xmlDoc.GetElementsByTagName("")
            For Each chi1 As XmlNode In namedNodeMap
                Me.ComboBox1.Items.Add(chi1.Item("").InnerText)

                ' Comparing the text with 1 converts it to a number, so non-numeric text throws
                ' into the Catch. A node that matches sets exchange and the combo text, and a
                ' later match overrides an earlier one.
                If chi1.Item("").InnerText = 1 Then
                    exchange = chi1.Item("").InnerText
                    Me.ComboBox1.SelectedText = chi1.Item("").InnerText
                End If

            Next

            ' If no node was flagged, exchange gets a fallback value so that FileOpen below still
            ' has a file name.
            If exchange = "" Then
                exchange = ""
                Me.ComboBox1.SelectedText = ""
            End If

            ' The stock lists and autocomplete source are cleared before reading, so a reload does
            ' not append to the previous exchange's entries.
            Me.stocksymbol.Clear()
            Me.stockname.Clear()
            Me.ListBox1.Items.Clear()
            ToolStripTextBox1.AutoCompleteCustomSource.Clear()
            Dim keys As AutoCompleteStringCollection = New AutoCompleteStringCollection()

            ' exchange doubles as the file name; file number 1 is read line by line and closed
            ' after the loop.
            FileOpen(1, Me.exchange, OpenMode.Input)

            Do While Not EOF(1) ' Check for end of file condition.
                dr = LineInput(1)
                ' Each line is split on commas: field 0 is the symbol and field 1 the name. Row i
                ' of ListBox1, stocksymbol and stockname describes the same stock. An empty first
                ' field ends the program, and a line with no comma throws and ends it through the
                ' Catch.
                Dim cv As String() = dr.Split(","c)


                If cv(0) <> "" Then

                    Me.ListBox1.Items.Add(cv(0))
                    Me.stocksymbol.Add(cv(0))
                    Me.stockname.Add(cv(1))
                    keys.Add(cv(1))


                Else
                    MsgBox("ERROR IN FILE" & exchange & "", MsgBoxStyle.Critical)
                    End
                End If


            Loop
            ' The autocomplete collection is built separately and assigned once, after all lines
            ' are read.
            ToolStripTextBox1.AutoCompleteCustomSource = keys

            FileClose(1)


            Me.indexsymbol.Clear()
            Me.indexname.Clear()
            Me._xmlDoc.Load("")
            ' Get a named collection of elements.
            Dim indexlist As XmlNodeList = _xmlDoc.GetElementsByTagName("")
            ' An empty index list counts as a file error and ends the program, while empty
            ' portfolio, watch or book lists are accepted.
            If indexlist.Count = 0 Then
                MsgBox("ERROR IN FILE", MsgBoxStyle.Critical)
                End
            End If

            For Each chi1 As XmlNode In indexlist
                Me.indexsymbol.Add(chi1.Item("").InnerText)
                Me.indexname.Add(chi1.Item("").InnerText)
                Me.ListBox4.Items.Add(chi1.Item("").InnerText)

            Next

            Me.portsymbol.Clear()
            Me.portname.Clear()
            Me.ListBox5.Items.Clear()
            Me._xmlDoc.Load("")
            ' Get a named collection of elements.
            Dim portlist As XmlNodeList = _xmlDoc.GetElementsByTagName("")
            ' Portfolio, watch and book entries each fill a ListBox and a symbol/name pair of
            ' lists in the same order, so a selected row index maps into both lists.
            For Each chi1 As XmlNode In portlist
                Me.ListBox5.Items.Add(chi1.Item("").InnerText)
                Me.portsymbol.Add(chi1.Item("").InnerText)
                Me.portname.Add(chi1.Item("").InnerText)

            Next


            Me.watchsymbol.Clear()
            Me.watchname.Clear()
            Me.ListBox6.Items.Clear()
            Me._xmlDoc.Load("")
            ' Get a named collection of elements.
            Dim watchlist As XmlNodeList = _xmlDoc.GetElementsByTagName("")
            For Each chi1 As XmlNode In watchlist
                Me.ListBox6.Items.Add(chi1.Item("").InnerText)
                Me.watchsymbol.Add(chi1.Item("").InnerText)
                Me.watchname.Add(chi1.Item("").InnerText)

            Next


            Me.tbook.Clear()
            Me.tname.Clear()
            Me.ListBox7.Items.Clear()

            Me._xmlDoc.Load("")
            ' Get a named collection of elements.
            Dim bookitem6 As XmlNodeList = _xmlDoc.GetElementsByTagName("")

            For Each chi1 As XmlNode In bookitem6
                Me.tbook.Add(chi1.Item("").InnerText)
                Me.tname.Add(chi1.Item("").InnerText)
                Me.ListBox7.Items.Add(chi1.Item("").InnerText)

            Next


        Catch ex As Exception
            MsgBox("ERROR IN FILE", MsgBoxStyle.Critical)
            End
        End Try

    End Function
    ''' <summary>
    ''' Reloads only the portfolio, watch and book lists, with the same steps as the end of
    ''' LoadAllMarketData, leaving the exchange, stock and index lists untouched. A failure likewise
    ''' shows a critical message and ends the program.
    ''' </summary>
    Public Function ReloadSecondaryLists() 'load existing portfolios

        Try

            Me.portsymbol.Clear()
            Me.portname.Clear()
            Me.ListBox5.Items.Clear()
            _xmlDoc.XmlResolver = Nothing
            Me._xmlDoc.Load("")
            ' Get a named collection of elements.
            Dim portlist As XmlNodeList = _xmlDoc.GetElementsByTagName("")
            For Each chi1 As XmlNode In portlist
                Me.ListBox5.Items.Add(chi1.Item("").InnerText)
                Me.portsymbol.Add(chi1.Item("").InnerText)
                Me.portname.Add(chi1.Item("").InnerText)

            Next


            Me.watchsymbol.Clear()
            Me.watchname.Clear()
            Me.ListBox6.Items.Clear()
            Me._xmlDoc.Load("")
            ' Get a named collection of elements.
            Dim watchlist As XmlNodeList = _xmlDoc.GetElementsByTagName("")
            For Each chi1 As XmlNode In watchlist
                Me.ListBox6.Items.Add(chi1.Item("").InnerText)
                Me.watchsymbol.Add(chi1.Item("").InnerText)
                Me.watchname.Add(chi1.Item("").InnerText)

            Next


            Me.tbook.Clear()
            Me.tname.Clear()
            Me.ListBox7.Items.Clear()

            Me._xmlDoc.Load("\default..xml")
            ' Get a named collection of elements.
            Dim bookitem6 As XmlNodeList = _xmlDoc.GetElementsByTagName("")

            For Each chi1 As XmlNode In bookitem6
                Me.ListBox7.Items.Add(chi1.Item("").InnerText)
                Me.tbook.Add(chi1.Item("").InnerText)
                Me.tname.Add(chi1.Item("").InnerText)

            Next



        Catch ex As Exception
            MsgBox("ERROR IN FILE", MsgBoxStyle.Critical)
            End
        End Try

    End Function

End Class
