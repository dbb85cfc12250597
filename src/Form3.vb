''' <summary>
''' The settings form that ChartForm shows.
''' </summary>
Public Class Form3
    Inherits System.Windows.Forms.Form
End Class
