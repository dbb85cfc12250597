Imports System.Xml

Partial Public Class ChartForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Handles a country choice in ComboBox1. It finds that country's exchange file in the XML
    ''' settings and loads its symbols and names into ListBox1, stocksymbol, stockname and the
    ''' tool-strip autocomplete source. It then asks whether to make that country's script the
    ''' active one in the same XML file.
    ''' </summary>
    Private Sub OnSymbolSelected(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            Dim selectedline As String = ComboBox1.SelectedItem
            _xmlDoc.Load(My.Resources.s49658468)
            Dim xnlist As XmlNodeList = _xmlDoc.GetElementsByTagName(My.Resources.COUNTRY)
            For Each xn As XmlNode In xnlist

                ' The first matching country wins. If none matches, exchange keeps its value from
                ' the previous call, so the previous exchange file is read again.
                If String.Equals(selectedline, xn.Item(My.Resources.COUNTRY1).InnerText) Then
                    exchange = xn.Item(My.Resources.NAME_EXCHANGE).InnerText
                    Exit For
                End If
            Next
            ' The three lists are cleared and refilled together so they stay aligned by index,
            ' because OnStockListSelected reads stockname(ListBox1.SelectedIndex).
            stocksymbol.Clear()
            stockname.Clear()
            ListBox1.Items.Clear()
            ToolStripTextBox1.AutoCompleteCustomSource.Clear()
            ' The suggestions are gathered in a new collection and assigned only after the whole
            ' file is read.
            Dim autoc As New AutoCompleteStringCollection

            Dim line As String
            Dim fields() As String
            ' File number 1 is also closed in the Catch block. Any failure while reading, such as
            ' a line with no comma (fields(1) then throws), closes the handle so the next load can
            ' reuse number 1.
            FileOpen(1, exchange, OpenMode.Input)
            Do Until EOF(1)
                line = LineInput(1)
                fields = line.Split(",")

                ' A line whose first field equals the COUNTRY resource makes the file count as the
                ' wrong kind. The message is shown, and End stops the whole application.
                If fields(0) <> My.Resources.COUNTRY Then

                    ListBox1.Items.Add(fields(0))
                    stocksymbol.Add(fields(0))
                    stockname.Add(fields(1))
                    autoc.Add(fields(1))
                Else
                    MsgBox(My.Resources.File1 & exchange & My.Resources.File2, MsgBoxStyle.Critical)
                    End
                End If
            Loop
            ToolStripTextBox1.AutoCompleteCustomSource = autoc
            FileClose(1)
            XyChartNETCtl.Focus()
            ' No and Cancel both return without touching the XML; only Yes rewrites the script
            ' flags.
            Dim answer As MsgBoxResult = MsgBox(My.Resources.Messarbref1 & selectedline & My.Resources.Messarbref2, MsgBoxStyle.YesNoCancel + MsgBoxStyle.Question)
            If answer = MsgBoxResult.Yes Then
                _xmlDoc.Load(My.Resources.s49658468)
                Dim scripts As XmlNodeList = _xmlDoc.GetElementsByTagName(My.Resources.SCRIPT)
                ' The first pass sets every active flag to 0 and saves. The second pass sets 1 on
                ' the first script whose country matches. As a result, at most one script is
                ' active afterwards. The comparison with 1 converts InnerText to a number, so
                ' non-numeric text throws and lands in the Catch block.
                For Each nx As XmlNode In scripts
                    If nx.Item(My.Resources.IS_ACTIVE).InnerText = 1 Then
                        nx.Item(My.Resources.IS_ACTIVE).InnerText = 0
                    End If
                Next
                _xmlDoc.Save(My.Resources.s49658468)
                For Each nx As XmlNode In scripts
                    If String.Equals(selectedline, nx.Item(My.Resources.COUNTRY1).InnerText) Then
                        nx.Item(My.Resources.IS_ACTIVE).InnerText = 1
                        Exit For
                    End If
                Next
                _xmlDoc.Save(My.Resources.s49658468)
                ' The file is reloaded and the script nodes are counted. SearchForm is opened on
                ' its fourth tab (index 3) only when no script nodes exist.
                _xmlDoc.Load(My.Resources.s49658468)
                Dim elements As XmlNodeList = _xmlDoc.GetElementsByTagName(My.Resources.SCRIPT)
                If elements.Count > 0 Then
                    MsgBox(My.Resources.Resemark1, MsgBoxStyle.Information)
                Else
                    MsgBox(My.Resources.Resemark1, MsgBoxStyle.Information)
                    SearchForm.Show()
                    SearchForm.TabControl1.SelectTab(3)
                End If
            ElseIf answer = MsgBoxResult.No Then
                Exit Sub
            ElseIf answer = MsgBoxResult.Cancel Then
                Exit Sub
            End If

        Catch ex As Exception
            FileClose(1)
        End Try

    End Sub

    ''' <summary>
    ''' Draws ChartIcon in the row header of every row whose third cell differs from the COUNTRY2
    ''' resource. The icon sits one sixth of the header width in from the left and is centred
    ''' vertically for a 16-pixel icon. For example, a 22-pixel row gives a top offset of (22-16)/2
    ''' = 3.
    ''' </summary>
    Private Sub OnRowPostPaint(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowPostPaintEventArgs)
        Try
            Dim cellText As String = DataGridView1.Rows(e.RowIndex).Cells(2).Value
            If cellText <> My.Resources.COUNTRY2 Then
                Dim g As Graphics = e.Graphics
                Dim x As Integer = e.RowBounds.X + DataGridView1.RowHeadersWidth / 6
                Dim y As Integer = e.RowBounds.Y + (DataGridView1.Rows(e.RowIndex).Height - 16) / 2
                g.DrawIcon(My.Resources.ChartIcon, x, y)
            End If
            ' The header padding is reassigned on every row paint, not once.
            DataGridView1.RowHeadersDefaultCellStyle.Padding = New Padding(3)
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Stops the web browser when the news flag is 1, then opens ChannelForm. If the DEFAULT
    ''' elements exist, the PARAMETER_NAME of the last one wins, and it is passed on only when it
    ''' differs from the s164562 fallback resource.
    ''' </summary>
    Private Sub OnChannelOpenClicked(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            If news = 1 Then
                WebBrowser1.Stop()
            End If
            Dim defaultChannel As String = My.Resources.s164562
            _xmlDoc.Load(My.Resources.s49658468)
            Dim elements As XmlNodeList = _xmlDoc.GetElementsByTagName(My.Resources.DEFAULT)
            For Each elem As XmlNode In elements
                defaultChannel = elem.Item(My.Resources.PARAMETER_NAME).InnerText
            Next
            If defaultChannel <> My.Resources.s164562 Then
                ChannelForm.defchannel = defaultChannel
            End If
            ChannelForm.dbase = My.Resources.DEFAULT
            ChannelForm.Show()
        Catch ex As Exception
        End Try
    End Sub

End Class
