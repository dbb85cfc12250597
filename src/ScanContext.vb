''' <summary>
''' Created by StartTrading for a scan; nothing reads a member of it.
''' </summary>
Public Class ScanContext
End Class
