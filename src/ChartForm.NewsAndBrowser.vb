Imports System.Threading

Partial Public Class ChartForm
    Inherits System.Windows.Forms.Form

    Private Shared _navigationMutex As Mutex

    Public Function LoadNews(ByVal source As String)

        Dim v As Integer = 0

        Dim newsItems As List(Of NewsItem) = New List(Of NewsItem)
        Try
            news = 1
            Timer1.Enabled = False
            Timer2.Enabled = False
            Timer3.Enabled = False
            Timer4.Enabled = False
            Timer5.Enabled = False

            titlelist.Clear()
            linklist.Clear()
            descrip.Clear()
            newsdate.Clear()

            DataGridView2.Enabled = True

            FetchNewsFeed(source) 'title ,link

            'bug fix adding extra news row
            titlelist.Add(titlelist(0))
            linklist.Add(linklist(0))
            descrip.Add(descrip(0))
            newsdate.Add(newsdate(0))

            ToolStripStatusLabel2.Text = ""

            ToolStripComboBox1.Width = ToolStrip1.Width * 0.45

            ToolStripButton1.Enabled = False
            ToolStripButton2.Enabled = False

            If newsdate.Count > 1 Then
                For Each d As Object In titlelist
                    newsItems.Add(New NewsItem(newsdate.Item(v), d))
                    v = v + 1
                Next

            Else
                newsItems.Add(New NewsItem(Now.Date, titlelist(0)))
            End If

            SplitContainer1.BringToFront()
            DataGridView2.BringToFront()

            DataGridView2.DataSource = newsItems

            DataGridView2.BackgroundColor = Color.White 'this makes it look a liitle nicer

            DataGridView2.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill

            DataGridView2.Columns.Item(0).Width = 0.15 * DataGridView2.Width

            DataGridView2.ClearSelection()

            SplitContainer1.SplitterDistance = 200
            SplitContainer2.SplitterDistance = 30

            SplitContainer1.BorderStyle = BorderStyle.Fixed3D

            WebBrowser1.ScriptErrorsSuppressed = True
            If WebBrowser1.ReadyState = WebBrowserReadyState.Uninitialized Or WebBrowser1.ReadyState = WebBrowserReadyState.Complete Then
                'dont worry about focus on selected row ..only when using pollers and timers

                DataGridView2.CurrentRow.Selected = True
                WebBrowser1.Navigate(linklist.Item(0)) 'initally load the first link on the page no thread
            End If
            WebBrowser1.Focus() 'fixes ,windows seems to steal the focus
        Catch ex As Exception
            ToolStripProgressBar2.Value = 100
            ToolStripProgressBar2.Visible = False
            MsgBox(My.Resources.irf, MsgBoxStyle.Information)
        End Try

    End Function

    Private Sub OpenSelectedLink(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)

        'dont worry about focus on selected row ..only when using pollers and timers

        Try
            Dim rowww As Integer = DataGridView2.CurrentRow.Index 'dont even need to switch or parse!!!

            Dim hl As String = linklist.Item(rowww)

            Dim k1 As String = hl.Substring(0, 4)

            DataGridView2.CurrentRow.Selected = True

            If k1 = My.Resources.lmt Then
                WebBrowser1.ScriptErrorsSuppressed = True

                WebBrowser1.Stop()
                If _navigationMutex.WaitOne(10000, False) = True Then
                    Try
                        WebBrowser1.Stop() 'on second thought whatever
                        WebBrowser1.Navigate(hl)

                    Finally
                        _navigationMutex.ReleaseMutex()
                    End Try

                End If

            End If

        Catch ex As Exception
            'For some reason Invalid filter index error in quoteform is thrown when closed tab right after waiting for page to finish loading i.e while using progress bar was still executing

            ToolStripProgressBar2.Value = 100
            ToolStripProgressBar2.Visible = False

            MsgBox(My.Resources.nov, MsgBoxStyle.Exclamation)

        End Try

    End Sub

    Private Sub OnDocumentCompleted(ByVal sender As Object, ByVal e As WebBrowserDocumentCompletedEventArgs)

        If news = 1 Then
            SplitContainer1.BringToFront()
        ElseIf news = 0 Then
            'This works fine within tab2 if you select another row after loading news page once.
            'for some reason removing the webbrowser on startup screws everything else up

            SplitContainer1.SendToBack()
        End If
    End Sub


    Private Sub OnNavigated(ByVal sender As Object, ByVal e As EventArgs)

        Try
            '.exe has stopped working problem arises when clicking(and refresh) cancel with internet explorer when clicking a link..so the new link cant be grabbed
            'You have to add a try catch there's really no hope in making it a real issue.  you can ignore the warning and keep clicking to move on you understand?
            'This is something you cannot control or predict so it is beyond your control.
            'The number one reason the message is caused is lack of patience on the part of the user.

            Dim n As String = WebBrowser1.Url.ToString
            Dim z As Boolean = ToolStripComboBox1.Items.Contains(n)


            Dim w As Boolean = z
            If Not w Then
                ToolStripComboBox1.Items.Add(n) 'copy of history in a toolstrip combo box
            End If

            ToolStripComboBox1.SelectedItem = n
        Catch ex As Exception

        End Try


    End Sub

    Private Sub OnProgressChanged(ByVal sender As Object, ByVal e As WebBrowserProgressChangedEventArgs)

        ToolStripProgressBar2.Maximum = e.MaximumProgress
        ToolStripProgressBar2.Value = Math.Max(e.CurrentProgress, 0)
        If ToolStripProgressBar2.Value = 0 Then
            ToolStripProgressBar2.Visible = False
        Else : Me.ToolStripProgressBar2.Visible = True
        End If

    End Sub


    Private Sub NavigateToHistoryItem(ByVal sender As Object, ByVal e As EventArgs)


        Try
            WebBrowser1.Stop()

            If ToolStripComboBox1.SelectedIndex > 0 Then
                ToolStripButton1.Enabled = True
            Else : ToolStripButton1.Enabled = False
            End If
            If ToolStripComboBox1.SelectedIndex < ToolStripComboBox1.Items.Count - 1 Then
                ToolStripButton2.Enabled = True
            Else : ToolStripButton2.Enabled = False
            End If

            WebBrowser1.ScriptErrorsSuppressed = True
            WebBrowser1.Stop()
            Try
                _navigationMutex.WaitOne(10000, False)
                WebBrowser1.Navigate(ToolStripComboBox1.SelectedItem)
                _navigationMutex.ReleaseMutex()
            Catch ex As Exception

            End Try
        Catch ex As Exception

        End Try
    End Sub

    Private Sub SelectPreviousHistoryItem(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Dim i As Integer = ToolStripComboBox1.SelectedIndex

            ToolStripComboBox1.SelectedIndex = i - 1
        Catch ex As Exception

        End Try


    End Sub

    Private Sub SelectNextHistoryItem(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Dim i As Integer = ToolStripComboBox1.SelectedIndex

            ToolStripComboBox1.SelectedIndex = i + 1
        Catch ex As Exception

        End Try

    End Sub

    Private Sub RefreshSelectedHistoryItem(ByVal sender As Object, ByVal e As EventArgs)

        Try
            WebBrowser1.Stop()

            WebBrowser1.ScriptErrorsSuppressed = True
            WebBrowser1.Stop()
            Try
                _navigationMutex.WaitOne(10000, False)
                WebBrowser1.Navigate(ToolStripComboBox1.SelectedItem)
                _navigationMutex.ReleaseMutex()
            Catch ex As Exception

            End Try
        Catch ex As Exception

        End Try
    End Sub

    Private Sub StopLoading(ByVal sender As Object, ByVal e As EventArgs)
        WebBrowser1.Stop()
        ToolStripProgressBar2.Value = 0
        ToolStripProgressBar2.Visible = False

    End Sub
    Private Sub GoHome(ByVal sender As Object, ByVal e As EventArgs)
        WebBrowser1.Stop()

        WebBrowser1.Stop() 'dc blooper

        WebBrowser1.ScriptErrorsSuppressed = True

        Try
            _navigationMutex.WaitOne(10000, False)
            WebBrowser1.Navigate(My.Resources.lpz)
            _navigationMutex.ReleaseMutex()
        Catch ex As Exception

        End Try


    End Sub
    Private Sub ReloadHome(ByVal sender As Object, ByVal e As EventArgs)
        WebBrowser1.Stop()

        WebBrowser1.Stop() 'dc blooper

        WebBrowser1.ScriptErrorsSuppressed = True
        Try
            _navigationMutex.WaitOne(10000, False)
            WebBrowser1.Navigate(My.Resources.lpz)
            _navigationMutex.ReleaseMutex()
        Catch ex As Exception

        End Try

    End Sub
    Private Sub OpenHomePage(ByVal sender As Object, ByVal e As EventArgs)
        WebBrowser1.Stop()

        WebBrowser1.Stop() 'dc blooper
        WebBrowser1.ScriptErrorsSuppressed = True

        Try

            _navigationMutex.WaitOne(10000, False)

            WebBrowser1.Navigate(My.Resources.lpz)

            _navigationMutex.ReleaseMutex()

        Catch ex As Exception

        End Try

    End Sub

    Private Sub RefreshCurrentSymbol(ByVal sender As Object, ByVal e As EventArgs)
        WebBrowser1.Stop()
        LoadSymbolChart(currentsymbol, currentname)
    End Sub

    Private Sub ResetAndStop(ByVal sender As Object, ByVal e As EventArgs)
        news = 0
        WebBrowser1.Stop()
        LoadPortfolioTable(Me, e)
    End Sub
End Class
