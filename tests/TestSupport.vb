''' <summary>
''' What the tests share: the stand-in server's data folder, a working folder for the files the
''' program reads by name, the main window as InitializeComponent() builds it, and the closing of message boxes.
''' </summary>
Module TestSupport

    ''' <summary>Writes daily rows (oldest first: date, open, high, low, close, volume) for a symbol.</summary>
    Sub WriteDaily(ByVal symbol As String, ByVal rows As IEnumerable(Of Object()))
        Dim folder As String = Path.Combine(Environment.GetEnvironmentVariable("QUOTESERVER_DATA"), "daily")
        Directory.CreateDirectory(folder)
        File.WriteAllLines(Path.Combine(folder, symbol & ".csv"),
            {"Date,Open,High,Low,Close,Volume,Adj Close"}.Concat(rows.Select(Function(r) String.Format(Globalization.CultureInfo.InvariantCulture, "{0:yyyy-MM-dd},{1},{2},{3},{4},{5},{4}", r))))
    End Sub

    ''' <summary>Daily rows on the weekdays up to 2026-12-11, with close(i) from the given rule.</summary>
    Function Days(ByVal count As Integer, ByVal close As Func(Of Integer, Double)) As List(Of Object())
        Dim dates As New List(Of Date)
        Dim day As New Date(2026, 12, 11)
        While dates.Count < count
            If day.DayOfWeek <> DayOfWeek.Saturday AndAlso day.DayOfWeek <> DayOfWeek.Sunday Then dates.Insert(0, day)
            day = day.AddDays(-1)
        End While
        Return dates.Select(Function(d, i) New Object() {d, close(i) - 0.5, close(i) + 1, close(i) - 3, close(i), 1000 + 10 * i}).ToList()
    End Function

    Sub WriteFile(ByVal folder As String, ByVal subfolder As String, ByVal name As String, ByVal text As String)
        Directory.CreateDirectory(Path.Combine(folder, subfolder))
        File.WriteAllText(Path.Combine(folder, subfolder, name), text)
    End Sub

    ''' <summary>A new working folder holding the program's data files, made current.</summary>
    Function WorkingFolder() As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(folder)
        For Each f As String In Directory.GetFiles(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "data"))
            File.Copy(f, Path.Combine(folder, Path.GetFileName(f)))
        Next
        Environment.CurrentDirectory = folder
        Return folder
    End Function

    ''' <summary>The main window, shown, with its handle and controls created.</summary>
    Function NewForm() As App.ChartForm
        Dim form As New App.ChartForm()
        form.Show()
        Application.DoEvents()
        Return form
    End Function

    ''' <summary>
    ''' Runs an action, closing each message box it shows; returns how many it showed.
    ''' </summary>
    Function Run(ByVal action As Action) As Integer
        Dim shown As Integer = 0
        Dim closer As New Timer With {.Interval = 200}
        AddHandler closer.Tick, Sub()
                                    For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                        If f.GetType().Name.Contains("MessageBox") Then shown += 1 : f.Close()
                                    Next
                                End Sub
        closer.Start()
        Try
            action()
        Finally
            closer.Stop()
            closer.Dispose()
        End Try
        Return shown
    End Function

End Module
