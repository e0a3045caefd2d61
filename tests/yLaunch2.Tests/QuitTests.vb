''' <summary>
''' The first test runs a separate host from modQuitHost's assembly under mono, passing an updates
''' folder and an installer name; the host prints its data folder on its first output line. After it
''' exits, the ini must hold "Quit=saved", the log's last line must end with "Shutdown complete",
''' and the recorder script must have logged exactly one run. The second test puts an old ini, Tasks
''' folder and log beside the program and expects startup to move the ini and tasks into the data
''' folder, erase the old log and list the old task.
''' </summary>
Public Class QuitTests

    <Fact>
    Public Sub QuitSavesSettingsAndLogThenStartsTheHandedInstaller()
        Dim Updates As String = Path.Combine(NewHome(), "updates")
        Dim Log As String = Path.Combine(Updates, "ran.log")
        Recorder(Updates, "yLaunch2Upd.sh", Log)
        Dim Host As Process = Process.Start(New ProcessStartInfo("mono", """" & GetType(modQuitHost).Assembly.Location & """ """ & Updates & """ yLaunch2Upd.sh") With {.UseShellExecute = False, .RedirectStandardOutput = True})
        Dim Data As String = Host.StandardOutput.ReadLine()
        Assert.True(Host.WaitForExit(30000))
        Assert.Contains("Quit=saved", File.ReadAllLines(Path.Combine(Data, "yLaunch.ini")))
        Assert.EndsWith("Shutdown complete", File.ReadAllLines(Path.Combine(Data, "log.txt")).Last())
        Assert.Single(WaitForLines(Log, 1))
    End Sub

    <Fact>
    Public Sub StartupMovesOldSettingsAndTasksAndErasesTheOldLog()
        Dim Data As String = NewHome()
        Dim Program As String = LibLorbetoWin.App.App.Path
        Directory.CreateDirectory(Path.Combine(Program, "Tasks"))
        File.WriteAllText(Path.Combine(Program, "Tasks", "old.txt"), "old task")
        File.WriteAllText(Path.Combine(Program, "ylaunch.ini"), "Old=yes")
        File.WriteAllText(Path.Combine(Program, "log.txt"), "old log")
        Using Main = StartMain()
            Assert.Equal("old task", File.ReadAllText(Path.Combine(Data, "Tasks", "old.txt")))
            Assert.Equal("Old=yes", File.ReadAllText(Path.Combine(Data, "yLaunch.ini")))
            Assert.False(Directory.Exists(Path.Combine(Program, "Tasks")))
            Assert.False(File.Exists(Path.Combine(Program, "log.txt")))
            Assert.Contains("old", TaskTests.Titles(Main))
        End Using
    End Sub
End Class
