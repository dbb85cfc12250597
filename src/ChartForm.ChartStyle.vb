' Sets up the look of the XyChartNETCtl chart: title font and colour, a white background gradient,
' a transparent borderless plot, a top-docked toolbar, a legend, lime crosshairs, dotted green
' grids, and automatic scaling for the first X and Y axes. Before styling, it resets tabletop to
' zero and brings HScrollBar1 to the front.
Imports System.Math
Imports System.Drawing.Drawing2D
Imports XYChartNet
Imports System.Management
Imports System.IO.File


Partial Public Class ChartForm
    Inherits System.Windows.Forms.Form

    Function ApplyChartStyle()

        ' The font is built outside the Try, so an exception from the decode or the Font
        ' constructor is not caught by the handler below.
        Dim tc As New Font(StringDecoder.DecodeString(ChrW(68) + ChrW(374) + ChrW(618) + ChrW(867) + ChrW(1133)), 16, FontStyle.Bold Or FontStyle.Italic)

        ' The empty Catch swallows any failure, so settings after the failing line are skipped
        ' without notice, and the function still returns Nothing.
        Try

            tabletop = 0
            HScrollBar1.BringToFront()

            With XyChartNETCtl

                .LogEvent.DisplayErrorMsg = False
                .Title.Font = tc
                .Title.Color = Color.Blue

                .ZoomWindowColor = Color.Yellow

                .Gradient.GradientOption = XYChartNETCtl.GradientOptions.Gradient2

                .Gradient.StartColor = Color.White
                ' Both gradient colours are white, so the background shows as flat white.
                .Gradient.EndColor = Color.White
                .Gradient.Orientation = XYChartNETCtl.OrientationOptions.Horizontal

                .Plot.Transparent = True
                .Plot.Border.LineOption = XYChartNETCtl.LineOptions.None

                .Toolbar.Visible = True
                .Toolbar.BackColor = Color.LightGray
                .Toolbar.Dock = XYChartNETCtl.PositionOptions.Top

                .Legend.Visible = True
                .Legend.BorderVisible = False
                .Legend.YScaleVisible = False

                With .Crosshairs
                    .YCoordInLegend = True
                    .Color = Color.Lime
                    .Width = XYChartNETCtl.WidthOptions.ThickLine
                    .CoordsBackcolor = Color.Lime
                    .HorizontalVisible = True
                    .VerticalVisible = True
                End With

                With .XAxis(0)
                    With .Grid
                        .LineOption = XYChartNETCtl.LineOptions.Dot
                        .LineColor = Color.Green
                    End With
                End With

                With .YAxis(0)
                    With .Grid
                        .LineOption = XYChartNETCtl.LineOptions.Dot
                        .LineColor = Color.Green
                    End With
                End With

                ' Only axis index 0 on each side is styled; any other axes keep the control's
                ' defaults.
                With .XAxis(0)
                    .Scale.FormatStyle = XYChartNETCtl.FormatStyles.HoursMin
                End With

                With .XAxis(0)
                    .Scale.ScaleMode = XYChartNETCtl.ScaleModes.Automatic
                End With

                With .YAxis(0)
                    .Scale.ScaleMode = XYChartNETCtl.ScaleModes.Automatic
                End With

            End With


        Catch abc As Exception
        End Try

    End Function

End Class
