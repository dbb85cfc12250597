''' <summary>
''' Checks ChartForm's conversions between Date values and Unix seconds, and its trade-book table.
''' One day, one hour, one minute and one second past the epoch give 86400 + 3661 seconds. The table
''' is filled from the layout file written to a fresh working folder, and no message box is shown.
''' Cell 10 holds (close - open) times the shares, so AAA gives (12 - 10) × 100 = 200 and BBB gives
''' (15 - 20) × 50 = -250.
''' </summary>
Public Class ChartFormTests

    <Fact>
    Public Sub UnixSecondsConvertBothWays()
        Dim form As New App.ChartForm()
        Assert.Equal(86400L + 3661L, form.ToUnixSeconds(New Date(1970, 1, 2, 1, 1, 1)))
        Assert.Equal(New Date(2026, 12, 11, 14, 30, 0), form.FromUnixSeconds(1796999400L))
    End Sub

    <Fact>
    Public Sub StartsWithItsControlsJoined()
        WorkingFolder()
        File.WriteAllText("default..xml", "<tradebook>" &
            "<layout><TICKER>AAA</TICKER><NAME>Alpha</NAME><cl2>1/5/2026</cl2><cl1>1/15/2026</cl1><maximum>1/5/2026</maximum><minimum>1/15/2026</minimum><open>10</open><close>12</close><max>100</max><min>100</min></layout>" &
            "<layout><TICKER>BBB</TICKER><NAME>Beta</NAME><cl2>2/1/2026</cl2><cl1>2/11/2026</cl1><maximum>2/1/2026</maximum><minimum>2/11/2026</minimum><open>20</open><close>15</close><max>50</max><min>50</min></layout>" &
            "</tradebook>")
        Using form = NewForm()
            Assert.Equal(0, Run(Sub() form.TableToolStripMenuItem2.PerformClick()))
            Dim grid = form.DataGridView1
            Assert.Equal("AAA", grid.Rows(0).Cells(0).Value)
            Assert.Equal("200", grid.Rows(0).Cells(10).Value)
            Assert.Equal("-250", grid.Rows(1).Cells(10).Value)
            ' -50 is the sum of those two rows, 200 + (-250).
            Assert.Equal("-50", grid.Rows(3).Cells(10).Value)
            Assert.Equal("-2.5$", grid.Rows(4).Cells(10).Value)
        End Using
    End Sub

End Class
