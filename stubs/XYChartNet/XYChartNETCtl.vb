' Stand-in for the outside XYChartNet chart control, which can't be had here. It holds the
' settings the program gives it and draws the title, each profile's samples as a line, the
' Y stacks and a legend of the profile labels. Every other property is only held.
Namespace XYChartNet

    Public Class XYChartNETCtl
        Inherits Control

        Public Enum FormatStyles
            _UNDEFINED = 0
            DateTime = 1
            DateTimeFormatStyle = 1
            DateTimeMode = 1
            dateTime4 = 1
            HoursMin = 2
            OneDecimal = 3
        End Enum

        Public Enum GradientOptions
            Gradient2 = 2
        End Enum

        Public Enum LineOptions
            None = 0
            NoLine = 0
            LineOff = 0
            Line = 1
            SolidLine = 1
            LineOn = 1
            Dot = 2
        End Enum

        Public Enum OrientationOptions
            Horizontal = 0
        End Enum

        Public Enum PositionOptions
            Top = 0
        End Enum

        Public Enum ScaleModes
            Automatic = 0
            AutoScaled = 0
            MinMax = 0
            Custom = 0
            Date_ScaleMode = 0
            Manual = 1
        End Enum

        Public Enum StyleOptions
            NormalStyle = 1
            Solid = 1
        End Enum

        Public Enum WidthOptions
            Verythin = 1
            WidthThinest = 1
            Thin3 = 1
            ThinLine = 2
            Width2 = 2
            Medium = 2
            Width3 = 3
            ThickLine = 3
            LINEWIDTH_3 = 3
        End Enum

        ''' <summary>The value that marks a sample with no value.</summary>
        Private Const Gap As Double = 1.79E+308

        Public Property NumProfiles As Integer
        Public Property NumXScales As Integer = 1
        Public Property NumYScales As Integer = 1
        Public Property NumYStacks As Integer = 1
        Public Property YStacking As Boolean
        Public Property ChartData As Double(,)
        Public Property ZoomWindowColor As Color
        Public ReadOnly Property LogEvent As New LogSettings
        Public ReadOnly Property Title As New TitleSettings
        Public ReadOnly Property Gradient As New GradientSettings
        Public ReadOnly Property Plot As New PlotSettings
        Public ReadOnly Property Toolbar As New ToolbarSettings
        Public ReadOnly Property Legend As New LegendSettings
        Public ReadOnly Property Crosshairs As New CrosshairSettings

        Private ReadOnly _xAxes As New List(Of Axis)
        Private ReadOnly _yAxes As New List(Of Axis)
        Private ReadOnly _yStacks As New List(Of YStackSettings)
        Private ReadOnly _profiles As New List(Of ProfileSettings)

        Public Function XAxis(ByVal i As Integer) As Axis
            Return Item(_xAxes, i)
        End Function

        Public Function YAxis(ByVal i As Integer) As Axis
            Return Item(_yAxes, i)
        End Function

        Public Function YStack(ByVal i As Integer) As YStackSettings
            Return Item(_yStacks, i)
        End Function

        Public Function Profile(ByVal i As Integer) As ProfileSettings
            Return Item(_profiles, i)
        End Function

        Private Shared Function Item(Of T As New)(ByVal list As List(Of T), ByVal i As Integer) As T
            While list.Count <= i
                list.Add(New T)
            End While
            Return list(i)
        End Function

        Public Sub New()
            SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw, True)
            BackColor = Color.White
        End Sub

        ''' <summary>The samples of profile p that have a value, as points (x, y).</summary>
        Private Function Samples(ByVal p As Integer) As List(Of PointF)
            Dim points As New List(Of PointF)
            If ChartData Is Nothing OrElse 2 * p + 1 > ChartData.GetUpperBound(1) Then Return points
            Dim last As Integer = Math.Min(Profile(p).NumSamples, ChartData.GetUpperBound(0) + 1) - 1
            For row As Integer = 0 To last
                Dim x As Double = ChartData(row, 2 * p)
                Dim y As Double = ChartData(row, 2 * p + 1)
                If x < Gap AndAlso y < Gap Then points.Add(New PointF(CSng(x), CSng(y)))
            Next
            Return points
        End Function

        ''' <summary>The range a scale shows: its manual minimum and maximum, or the data's.</summary>
        Private Shared Function Range(ByVal scale As ScaleSettings, ByVal values As IEnumerable(Of Single)) As Double()
            If scale.ScaleMode = ScaleModes.Manual Then Return {scale.ScaleManualMin, scale.ScaleManualMax}
            Dim low As Double = Double.MaxValue, high As Double = Double.MinValue
            For Each v As Single In values
                low = Math.Min(low, v)
                high = Math.Max(high, v)
            Next
            If low > high Then Return {0, 1}
            If low = high Then Return {low - 1, high + 1}
            Return {low, high}
        End Function

        ''' <summary>The stack that holds Y scale s: stacks take their NumYScales scales in turn.</summary>
        Private Function StackOf(ByVal s As Integer) As Integer
            If Not YStacking Then Return 0
            Dim first As Integer = 0
            For k As Integer = 0 To NumYStacks - 1
                first += Math.Max(1, YStack(k).NumYScales)
                If s < first Then Return k
            Next
            Return NumYStacks - 1
        End Function

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim g As Graphics = e.Graphics
            Dim top As Integer = 4
            If Not String.IsNullOrEmpty(Title.Label) Then
                Dim font As Font = If(Title.Font, Me.Font)
                Using brush As New SolidBrush(Title.Color)
                    g.DrawString(Title.Label, font, brush, 4, top)
                End Using
                top += CInt(g.MeasureString(Title.Label, font).Height) + 4
            End If
            If Legend.Visible Then
                Dim x As Single = 4
                For p As Integer = 0 To NumProfiles - 1
                    If Not String.IsNullOrEmpty(Profile(p).Label) Then
                        Using brush As New SolidBrush(Profile(p).LineColor)
                            g.DrawString(Profile(p).Label, Me.Font, brush, x, top)
                        End Using
                        x += g.MeasureString(Profile(p).Label, Me.Font).Width + 8
                    End If
                Next
                top += Me.Font.Height + 4
            End If
            Dim plot As New Rectangle(40, top, Math.Max(1, Width - 80), Math.Max(1, Height - top - 20))
            Dim stacks As Integer = If(YStacking, Math.Max(1, NumYStacks), 1)
            Dim bands(stacks - 1) As Rectangle
            Dim y0 As Integer = plot.Top
            For k As Integer = 0 To stacks - 1
                Dim share As Double = If(YStacking, YStack(k).HeightPercentage / 100.0, 1.0)
                bands(k) = New Rectangle(plot.Left, y0, plot.Width, Math.Max(1, CInt(plot.Height * share)))
                y0 += bands(k).Height
                g.DrawRectangle(Pens.Gray, bands(k))
            Next
            For p As Integer = 0 To NumProfiles - 1
                Dim prof As ProfileSettings = Profile(p)
                Dim points As List(Of PointF) = Samples(p)
                If points.Count < 2 OrElse prof.LineOption = LineOptions.None Then Continue For
                Dim xs As New List(Of Single), ys As New List(Of Single)
                For q As Integer = 0 To NumProfiles - 1
                    If Profile(q).XScale = prof.XScale Then xs.AddRange(Samples(q).ConvertAll(Function(pt) pt.X))
                    If Profile(q).YScale = prof.YScale Then ys.AddRange(Samples(q).ConvertAll(Function(pt) pt.Y))
                Next
                Dim xr As Double() = Range(XAxis(prof.XScale).Scale, xs)
                Dim yr As Double() = Range(YAxis(prof.YScale).Scale, ys)
                Dim band As Rectangle = bands(Math.Min(StackOf(prof.YScale), stacks - 1))
                Dim screen As PointF() = points.ConvertAll(Function(pt) New PointF(
                    CSng(band.Left + (pt.X - xr(0)) / (xr(1) - xr(0)) * band.Width),
                    CSng(band.Bottom - (pt.Y - yr(0)) / (yr(1) - yr(0)) * band.Height))).ToArray()
                Using pen As New Pen(prof.LineColor, Math.Max(1, CInt(prof.LineWidth)))
                    g.SetClip(band)
                    g.DrawLines(pen, screen)
                    g.ResetClip()
                End Using
            Next
        End Sub

        Public Class LogSettings
            Public Property DisplayErrorMsg As Boolean
        End Class

        Public Class TitleSettings
            Public Property Font As Font
            Public Property Color As Color = Color.Black
            Public Property Label As String
        End Class

        Public Class GradientSettings
            Public Property GradientOption As GradientOptions
            Public Property StartColor As Color
            Public Property EndColor As Color
            Public Property Orientation As OrientationOptions
        End Class

        Public Class BorderSettings
            Public Property LineOption As LineOptions
        End Class

        Public Class PlotSettings
            Public Property Transparent As Boolean
            Public ReadOnly Property Border As New BorderSettings
        End Class

        Public Class ToolbarSettings
            Public Property Visible As Boolean
            Public Property BackColor As Color
            Public Property Dock As PositionOptions
        End Class

        Public Class LegendSettings
            Public Property Visible As Boolean
            Public Property BorderVisible As Boolean
            Public Property YScaleVisible As Boolean
        End Class

        Public Class CrosshairSettings
            Public Property YCoordInLegend As Boolean
            Public Property Color As Color
            Public Property Width As WidthOptions
            Public Property CoordsBackcolor As Color
            Public Property HorizontalVisible As Boolean
            Public Property VerticalVisible As Boolean
        End Class

        Public Class GridSettings
            Public Property LineOption As LineOptions
            Public Property LineColor As Color
            Public Property LineWidth As WidthOptions
        End Class

        Public Class ScaleSettings
            Public Property FormatStyle As FormatStyles
            Public Property ScaleMode As ScaleModes
            Public Property DateTimeFormat As String
            Public Property Label As String
            Public Property LabelVertical As String
            Public Property LabelColor As Color
            Public Property TicksColor As Color
            Public Property Visible As Boolean
            Public Property ScaleManualMin As Double
            Public Property ScaleManualMax As Double
        End Class

        Public Class Axis
            Public ReadOnly Property Grid As New GridSettings
            Public ReadOnly Property Scale As New ScaleSettings
        End Class

        Public Class YStackSettings
            Public Property HeightPercentage As Integer
            Public Property NumYScales As Integer
        End Class

        Public Class ProfileSettings
            Public Property XScale As Integer
            Public Property YScale As Integer
            Public Property LineOption As LineOptions = LineOptions.Line
            Public Property LineWidth As WidthOptions = WidthOptions.Verythin
            Public Property LineStyle As StyleOptions
            Public Property MarkerOption As LineOptions
            Public Property LineColor As Color = Color.Black
            Public Property NumSamples As Integer
            Public Property Label As String
        End Class

    End Class

End Namespace
