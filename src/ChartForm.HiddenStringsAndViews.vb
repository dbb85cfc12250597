Partial Public Class ChartForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Labels of the instruments chart (PlotInstrumentsChart reads items 5, 6 and 7). The texts are
    ''' hidden, so each index holds an empty String.
    ''' </summary>
    Private ArrayList1 As New System.Collections.ArrayList(New String() {"", "", "", "", "", "", "", ""})

    ''' <summary>
    ''' The lookup of the form's hidden strings. Its table is not part of this program, so every
    ''' index gives an empty String.
    ''' </summary>
    Private Function d(ByVal index As Integer) As String
        Return ""
    End Function

    ' The views these opened are not part of this program.
    Private Sub OpenDetailsView(ByVal sender As System.Object, ByVal e As System.EventArgs)
    End Sub

    Private Sub OpenSummaryView(ByVal sender As System.Object, ByVal e As System.EventArgs)
    End Sub

    Private Sub OpenListView(ByVal sender As System.Object, ByVal e As System.EventArgs)
    End Sub

    Private Sub OpenNotesView(ByVal sender As System.Object, ByVal e As System.EventArgs)
    End Sub

    Private Sub OpenOptionsView(ByVal sender As System.Object, ByVal e As System.EventArgs)
    End Sub

End Class
