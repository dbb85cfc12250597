' ChartForm is a Windows Forms window built around a chart control, list boxes, data grids, a web
' browser, tool strips, context menus, six UI timers and a background worker, together with the
' instance state its event handlers share. Construction runs every field initializer in
' declaration order and then calls InitializeComponent, so the lists, the XML document and the
' font collection already exist when controls are built. All state lives in instance fields,
' mostly untyped ArrayLists and Object values, and the Public ones can also be read and changed by
' other classes. Disposal releases the component container first and always finishes by disposing
' the base Form.
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ChartForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Try/Finally makes the base Dispose run even when disposing the container throws, so
        ' the window handle and child controls are still released.
        Try
            ' Other managed objects are touched only when disposing is True; on the finalizer path
            ' (False) they may already have been finalized. components has no initializer and
            ' stays Nothing unless something assigns it, which is what the null check covers.
            If disposing AndAlso components IsNot Nothing Then
                ' Disposing the container disposes every component that was added to it.
                components.Dispose()
            End If
        Finally
            ' Form's own Dispose disposes the controls in its Controls collection and destroys the
            ' window handle, so this call must not be skipped.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets handlers bind with a Handles clause; assigning a new instance to one of
    ''' these fields moves those handlers to it, and assigning Nothing detaches them. Friend access
    ''' means any code in the same assembly can reach these controls directly.
    ''' </summary>
    Friend WithEvents ListBox1 As System.Windows.Forms.ListBox
    Friend WithEvents XyChartNETCtl As XYChartNet.XYChartNETCtl
    Friend WithEvents Start As System.Windows.Forms.Button
    Friend WithEvents ListBox2 As System.Windows.Forms.ListBox
    Friend WithEvents ListBox3 As System.Windows.Forms.ListBox
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    ''' <summary>
    ''' A ToolStripProgressBar throws ArgumentOutOfRangeException when Value is set outside Minimum
    ''' to Maximum; with the default range 0 to 100, setting 150 fails.
    ''' </summary>
    Friend WithEvents ToolStripProgressBar1 As System.Windows.Forms.ToolStripProgressBar
    ''' <summary>
    ''' DoWork is raised on a thread-pool thread, so it must not touch the controls on this form.
    ''' Updates belong in ProgressChanged or RunWorkerCompleted, which run on the thread that
    ''' started the worker. ReportProgress throws unless WorkerReportsProgress is True, and
    ''' CancelAsync throws unless WorkerSupportsCancellation is True.
    ''' </summary>
    Friend WithEvents BackgroundWorker1 As System.ComponentModel.BackgroundWorker
    Friend WithEvents Stopbutton As System.Windows.Forms.Button
    Friend WithEvents ToolStripStatusLabel1 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStripProgressBar2 As System.Windows.Forms.ToolStripProgressBar
    Friend WithEvents Search As System.Windows.Forms.Button
    Friend WithEvents ListBox4 As System.Windows.Forms.ListBox
    Friend WithEvents Portfolio As System.Windows.Forms.Button
    Friend WithEvents ListBox5 As System.Windows.Forms.ListBox
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents WMAToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FranklinOscillatorToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents StochasticToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RelativeStrengthIndexToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AroonOscillatorToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MovingAverageConvergenceDivergenceToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MoneyFlowIndexToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PriceRateOfChangeToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ChaikinMoneyFlowToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AddToPortfolioToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DeleteFromPortfolioToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PortfolioStatusToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EditPortfolioToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' A Forms Timer raises Tick on the UI thread through the message loop. A long Tick handler on
    ''' any of the six timers freezes the window and holds back the other timers' ticks. A timer
    ''' ticks only while Enabled is True.
    ''' </summary>
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents ListBox6 As System.Windows.Forms.ListBox
    Friend WithEvents AddToWatchlistToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DeleteFromWatchlistToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents WatchlistStatusToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Timer2 As System.Windows.Forms.Timer
    Friend WithEvents DataGridView1 As System.Windows.Forms.DataGridView
    Friend WithEvents ContextMenuStrip2 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ShowGraphToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ViewTradebookToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DeleteFromTradebookToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents GraphToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TableToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ViewPortfolioToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ViewWatchlistToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ViewTradebookToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents GraphToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TableToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Timer3 As System.Windows.Forms.Timer
    Friend WithEvents ChangePeriodToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MonthToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MonthsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents YearToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents YearsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MonthsToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripStatusLabel2 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents OpenInExcelToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents GraphToolStripMenuItem2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TableToolStripMenuItem2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents FlowLayoutPanel1 As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Timer4 As System.Windows.Forms.Timer
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents FlowLayoutPanel2 As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents LinkLabel1 As System.Windows.Forms.LinkLabel
    Friend WithEvents Timer5 As System.Windows.Forms.Timer
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents DataGridView2 As System.Windows.Forms.DataGridView
    ''' <summary>
    ''' The browser control requires a single-threaded-apartment thread, so it can only be created
    ''' and used from the UI thread.
    ''' </summary>
    Friend WithEvents WebBrowser1 As System.Windows.Forms.WebBrowser
    Friend WithEvents SplitContainer2 As System.Windows.Forms.SplitContainer
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripButton1 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton2 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripComboBox1 As System.Windows.Forms.ToolStripComboBox
    Friend WithEvents ToolStripButton3 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton4 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripButton5 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton6 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton7 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripButton8 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton9 As System.Windows.Forms.ToolStripButton
    Friend WithEvents LinkLabel2 As System.Windows.Forms.LinkLabel
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents ToolStrip2 As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripButton10 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripButton11 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton12 As System.Windows.Forms.ToolStripButton
    Friend WithEvents BuylistStatusToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents GraphToolStripMenuItem3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TableToolStripMenuItem3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ViewBuylistToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripButton13 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripButton15 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton14 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton16 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton17 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripButton18 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton19 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripButton20 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton21 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator7 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripDropDownButton1 As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents MonthToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MonthsToolStripMenuItem2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MonthsToolStripMenuItem3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents YearToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents YearsToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripDropDownButton2 As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents FranklinOscillatorToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents StochasticOscillatorToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RelativeStrengthIndexToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AroonOscillatorToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MACDToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MoneyFlowIndexToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PriceRateOfChangeToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ChaikinMoneyFlowToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripTextBox1 As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents ToolStripButton22 As System.Windows.Forms.ToolStripButton
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents ToolStripSeparator8 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripComboBox2 As System.Windows.Forms.ToolStripComboBox
    Friend WithEvents ToolStripMenuItem2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LinkLabel3 As System.Windows.Forms.LinkLabel
    ''' <summary>
    ''' User scrolling tops out below Maximum: the highest reachable Value is Maximum − LargeChange
    ''' + 1. With Minimum 0, Maximum 100 and LargeChange 10, dragging stops at 91, although code can
    ''' still set Value up to 100.
    ''' </summary>
    Friend WithEvents HScrollBar1 As System.Windows.Forms.HScrollBar
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents ListBox7 As System.Windows.Forms.ListBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents Button4 As System.Windows.Forms.Button
    Friend WithEvents ComboBox1 As System.Windows.Forms.ComboBox
    Friend WithEvents ToolStripButton23 As System.Windows.Forms.ToolStripButton
    ''' <summary>
    ''' Like the other timers, this one only ticks on the UI thread, while the form's message loop
    ''' runs.
    ''' </summary>
    Friend WithEvents Timer6 As System.Windows.Forms.Timer

    ''' <summary>
    ''' Declared as Object, so it holds a boxed Integer 100 and any arithmetic on it is late-bound,
    ''' resolved at runtime. Because it is Public, another class may store a value of another type,
    ''' and a non-numeric value fails only when it is used. _dayCount copies it once during
    ''' construction, so later changes here do not reach _dayCount.
    ''' </summary>
    Public numdata As Object = 100
    ''' <summary>
    ''' These Object fields start as boxed Integers; comparisons such as pstop = 1 convert at
    ''' runtime, and assigning one to an Integer compiles only with Option Strict Off.
    ''' </summary>
    Private emax As Object = 75
    Private pstop As Object = 0
    Private intra As Object = 0
    Private news As Object = 0
    Private buystat As Object = 0
    Private tabletop As Object = 0
    ''' <summary>
    ''' Unlike the Object fields above, nplot and prot are typed Integer, so misuse shows up at
    ''' compile time.
    ''' </summary>
    Private nplot As Integer = 2
    Private prot As Integer = 0
    ''' <summary>
    ''' The two-dimensional array has no initializer and stays Nothing until allocated; indexing it
    ''' first throws NullReferenceException. Once allocated, GetLength(0) and GetLength(1) give its
    ''' two sizes.
    ''' </summary>
    Private DataArray As Double(,)
    ''' <summary>
    ''' Every ArrayList starts empty with each form instance and holds Object, so items read back
    ''' need a conversion. The lists are not linked to each other, so if entries in two lists must
    ''' line up by index, every add and remove has to keep them aligned.
    ''' </summary>
    Private stockname As New System.Collections.ArrayList()
    ''' <summary>
    ''' This list is Public, so other classes can change it. ArrayList does no locking, so using it
    ''' from DoWork while the UI thread also uses it needs outside synchronization.
    ''' </summary>
    Public stocksymbol As New System.Collections.ArrayList()
    Private portname As New System.Collections.ArrayList()
    Private portsymbol As New System.Collections.ArrayList()
    Private buylist As New System.Collections.ArrayList()
    Private selllist As New System.Collections.ArrayList()
    Private buyname As New System.Collections.ArrayList()
    Private buydate As New System.Collections.ArrayList()
    Private buyprice As New System.Collections.ArrayList()
    Private sellname As New System.Collections.ArrayList()
    Private indexsymbol As New System.Collections.ArrayList()
    Private intradata As New System.Collections.ArrayList()
    Private indexname As New System.Collections.ArrayList()
    Private database As New System.Collections.ArrayList()
    ''' <summary>
    ''' currentsymbol and currentname start as Nothing; calling a member such as Length before
    ''' either is assigned throws NullReferenceException.
    ''' </summary>
    Public currentsymbol As String
    Public currentname As String
    Private watchsymbol As New System.Collections.ArrayList()
    Private watchname As New System.Collections.ArrayList()
    Private titlelist As New System.Collections.ArrayList()
    Private newsdate As New System.Collections.ArrayList()
    Private linklist As New System.Collections.ArrayList()
    Private descrip As New System.Collections.ArrayList()
    ''' <summary>
    ''' This list is Public as well, so its contents can be changed from outside this form.
    ''' </summary>
    Public newschannel As New System.Collections.ArrayList()
    Private tbook As New System.Collections.ArrayList()
    Private tname As New System.Collections.ArrayList()
    ''' <summary>
    ''' All of these String fields start as Nothing, not as text.
    ''' </summary>
    Private filename As String
    Private eodprice As String
    Private exchange As String
    Private labpchn As String
    Private labexchn As String
    Private lcount As String
    Private lablast As String
    Private labopen As String
    Private labhigh As String
    Private lablow As String
    Private labpre As String
    Private labchn As String
    ''' <summary>
    ''' These Double fields have no initializer and start at 0.0.
    ''' </summary>
    Private franklin1 As Double
    Private fastoc As Double
    Private slowstoc As Double
    Private rsindex As Double
    Private rsindex1 As Double
    Private aroos As Double
    Private aroos1 As Double
    Private macdata As Double
    Private macsig As Double
    Private mfindex As Double
    Private mfindex1 As Double
    Private prate As Double
    Private prate1 As Double
    Private cmflow As Double
    Private cmflow1 As Double
    ''' <summary>
    ''' _dayCount, the number of days the chart shows, starts at numdata; nodintra starts at 0.
    ''' </summary>
    Private _dayCount As Integer = numdata
    Private nodintra As Integer
    ''' <summary>
    ''' numbase has no initializer, so it is Nothing until assigned, and every use of it is
    ''' late-bound.
    ''' </summary>
    Private numbase As Object
    ''' <summary>
    ''' Field initializers run before the constructor body, so both objects already exist when InitializeComponent()
    ''' is called.
    ''' </summary>
    Private _xmlDoc As New System.Xml.XmlDocument()
    ''' <summary>
    ''' The collection starts with no font families; fonts become available through Families only
    ''' after they are added from a file or from memory.
    ''' </summary>
    Private _fontCollection As New System.Drawing.Text.PrivateFontCollection()

    ''' <summary>
    ''' The constructor does no work of its own beyond calling InitializeComponent(). Every field above has already
    ''' been initialized by the time that call runs.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

End Class
