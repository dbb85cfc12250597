''' <summary>
''' The news channel form: ChartForm hands it the default channel and the element it is read from.
''' </summary>
Public Class ChannelForm
    Inherits System.Windows.Forms.Form

    Public defchannel As String
    Public dbase As String

End Class
