Partial Public Class ChartForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Creates the controls and joins their handlers, as the form designer's InitializeComponent
    ''' would.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
        ListBox1 = New ListBox() : ListBox2 = New ListBox() : ListBox3 = New ListBox() : ListBox4 = New ListBox()
        ListBox5 = New ListBox() : ListBox6 = New ListBox() : ListBox7 = New ListBox()
        ComboBox1 = New ComboBox()
        XyChartNETCtl = New XYChartNet.XYChartNETCtl()
        DataGridView1 = New DataGridView() : DataGridView2 = New DataGridView()
        SplitContainer1 = New SplitContainer() : SplitContainer2 = New SplitContainer()
        WebBrowser1 = New WebBrowser()
        Panel1 = New Panel()
        FlowLayoutPanel1 = New FlowLayoutPanel() : FlowLayoutPanel2 = New FlowLayoutPanel()
        Label1 = New Label() : Label2 = New Label() : Label3 = New Label() : Label4 = New Label() : Label5 = New Label()
        Label6 = New Label() : Label7 = New Label() : Label8 = New Label() : Label9 = New Label() : Label10 = New Label()
        Label11 = New Label() : Label12 = New Label() : Label13 = New Label() : Label14 = New Label()
        LinkLabel1 = New LinkLabel() : LinkLabel2 = New LinkLabel() : LinkLabel3 = New LinkLabel()
        HScrollBar1 = New HScrollBar()
        Start = New Button() : Stopbutton = New Button() : Search = New Button()
        Timer1 = New Timer(components) : Timer2 = New Timer(components) : Timer3 = New Timer(components)
        Timer4 = New Timer(components) : Timer5 = New Timer(components) : Timer6 = New Timer(components)
        BackgroundWorker1 = New System.ComponentModel.BackgroundWorker()
        StatusStrip1 = New StatusStrip()
        ToolStripStatusLabel1 = New ToolStripStatusLabel() : ToolStripProgressBar1 = New ToolStripProgressBar()
        ToolStripStatusLabel2 = New ToolStripStatusLabel() : ToolStripProgressBar2 = New ToolStripProgressBar()

        ' The chart's menu: items 0 to 3, 5 and 6 act on the shown symbol.
        ContextMenuStrip1 = New ContextMenuStrip(components)
        ToolStripMenuItem1 = New ToolStripMenuItem("Indicators")
        WMAToolStripMenuItem = New ToolStripMenuItem("WMA")
        FranklinOscillatorToolStripMenuItem = New ToolStripMenuItem("Franklin Oscillator")
        StochasticToolStripMenuItem = New ToolStripMenuItem("Stochastic")
        RelativeStrengthIndexToolStripMenuItem = New ToolStripMenuItem("Relative Strength Index")
        AroonOscillatorToolStripMenuItem = New ToolStripMenuItem("Aroon Oscillator")
        MovingAverageConvergenceDivergenceToolStripMenuItem = New ToolStripMenuItem("Moving Average Convergence Divergence")
        MoneyFlowIndexToolStripMenuItem = New ToolStripMenuItem("Money Flow Index")
        PriceRateOfChangeToolStripMenuItem = New ToolStripMenuItem("Price Rate Of Change")
        ChaikinMoneyFlowToolStripMenuItem = New ToolStripMenuItem("Chaikin Money Flow")
        ToolStripMenuItem1.DropDownItems.AddRange(New ToolStripItem() {WMAToolStripMenuItem, FranklinOscillatorToolStripMenuItem, StochasticToolStripMenuItem, RelativeStrengthIndexToolStripMenuItem, AroonOscillatorToolStripMenuItem, MovingAverageConvergenceDivergenceToolStripMenuItem, MoneyFlowIndexToolStripMenuItem, PriceRateOfChangeToolStripMenuItem, ChaikinMoneyFlowToolStripMenuItem})
        ChangePeriodToolStripMenuItem = New ToolStripMenuItem("Change Period")
        MonthToolStripMenuItem = New ToolStripMenuItem("1 Month")
        MonthsToolStripMenuItem = New ToolStripMenuItem("3 Months")
        MonthsToolStripMenuItem1 = New ToolStripMenuItem("6 Months")
        YearToolStripMenuItem = New ToolStripMenuItem("1 Year")
        YearsToolStripMenuItem = New ToolStripMenuItem("2 Years")
        ChangePeriodToolStripMenuItem.DropDownItems.AddRange(New ToolStripItem() {MonthToolStripMenuItem, MonthsToolStripMenuItem, MonthsToolStripMenuItem1, YearToolStripMenuItem, YearsToolStripMenuItem})
        AddToPortfolioToolStripMenuItem = New ToolStripMenuItem("Add To Portfolio")
        DeleteFromPortfolioToolStripMenuItem = New ToolStripMenuItem("Delete From Portfolio")
        PortfolioStatusToolStripMenuItem = New ToolStripMenuItem("Portfolio Status")
        GraphToolStripMenuItem = New ToolStripMenuItem("Graph")
        TableToolStripMenuItem = New ToolStripMenuItem("Table")
        EditPortfolioToolStripMenuItem = New ToolStripMenuItem("Edit Portfolio")
        PortfolioStatusToolStripMenuItem.DropDownItems.AddRange(New ToolStripItem() {GraphToolStripMenuItem, TableToolStripMenuItem, EditPortfolioToolStripMenuItem})
        AddToWatchlistToolStripMenuItem = New ToolStripMenuItem("Add To Watchlist")
        DeleteFromWatchlistToolStripMenuItem = New ToolStripMenuItem("Delete From Watchlist")
        WatchlistStatusToolStripMenuItem = New ToolStripMenuItem("Watchlist Status")
        GraphToolStripMenuItem1 = New ToolStripMenuItem("Graph")
        TableToolStripMenuItem1 = New ToolStripMenuItem("Table")
        WatchlistStatusToolStripMenuItem.DropDownItems.AddRange(New ToolStripItem() {GraphToolStripMenuItem1, TableToolStripMenuItem1})
        ViewTradebookToolStripMenuItem = New ToolStripMenuItem("View Tradebook")
        GraphToolStripMenuItem2 = New ToolStripMenuItem("Graph")
        TableToolStripMenuItem2 = New ToolStripMenuItem("Table")
        ViewTradebookToolStripMenuItem.DropDownItems.AddRange(New ToolStripItem() {GraphToolStripMenuItem2, TableToolStripMenuItem2})
        BuylistStatusToolStripMenuItem = New ToolStripMenuItem("Buylist Status")
        GraphToolStripMenuItem3 = New ToolStripMenuItem("Graph")
        TableToolStripMenuItem3 = New ToolStripMenuItem("Table")
        BuylistStatusToolStripMenuItem.DropDownItems.AddRange(New ToolStripItem() {GraphToolStripMenuItem3, TableToolStripMenuItem3})
        ContextMenuStrip1.Items.AddRange(New ToolStripItem() {ToolStripMenuItem1, ChangePeriodToolStripMenuItem, AddToPortfolioToolStripMenuItem, DeleteFromPortfolioToolStripMenuItem, PortfolioStatusToolStripMenuItem, AddToWatchlistToolStripMenuItem, DeleteFromWatchlistToolStripMenuItem, WatchlistStatusToolStripMenuItem, ViewTradebookToolStripMenuItem, BuylistStatusToolStripMenuItem})

        ' The table's menu: item 6 opens the table in Excel.
        ContextMenuStrip2 = New ContextMenuStrip(components)
        ViewPortfolioToolStripMenuItem = New ToolStripMenuItem("View Portfolio")
        ViewWatchlistToolStripMenuItem = New ToolStripMenuItem("View Watchlist")
        ViewTradebookToolStripMenuItem1 = New ToolStripMenuItem("View Tradebook")
        ViewBuylistToolStripMenuItem = New ToolStripMenuItem("View Buylist")
        ShowGraphToolStripMenuItem = New ToolStripMenuItem("Show Graph")
        DeleteFromTradebookToolStripMenuItem = New ToolStripMenuItem("Delete From Tradebook")
        OpenInExcelToolStripMenuItem = New ToolStripMenuItem("Open In Excel")
        ContextMenuStrip2.Items.AddRange(New ToolStripItem() {ViewPortfolioToolStripMenuItem, ViewWatchlistToolStripMenuItem, ViewTradebookToolStripMenuItem1, ViewBuylistToolStripMenuItem, ShowGraphToolStripMenuItem, DeleteFromTradebookToolStripMenuItem, OpenInExcelToolStripMenuItem})

        ' The browser's toolbar.
        ToolStrip1 = New ToolStrip()
        ToolStripButton1 = New ToolStripButton("ToolStripButton1") : ToolStripButton2 = New ToolStripButton("ToolStripButton2")
        ToolStripButton3 = New ToolStripButton("ToolStripButton3") : ToolStripButton4 = New ToolStripButton("ToolStripButton4")
        ToolStripButton5 = New ToolStripButton("ToolStripButton5") : ToolStripButton6 = New ToolStripButton("ToolStripButton6")
        ToolStripButton7 = New ToolStripButton("ToolStripButton7") : ToolStripButton8 = New ToolStripButton("ToolStripButton8")
        ToolStripButton9 = New ToolStripButton("ToolStripButton9")
        ToolStripSeparator1 = New ToolStripSeparator() : ToolStripSeparator2 = New ToolStripSeparator()
        ToolStripComboBox1 = New ToolStripComboBox() : ToolStripComboBox2 = New ToolStripComboBox()
        ToolStrip1.Items.AddRange(New ToolStripItem() {ToolStripButton1, ToolStripButton2, ToolStripButton3, ToolStripButton4, ToolStripSeparator1, ToolStripButton5, ToolStripButton6, ToolStripButton7, ToolStripSeparator2, ToolStripButton8, ToolStripButton9, ToolStripComboBox1, ToolStripComboBox2})

        ' The main toolbar, in Panel1.
        ToolStrip2 = New ToolStrip()
        ToolStripButton10 = New ToolStripButton("ToolStripButton10") : ToolStripButton11 = New ToolStripButton("ToolStripButton11")
        ToolStripButton12 = New ToolStripButton("ToolStripButton12") : ToolStripButton13 = New ToolStripButton("ToolStripButton13")
        ToolStripButton14 = New ToolStripButton("ToolStripButton14") : ToolStripButton15 = New ToolStripButton("ToolStripButton15")
        ToolStripButton16 = New ToolStripButton("ToolStripButton16") : ToolStripButton17 = New ToolStripButton("ToolStripButton17")
        ToolStripButton18 = New ToolStripButton("ToolStripButton18") : ToolStripButton19 = New ToolStripButton("ToolStripButton19")
        ToolStripButton20 = New ToolStripButton("ToolStripButton20") : ToolStripButton21 = New ToolStripButton("ToolStripButton21")
        ToolStripButton22 = New ToolStripButton("ToolStripButton22") : ToolStripButton23 = New ToolStripButton("ToolStripButton23")
        ToolStripSeparator3 = New ToolStripSeparator() : ToolStripSeparator4 = New ToolStripSeparator() : ToolStripSeparator5 = New ToolStripSeparator()
        ToolStripSeparator6 = New ToolStripSeparator() : ToolStripSeparator7 = New ToolStripSeparator() : ToolStripSeparator8 = New ToolStripSeparator()
        ToolStripTextBox1 = New ToolStripTextBox()
        ToolStripDropDownButton1 = New ToolStripDropDownButton("ToolStripDropDownButton1")
        MonthToolStripMenuItem1 = New ToolStripMenuItem("1 Month")
        MonthsToolStripMenuItem2 = New ToolStripMenuItem("3 Months")
        MonthsToolStripMenuItem3 = New ToolStripMenuItem("6 Months")
        YearToolStripMenuItem1 = New ToolStripMenuItem("1 Year")
        YearsToolStripMenuItem1 = New ToolStripMenuItem("2 Years")
        ToolStripDropDownButton1.DropDownItems.AddRange(New ToolStripItem() {MonthToolStripMenuItem1, MonthsToolStripMenuItem2, MonthsToolStripMenuItem3, YearToolStripMenuItem1, YearsToolStripMenuItem1})
        ToolStripDropDownButton2 = New ToolStripDropDownButton("ToolStripDropDownButton2")
        FranklinOscillatorToolStripMenuItem1 = New ToolStripMenuItem("Franklin Oscillator")
        StochasticOscillatorToolStripMenuItem = New ToolStripMenuItem("Stochastic Oscillator")
        RelativeStrengthIndexToolStripMenuItem1 = New ToolStripMenuItem("Relative Strength Index")
        AroonOscillatorToolStripMenuItem1 = New ToolStripMenuItem("Aroon Oscillator")
        MACDToolStripMenuItem = New ToolStripMenuItem("MACD")
        MoneyFlowIndexToolStripMenuItem1 = New ToolStripMenuItem("Money Flow Index")
        PriceRateOfChangeToolStripMenuItem1 = New ToolStripMenuItem("Price Rate Of Change")
        ChaikinMoneyFlowToolStripMenuItem1 = New ToolStripMenuItem("Chaikin Money Flow")
        ToolStripDropDownButton2.DropDownItems.AddRange(New ToolStripItem() {FranklinOscillatorToolStripMenuItem1, StochasticOscillatorToolStripMenuItem, RelativeStrengthIndexToolStripMenuItem1, AroonOscillatorToolStripMenuItem1, MACDToolStripMenuItem, MoneyFlowIndexToolStripMenuItem1, PriceRateOfChangeToolStripMenuItem1, ChaikinMoneyFlowToolStripMenuItem1})
        ToolStrip2.Items.AddRange(New ToolStripItem() {ToolStripButton10, ToolStripSeparator3, ToolStripButton11, ToolStripButton12, ToolStripButton13, ToolStripSeparator4, ToolStripButton15, ToolStripButton14, ToolStripButton16, ToolStripButton17, ToolStripSeparator5, ToolStripButton18, ToolStripButton19, ToolStripSeparator6, ToolStripButton20, ToolStripButton21, ToolStripSeparator7, ToolStripDropDownButton1, ToolStripDropDownButton2, ToolStripTextBox1, ToolStripButton22, ToolStripSeparator8, ToolStripButton23})

        ' Layout, for a 1280x1024 screen.
        ClientSize = New Size(1260, 940)
        Text = "ChartForm"
        ComboBox1.SetBounds(5, 32, 140, 24)
        ListBox1.SetBounds(5, 60, 140, 820)
        ListBox2.SetBounds(150, 32, 110, 420)
        ListBox3.SetBounds(150, 460, 110, 420)
        ListBox3.DrawMode = DrawMode.OwnerDrawFixed
        ListBox4.SetBounds(265, 32, 110, 848)
        ListBox5.SetBounds(1135, 32, 120, 280)
        ListBox6.SetBounds(1135, 316, 120, 280)
        ListBox7.SetBounds(1135, 600, 120, 280)
        Panel1.SetBounds(380, 0, 750, 28)
        ToolStrip2.Dock = DockStyle.Fill
        Panel1.Controls.Add(ToolStrip2)
        XyChartNETCtl.SetBounds(380, 32, 750, 848)
        XyChartNETCtl.ContextMenuStrip = ContextMenuStrip1
        DataGridView1.SetBounds(380, 32, 750, 848)
        DataGridView1.ContextMenuStrip = ContextMenuStrip2
        SplitContainer1.SetBounds(380, 32, 750, 848)
        SplitContainer1.Orientation = Orientation.Horizontal
        DataGridView2.Dock = DockStyle.Fill
        SplitContainer1.Panel1.Controls.Add(DataGridView2)
        SplitContainer2.Dock = DockStyle.Fill
        SplitContainer2.Orientation = Orientation.Horizontal
        SplitContainer1.Panel2.Controls.Add(SplitContainer2)
        ToolStrip1.Dock = DockStyle.Fill
        SplitContainer2.Panel1.Controls.Add(ToolStrip1)
        WebBrowser1.Dock = DockStyle.Fill
        SplitContainer2.Panel2.Controls.Add(WebBrowser1)
        Label1.SetBounds(390, 60, 300, 20)
        Label2.SetBounds(390, 80, 500, 20)
        Label4.SetBounds(390, 100, 300, 20)
        Label3.SetBounds(400, 600, 700, 30)
        Label3.Visible = False
        FlowLayoutPanel1.SetBounds(1078, 32, 50, 24)
        FlowLayoutPanel2.SetBounds(1025, 32, 50, 24)
        Label5.AutoSize = True : Label6.AutoSize = True : Label7.AutoSize = True
        FlowLayoutPanel1.Controls.Add(Label7)
        FlowLayoutPanel2.Controls.AddRange(New Control() {Label5, Label6})
        LinkLabel1.SetBounds(1025, 70, 100, 18) : LinkLabel1.Text = "LinkLabel1" : LinkLabel1.Visible = False
        LinkLabel2.SetBounds(1025, 90, 100, 18) : LinkLabel2.Text = "LinkLabel2" : LinkLabel2.Visible = False
        LinkLabel3.SetBounds(1025, 110, 100, 18) : LinkLabel3.Text = "LinkLabel3" : LinkLabel3.Visible = False
        HScrollBar1.SetBounds(420, 470, 600, 10)
        HScrollBar1.Minimum = 0 : HScrollBar1.Maximum = 100
        Label8.SetBounds(5, 884, 140, 20) : Label9.SetBounds(150, 884, 110, 20) : Label10.SetBounds(265, 884, 110, 20)
        Label11.SetBounds(1135, 884, 120, 20) : Label12.SetBounds(380, 884, 240, 20) : Label13.SetBounds(630, 884, 240, 20)
        Label14.SetBounds(880, 884, 240, 20)
        Start.SetBounds(5, 906, 80, 24) : Start.Text = "Start"
        Stopbutton.SetBounds(90, 906, 80, 24) : Stopbutton.Text = "Stop"
        Search.SetBounds(175, 906, 80, 24) : Search.Text = "Search"
        For Each t As Timer In New Timer() {Timer1, Timer2, Timer3, Timer4, Timer5, Timer6}
            t.Interval = 60000
        Next
        StatusStrip1.Items.AddRange(New ToolStripItem() {ToolStripStatusLabel1, ToolStripProgressBar1, ToolStripStatusLabel2, ToolStripProgressBar2})
        ToolStripProgressBar1.Visible = False : ToolStripProgressBar2.Visible = False
        Controls.AddRange(New Control() {Panel1, FlowLayoutPanel1, FlowLayoutPanel2, Label1, Label2, Label3, Label4, LinkLabel1, LinkLabel2, LinkLabel3, HScrollBar1, XyChartNETCtl, DataGridView1, SplitContainer1, ComboBox1, ListBox1, ListBox2, ListBox3, ListBox4, ListBox5, ListBox6, ListBox7, Label8, Label9, Label10, Label11, Label12, Label13, Label14, Start, Stopbutton, Search, StatusStrip1})

        ' The handlers, as shared/WIRING.md lists them.
        AddHandler ListBox1.SelectedIndexChanged, AddressOf OnStockListSelected
        AddHandler ListBox2.SelectedIndexChanged, AddressOf OnBuyListSelected
        AddHandler ListBox3.SelectedIndexChanged, AddressOf OnSellListSelected
        AddHandler ListBox4.SelectedIndexChanged, AddressOf OnIndexListSelected
        AddHandler ListBox5.SelectedIndexChanged, AddressOf OnPortListSelected
        AddHandler ListBox6.SelectedIndexChanged, AddressOf OnWatchListSelected
        AddHandler ListBox7.SelectedIndexChanged, AddressOf OnTrackListSelected
        AddHandler ListBox3.DrawItem, AddressOf DrawHighlightedItem
        AddHandler ComboBox1.SelectedIndexChanged, AddressOf OnSymbolSelected
        AddHandler ToolStripTextBox1.KeyDown, AddressOf OnSearchKeyDown
        AddHandler ToolStripTextBox1.Click, AddressOf ClearSearchBox
        AddHandler Search.Click, AddressOf FindInExchangeFile
        AddHandler ToolStripButton22.Click, AddressOf FindInExchangeFile
        AddHandler BackgroundWorker1.DoWork, AddressOf OnScanDoWork
        AddHandler BackgroundWorker1.ProgressChanged, AddressOf OnScanProgressChanged
        AddHandler Timer1.Tick, AddressOf HandleChartTick
        AddHandler Timer2.Tick, AddressOf CheckAndRefresh
        AddHandler Timer3.Tick, AddressOf RunScheduledRefresh
        AddHandler Timer4.Tick, AddressOf RefreshQuote
        AddHandler Timer5.Tick, AddressOf OnMarketHoursTimer
        AddHandler HScrollBar1.Scroll, AddressOf OnZoomScroll
        AddHandler XyChartNETCtl.MouseWheel, AddressOf OnChartMouseWheel
        AddHandler LinkLabel1.LinkClicked, AddressOf OnIntradayScroll
        Dim modes As EventHandler() = {AddressOf ShowFranklinOscillator, AddressOf ShowStochastic, AddressOf ShowRelativeStrengthIndex, AddressOf ShowAroonOscillator, AddressOf ShowMacd, AddressOf ShowMoneyFlowIndex, AddressOf ShowPriceRateOfChange, AddressOf ShowChaikinMoneyFlow}
        Dim chartItems As ToolStripItem() = {FranklinOscillatorToolStripMenuItem, StochasticToolStripMenuItem, RelativeStrengthIndexToolStripMenuItem, AroonOscillatorToolStripMenuItem, MovingAverageConvergenceDivergenceToolStripMenuItem, MoneyFlowIndexToolStripMenuItem, PriceRateOfChangeToolStripMenuItem, ChaikinMoneyFlowToolStripMenuItem}
        Dim barItems As ToolStripItem() = {FranklinOscillatorToolStripMenuItem1, StochasticOscillatorToolStripMenuItem, RelativeStrengthIndexToolStripMenuItem1, AroonOscillatorToolStripMenuItem1, MACDToolStripMenuItem, MoneyFlowIndexToolStripMenuItem1, PriceRateOfChangeToolStripMenuItem1, ChaikinMoneyFlowToolStripMenuItem1}
        For i As Integer = 0 To modes.Length - 1
            AddHandler chartItems(i).Click, modes(i)
            AddHandler barItems(i).Click, modes(i)
        Next
        AddHandler MonthToolStripMenuItem.Click, AddressOf PlotOneMonth
        AddHandler MonthsToolStripMenuItem.Click, AddressOf PlotThreeMonths
        AddHandler MonthsToolStripMenuItem1.Click, AddressOf PlotSixMonths
        AddHandler YearToolStripMenuItem.Click, AddressOf PlotOneYear
        AddHandler YearsToolStripMenuItem.Click, AddressOf PlotTwoYears
        AddHandler MonthToolStripMenuItem1.Click, AddressOf PlotOneMonthAndSetZoom
        AddHandler MonthsToolStripMenuItem2.Click, AddressOf PlotThreeMonthsAndSetZoom
        AddHandler MonthsToolStripMenuItem3.Click, AddressOf PlotSixMonthsAndSetZoom
        AddHandler YearToolStripMenuItem1.Click, AddressOf PlotOneYearAndSetZoom
        AddHandler YearsToolStripMenuItem1.Click, AddressOf PlotTwoYearsAndSetZoom
        AddHandler TableToolStripMenuItem.Click, AddressOf OnPortfolioTableClick
        AddHandler GraphToolStripMenuItem1.Click, AddressOf OnWatchlistGraphClick
        AddHandler TableToolStripMenuItem1.Click, AddressOf OnWatchlistTableClick
        AddHandler GraphToolStripMenuItem2.Click, AddressOf OnTradebookGraphClick
        AddHandler TableToolStripMenuItem2.Click, AddressOf OnTradebookTableClick
        AddHandler GraphToolStripMenuItem3.Click, AddressOf OnBuylistGraphClick
        AddHandler TableToolStripMenuItem3.Click, AddressOf OnBuylistTableClick
        AddHandler ViewPortfolioToolStripMenuItem.Click, AddressOf ViewPortfolioTable
        AddHandler ViewWatchlistToolStripMenuItem.Click, AddressOf ViewWatchlistTable
        AddHandler ViewTradebookToolStripMenuItem1.Click, AddressOf ViewTradebookTable
        AddHandler ViewBuylistToolStripMenuItem.Click, AddressOf DisableGridAndReload
        AddHandler OpenInExcelToolStripMenuItem.Click, AddressOf ExportGridToExcel
        AddHandler ToolStripButton11.Click, AddressOf OnPortfolioButtonClick
        AddHandler ToolStripButton13.Click, AddressOf OnWatchlistButtonClick
        AddHandler ToolStripButton16.Click, AddressOf OnTradebookButtonClick
        AddHandler ToolStripButton17.Click, AddressOf ViewNewsChannels
        AddHandler ToolStripButton18.Click, AddressOf OnChannelOpenClicked
        AddHandler ToolStripButton19.Click, AddressOf OnShowSettingsClicked
        AddHandler ToolStripButton1.Click, AddressOf SelectPreviousHistoryItem
        AddHandler ToolStripButton2.Click, AddressOf SelectNextHistoryItem
        AddHandler ToolStripButton3.Click, AddressOf RefreshSelectedHistoryItem
        AddHandler ToolStripButton4.Click, AddressOf StopLoading
        AddHandler ToolStripButton5.Click, AddressOf GoHome
        AddHandler ToolStripButton6.Click, AddressOf ReloadHome
        AddHandler ToolStripButton7.Click, AddressOf OpenHomePage
        AddHandler ToolStripButton8.Click, AddressOf RefreshCurrentSymbol
        AddHandler ToolStripButton9.Click, AddressOf ResetAndStop
        AddHandler ToolStripComboBox1.SelectedIndexChanged, AddressOf NavigateToHistoryItem
        AddHandler ToolStripComboBox2.SelectedIndexChanged, AddressOf OnChannelChanged
        AddHandler WebBrowser1.DocumentCompleted, AddressOf OnDocumentCompleted
        AddHandler WebBrowser1.Navigated, AddressOf OnNavigated
        AddHandler WebBrowser1.ProgressChanged, AddressOf OnProgressChanged
        AddHandler DataGridView2.CellClick, AddressOf OpenSelectedLink
        AddHandler DataGridView1.RowPostPaint, AddressOf OnRowPostPaint
    End Sub

End Class
