''' <summary>
''' Drives the main window through its tray icon, with the window shown and hidden by left clicks.
''' The Run menu is built from the Tasks folder, and clicking an item runs that task. Hiding or
''' closing keeps the form alive in the tray, and its bounds are written to the ini, so a new form
''' started afterwards reopens in the same place.
''' </summary>
Public Class WindowTests

    Private Sub ClickTray(Main As yLaunch2.frmMain)
        ' The tray icon cannot be clicked from code, so the handler is invoked with a single left
        ' click and the icon as sender.
        Raise(Main, "NotifyIcon1_MouseClick", New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0), Main.NotifyIcon1)
    End Sub

    <Fact>
    Public Sub TrayClickTogglesTheWindowAndItsRunMenuRunsTasks()
        Dim Data As String = NewHome()
        Dim Log As String = Path.Combine(Data, "ran.log")
        Directory.CreateDirectory(Path.Combine(Data, "Tasks", "Sub"))
        File.WriteAllText(Path.Combine(Data, "Tasks", "Sub", "inner.txt"), Recorder(Path.Combine(Data, "bin"), "rec.sh", Log) & " inner")
        Using Main = StartMain()
            ClickTray(Main)
            Assert.True(Main.Visible)
            Assert.True(Screen.PrimaryScreen.WorkingArea.Contains(Main.Bounds))
            ClickTray(Main)
            Assert.False(Main.Visible)
            Main.ShowMainToolStripMenuItem.PerformClick()
            Assert.True(Main.Visible)

            Dim Items = Main.ToolStripMenuRun.DropDownItems.Cast(Of ToolStripItem)
            ' The "Sub" folder is expected as "SUB", followed by the fixed entry for the Tasks
            ' folder itself.
            Assert.Equal({"SUB", "yLaunch2 Tasks Folder"}, Items.Select(Function(I) I.Text))
            Dim SubMenu = CType(Items.First(), ToolStripMenuItem)
            ' The submenu is filled when its drop-down opens, so that handler is raised before
            ' "inner" is looked up.
            Raise(Main, "MenuItem_DropDownOpening", Sender:=SubMenu)
            SubMenu.DropDownItems.Cast(Of ToolStripItem).Single(Function(I) I.Text = "inner").PerformClick()
            ' The task file holds the script path and "inner", so the recorder logs one argument.
            ' Running a task hides the window.
            Assert.EndsWith("|1|inner", WaitForLines(Log, 1).Single())
            Assert.False(Main.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub HideAndCloseHideToTrayAndThePlaceIsKeptAcrossARestart()
        Dim Data As String = NewHome()
        Using Main = StartMain()
            ClickTray(Main)
            Main.Bounds = New Rectangle(100, 120, 320, 480)
            Main.cmdHide.PerformClick()
            Assert.False(Main.Visible)

            ClickTray(Main)
            Assert.Equal(New Rectangle(100, 120, 320, 480), Main.Bounds)
            Main.Close()
            Assert.False(Main.Visible)
            ' Close only hides the form, and the placement is saved to the ini at that point.
            Assert.False(Main.IsDisposed)
            Assert.Contains("Main.Left=100", File.ReadAllLines(Path.Combine(Data, "yLaunch.ini")))
        End Using
        Using Main = StartMain()
            ClickTray(Main)
            Assert.Equal(New Rectangle(100, 120, 320, 480), Main.Bounds)
        End Using
    End Sub
End Class
