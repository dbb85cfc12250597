''' <summary>
''' The settings form that ChartForm shows.
''' </summary>
Public Class SettingsForm
    Inherits System.Windows.Forms.Form
End Class
