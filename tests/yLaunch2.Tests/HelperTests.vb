Imports LibLorbetoWin.Globals

''' <summary>
''' The helper library's rules that yLaunch2 relies on.
''' </summary>
Public Class HelperTests

    ''' <summary>
    ''' Backslash and slash both count as separators: "/app" keeps its root "/", a name with no
    ''' separator gives "", FileOnly with True drops only the last extension ("my.task.txt" becomes
    ''' "my.task"), ExtOnly ignores dots in folder names, and RemoveLastFolder keeps the trailing
    ''' separator.
    ''' </summary>
    <Fact>
    Public Sub PathPartsTreatBothSeparatorsAlike()
        Assert.Equal("C:\Tools", cFile.PathOnly("C:\Tools\app.exe"))
        Assert.Equal("", cFile.PathOnly("notepad"))
        Assert.Equal("/", cFile.PathOnly("/app"))
        Assert.Equal("my.task", cFile.FileOnly("/a/b\my.task.txt", True))
        Assert.Equal("txt", cFile.ExtOnly("/a.b/work.txt"))
        Assert.Equal("", cFile.ExtOnly("/a.b/work"))
        Assert.Equal("Work", cFile.LastFolder("/d/Tasks\Work\"))
        Assert.Equal("/d/Tasks\", cFile.RemoveLastFolder("/d/Tasks\Work"))
        ' The colon, both slashes, * ? " < > | and the tab are dropped, while spaces stay.
        Assert.Equal("my task", cFile.StripBadFileChar("my:/\*?""<>| task" & vbTab))
    End Sub

    ''' <summary>
    ''' A space-separated list of extensions is accepted; names come back without their folder and
    ''' sorted case-blind, so "A.url" falls between "a.txt" and "b.txt".
    ''' </summary>
    <Fact>
    Public Sub FillFilesTakesAWildcardOrAListOfExtensionsAndGivesSortedBareNames()
        Dim Folder As String = Path.Combine(NewHome(), "Tasks")
        For Each Name As String In {"b.txt", "A.url", "c.ini", "a.txt"}
            File.WriteAllText(Path.Combine(Folder, Name), "")
        Next
        Dim Files As New LibLorbeto.clsCollection(Of String)
        cFile.FillFiles(Folder, "txt url", Files)
        Assert.Equal({"a.txt", "A.url", "b.txt"}, Files)
        Files.Clear()
        cFile.FillFiles(Folder, "*.txt", Files)
        ' With the wildcard, only the two .txt names are listed, "b.txt" last.
        Assert.Equal("b.txt", Files(Files.LastIndex))
        Assert.Equal(2, Files.Count)
    End Sub

    ''' <summary>
    ''' The name matches case-blind, so "main", "Main" and "MAIN" are one entry; after the
    ''' off-screen store, reading back must still give the first, on-screen rectangle.
    ''' </summary>
    <Fact>
    Public Sub WindowPlacesAreStoredByCaseBlindNameAndNeverOffScreen()
        Dim Ini As String = Path.Combine(NewHome(), "test.ini")
        cSettings.LoadSettings(Ini)
        Using F As New Form With {.StartPosition = FormStartPosition.Manual, .Bounds = New Rectangle(10, 20, 300, 200)}
            F.Show()
            cSettingsW.StoreWindowSettings("main", F)
            F.Left = -F.Width - 50
            cSettingsW.StoreWindowSettings("Main", F)
            ' Saving and loading again makes the read go through the ini file rather than values
            ' held in memory.
            cSettings.SaveSettings(Ini)
            cSettings.LoadSettings(Ini)
            cSettingsW.ReadWindowSettings("MAIN", F, False)
            Assert.Equal(New Rectangle(10, 20, 300, 200), F.Bounds)
        End Using
    End Sub

    <Fact>
    Public Sub LogWritesQueuedActionsAndErrorsOnlyWhenAsked()
        Dim LogFile As String = Path.Combine(NewHome(), "log.txt")
        ' Anything already queued is flushed before the log file is switched, so the new file
        ' holds only this test's lines.
        cLog.WriteActionsToLog(vbNewLine)
        cLog.OverrideLogFilename(LogFile)
        cLog.AddAction("queued")
        ' AddAction only queues; nothing reaches the file until WriteActionsToLog is called.
        Assert.False(File.Exists(LogFile))
        cLog.AddAction(New IOException("disk full"), Reflection.MethodBase.GetCurrentMethod)
        cLog.WriteActionsToLog(vbNewLine)
        Dim Lines = File.ReadAllLines(LogFile)
        Assert.EndsWith(" queued", Lines(0))
        ' An exception entry reads "Error in Class.Method: message", built from the method passed
        ' in.
        Assert.EndsWith(" Error in HelperTests.LogWritesQueuedActionsAndErrorsOnlyWhenAsked: disk full", Lines(1))
        Assert.Equal(LogFile, cLog.CurrentLogFilename)
    End Sub
End Class
