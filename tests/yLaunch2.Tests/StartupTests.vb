''' <summary>
''' Expects the folder entry in upper case first, then tasks by name, then the "yLaunch2 Tasks
''' Folder" entry, then .url files marked "(Shortcut)"; startup writes that folder entry's file
''' holding TASKPATH, and Finally disposes the window even when an assertion fails.
''' </summary>
Public Class StartupTests

    <Fact>
    Public Sub StartupListsFoldersThenTasksThenShortcuts()
        Dim Data As String = NewHome()
        Dim Tasks As String = Path.Combine(Data, "Tasks")
        File.WriteAllText(Path.Combine(Tasks, "b task.txt"), """/bin/true""")
        File.WriteAllText(Path.Combine(Tasks, "a task.txt"), """/bin/true""")
        File.WriteAllText(Path.Combine(Tasks, "site.url"), "[InternetShortcut]" & vbCrLf & "URL=http://127.0.0.1:9/" & vbCrLf)
        Directory.CreateDirectory(Path.Combine(Tasks, "Sub"))

        Dim Main = StartMain()
        Try
            Dim Titles = Main.List1.Items.Cast(Of yLaunch2.clsEntry).Select(Function(E) E.Title).ToArray()
            Assert.Equal({"SUB", "a task", "b task", "yLaunch2 Tasks Folder", "site (Shortcut)"}, Titles)
            Assert.Equal(yLaunch2.TASKPATH, File.ReadAllText(Path.Combine(Tasks, "yLaunch2 Tasks Folder.txt")))
        Finally
            Main.Dispose()
        End Try
    End Sub
End Class
