''' <summary>
''' Covers two ChartForm paths that read files written beside the daily rows. LoadChart redraws the
''' chosen symbol from its intraday file: two profiles, the time converted through FromUnixSeconds
''' to local time, and a summary in Label2. The news button lists the channels in news.xml and
''' builds one feed link per channel.
''' </summary>
Public Class IntradayAndNewsTests

    <Fact>
    Public Sub IntradayChartDrawsTheServedBarsAndTheirSummary()
        WriteDaily("INTRA", Days(120, Function(i) 40 + i * 0.5))
        Dim start As Long = 1796999400
        WriteFile(Environment.GetEnvironmentVariable("QUOTESERVER_DATA"), "intraday", "INTRA.csv",
                  "Time,Close,High,Low,Open,Volume" & vbLf & String.Join(vbLf, Enumerable.Range(0, 20).Select(Function(i) $"{start + 600 * i},{9 + i * 0.25},{10 + i * 0.25},{8 + i * 0.25},{9 + i * 0.25},{100 + i}")))
        Using form = NewForm()
            Assert.Equal(0, Run(Sub() form.LoadSymbolChart("INTRA", "Intra")))
            Assert.Equal(0, Run(Sub() form.LoadChart()))
            Dim chart = form.XyChartNETCtl
            Assert.Equal(2, chart.NumProfiles)
            Assert.Equal(20, chart.Profile(0).NumSamples)
            Assert.Equal(form.FromUnixSeconds(start).ToLocalTime().ToOADate(), chart.ChartData(0, 0))
            Assert.Equal(9, chart.ChartData(0, 1))
            ' The close of bar 19 is 9 + 19 × 0.25 = 13.75, and column 3 holds its volume, 100 +
            ' 19 = 119.
            Assert.Equal(13.75, chart.ChartData(19, 1))
            Assert.Equal(119, chart.ChartData(19, 3))
            ' Closes run from 9 to 13.75: the high and low are taken by value.
            Assert.Equal("Unknow 13.75 9 13.75 9 13.5", form.Label2.Text)
        End Using
    End Sub

    <Fact>
    Public Sub NewsChannelsListTheServedChannels()
        WriteFile(Environment.GetEnvironmentVariable("QUOTESERVER_DATA"), "", "news.xml",
                  "<news><channel title='Markets'><item title='Up' link='http://www.moneyam.com/story/1' date='Fri, 11 Dec 2026 17:00:00 GMT' description='d' /></channel><channel title='Companies' /></news>")
        Using form = NewForm()
            Run(Sub() form.ToolStripButton17.PerformClick())
            Assert.Equal({"Markets", "Companies"}, form.ToolStripComboBox2.Items.Cast(Of String)())
            ' The links are built from each channel's position, 0 and 1, not from the item links
            ' in the file.
            Assert.Equal({"http://www.moneyam.com/feed/0", "http://www.moneyam.com/feed/1"}, form.newschannel.Cast(Of String)())
        End Using
    End Sub

End Class
