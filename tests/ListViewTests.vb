''' <summary>
''' Fills ChartForm's grid and chart from the list files in a fresh working folder. Each row takes
''' its prices from the served daily rows and is compared with values worked out from those rows. A
''' symbol with no served rows still gets a row, with its price cells empty. Empty lists must each
''' show one message box. Export to Excel must write a header line plus one line per grid row to
''' Console.Out.
''' </summary>
Public Class ListViewTests

    <Fact>
    Public Sub BuyListTableShowsTheServedLatestPrices()
        WorkingFolder()
        WriteDaily("BUYA", Days(120, Function(i) 40 + i * 0.5))
        ' All four entries except GONE use BUYA, whose closes run 40 + i/2, so 99 is the close
        ' before the newest and 99.5 the newest.
        File.WriteAllText("gridfile.xml", "<grid>" &
            "<kjgrid><gridsymbol>BUYA</gridsymbol><gridsdate>Buy A</gridsdate><gridedate>12/1/2026</gridedate><gridstatus>80</gridstatus></kjgrid>" &
            "<kjgrid><gridsymbol>GONE</gridsymbol><gridsdate>Gone</gridsdate><gridedate>12/1/2026</gridedate><gridstatus>10</gridstatus></kjgrid>" &
            "<kjgrid><gridsymbol>BUYA</gridsymbol><gridsdate>Down</gridsdate><gridedate>12/1/2026</gridedate><gridstatus>200</gridstatus></kjgrid>" &
            "<kjgrid><gridsymbol>BUYA</gridsymbol><gridsdate>Today</gridsdate><gridedate>12/11/2026</gridedate><gridstatus>200</gridstatus></kjgrid></grid>")
        Using form = NewForm()
            Assert.Equal(0, Run(Sub() form.TableToolStripMenuItem3.PerformClick()))
            Dim row = form.DataGridView1.Rows(0).Cells
            Assert.Equal("BUYA", row(0).Value)
            ' The count includes both the entry date and the newest day.
            Assert.Equal("11", row(4).Value)
            Assert.Equal("99", row(5).Value)
            Assert.Equal("99.5", row(6).Value)
            ' The change is 0.5 / 99 × 100 = 0.505, shown as 0.51.
            Assert.Equal("0.51", row(9).Value)
            ' The gain is (99.5 - 80) / 80 × 100 = 24.375, shown to one place with a dollar sign.
            Assert.Equal("24.4$", row(10).Value)
            Assert.Equal("GONE", form.DataGridView1.Rows(1).Cells(0).Value)
            ' GONE has no served rows, so its latest price stays an empty string.
            Assert.Equal("", form.DataGridView1.Rows(1).Cells(6).Value)
            ' Each row takes its own colour: a loss is red, a first day green.
            Assert.Equal(Color.FromArgb(255, 215, 215), form.DataGridView1.Rows(2).DefaultCellStyle.BackColor)
            Assert.Equal(Color.FromArgb(230, 255, 230), form.DataGridView1.Rows(3).DefaultCellStyle.BackColor)
        End Using
    End Sub

    <Fact>
    Public Sub InstrumentsChartHasAProfileForEachInstrument()
        WorkingFolder()
        WriteDaily("INSA", Days(120, Function(i) 40 + i * 0.5))
        ' Seven instruments, six of them on a symbol with no served rows.
        File.WriteAllText("LicAndSettings.xml", "<settings>" &
            "<INSTR><NAME>First</NAME><PAR>INSA</PAR><CMENT>12/2/2026</CMENT><PNAM>a</PNAM><COL>50</COL><UNI>1</UNI></INSTR>" &
            String.Concat(Enumerable.Repeat("<INSTR><NAME>Second</NAME><PAR>NONE</PAR><CMENT>12/2/2026</CMENT><PNAM>b</PNAM><COL>50</COL><UNI>1</UNI></INSTR>", 6)) & "</settings>")
        Using form = NewForm()
            Assert.Equal(0, Run(Sub() form.GraphToolStripMenuItem3.PerformClick()))
            Dim chart = form.XyChartNETCtl
            ' Each instrument gets its own profile, including the six with no data.
            Assert.Equal(7, chart.NumProfiles)
            Assert.Equal(255, chart.Profile(6).LineColor.A)
            Assert.Equal("First", chart.Profile(0).Label)
            Assert.Equal(10, chart.ChartData(1, 0))
            Assert.Equal(99, chart.ChartData(1, 1), 6)
            Assert.Equal(1, chart.ChartData(1, 2))
            Assert.Equal(0, chart.ChartData(1, 3))
        End Using
        WorkingFolder()
        Using form = NewForm()
            ' A working folder without this file shows one message box and leaves ChartData
            ' Nothing.
            Assert.Equal(1, Run(Sub() form.GraphToolStripMenuItem3.PerformClick()))
            Assert.Null(form.XyChartNETCtl.ChartData)
        End Using
    End Sub

    <Fact>
    Public Sub EmptyListsTakeTheirEmptyBranch()
        WorkingFolder()
        Using form = NewForm()
            Assert.Equal(1, Run(Sub() form.TableToolStripMenuItem.PerformClick()))
            ' An empty list still binds one row, of the list's entry type.
            Assert.Equal(GetType(OpenPosition), form.DataGridView1.Rows(0).DataBoundItem.GetType())
            Assert.Equal(1, Run(Sub() form.TableToolStripMenuItem1.PerformClick()))
            Assert.Equal(GetType(WatchlistEntry), form.DataGridView1.Rows(0).DataBoundItem.GetType())
            Assert.Equal(1, Run(Sub() form.GraphToolStripMenuItem1.PerformClick()))
            Assert.Equal(1, Run(Sub() form.GraphToolStripMenuItem2.PerformClick()))
            Assert.Null(form.XyChartNETCtl.ChartData)
        End Using
    End Sub

    <Fact>
    Public Sub OpenInExcelPutsTheHeaderAndEveryRowInTheSheet()
        WorkingFolder()
        File.WriteAllText("default..xml", "<tradebook><layout><TICKER>AAA</TICKER><NAME>Alpha</NAME><cl2>1/5/2026</cl2><cl1>1/15/2026</cl1>" &
            "<maximum>1/5/2026</maximum><minimum>1/15/2026</minimum><open>10</open><close>12</close><max>100</max><min>100</min></layout></tradebook>")
        Using form = NewForm()
            Run(Sub() form.TableToolStripMenuItem2.PerformClick())
            Dim sheet As New StringWriter()
            Dim console As TextWriter = System.Console.Out
            ' The export writes to Console.Out, so the test captures it in a StringWriter.
            System.Console.SetOut(sheet)
            Try
                Assert.Equal(0, Run(Sub() form.OpenInExcelToolStripMenuItem.PerformClick()))
            Finally
                ' Restored in Finally, so that later tests write to the real console even if the
                ' click throws.
                System.Console.SetOut(console)
            End Try
            Dim lines As String() = sheet.ToString().Split({Environment.NewLine}, StringSplitOptions.RemoveEmptyEntries)
            Assert.Equal("Symbol,Name,Purchase_Date,Purchase_Price,Purchase_Quantity,Selling_Date,Selling_Price,Shares_Sold,No_of_Days,Percentage_Change,Profit_Loss", lines(0))
            ' 20$ is (12 - 10) / 10 × 100; 200 is the profit on 100 shares.
            Assert.Equal("AAA,Alpha,1/5/2026,10,100,1/15/2026,12,100,11,20$,200", lines(1))
            Assert.Equal(form.DataGridView1.Rows.Count + 1, lines.Length)
        End Using
    End Sub

End Class
