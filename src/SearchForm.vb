''' <summary>
''' The search form: ChartForm hands it the text to look for and the exchange, and may open its
''' fourth tab.
''' </summary>
Public Class SearchForm
    Inherits System.Windows.Forms.Form

    Friend WithEvents TextBox1 As New TextBox()
    Friend WithEvents TabControl1 As New TabControl()
    Public exch As String

    Public Sub New()
        For i As Integer = 1 To 4
            TabControl1.TabPages.Add(New TabPage("TabPage" & i))
        Next
        TextBox1.Dock = DockStyle.Top
        TabControl1.Dock = DockStyle.Fill
        Controls.Add(TabControl1)
        Controls.Add(TextBox1)
    End Sub

End Class
