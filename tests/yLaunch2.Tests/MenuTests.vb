''' <summary>
''' Checks main-window menu commands: opening the tasks folder and viewing the log both go through
''' the fake desktop opener, each call read back as a line of the file FakeOpener returns, whose
''' third "|"-separated field is the target. Viewing the log must first write pending actions, so a
''' queued line is found in the file. Rescanning tasks picks up a file written after start, and the
''' drive-letter buttons must match the count of lettered drives, which is zero where drives have no
''' letters.
''' </summary>
Public Class MenuTests

    <Fact>
    Public Sub OpenTaskFolderAndViewLogUseTheDesktopOpener()
        Dim Data As String = NewHome()
        Dim Opened As String = FakeOpener()
        Using Main = StartMain()
            Main.OpenTaskFolderToolStripMenuItem.PerformClick()
            Assert.Equal(yLaunch2.TASKPATH.Replace("\", "/"), WaitForLines(Opened, 1).Last().Split("|"c)(2))

            LibLorbetoWin.Globals.cLog.AddAction("pending line")
            Main.ViewLogFileToolStripMenuItem.PerformClick()
            Assert.Equal(Path.Combine(Data, "log.txt"), WaitForLines(Opened, 2).Last().Split("|"c)(2))
            Assert.Contains("pending line", File.ReadAllText(Path.Combine(Data, "log.txt")))
        End Using
    End Sub

    <Fact>
    Public Sub RescanTasksShowsNewFilesAndNoDriveLettersGiveNoButtons()
        Dim Tasks As String = Path.Combine(NewHome(), "Tasks")
        Using Main = StartMain()
            File.WriteAllText(Path.Combine(Tasks, "later.txt"), "")
            Main.mnuRescan.PerformClick()
            Assert.Contains("later", TaskTests.Titles(Main))

            Main.RescanDrivesToolStripMenuItem.PerformClick()
            Assert.Equal(DriveInfo.GetDrives().Count(Function(D) D.Name Like "[A-Z]:*"), Main.fraDriveLetters.Controls.Count)
        End Using
    End Sub
End Class
