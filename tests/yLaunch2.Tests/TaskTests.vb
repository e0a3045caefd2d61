''' <summary>
''' Drives the main window's task list through its selection, buttons, menus and handlers, against
''' files in a fresh home folder. Titles reads entry titles in list order, and SelectTitles picks
''' the entries that later actions work on. Dialogs are answered through Answer with Type and Click
''' steps, and the strings it returns are searched for the text the program showed. Running uses
''' recorder scripts that write one line per run to a shared log.
''' </summary>
Public Class TaskTests

    ''' <summary>
    ''' Shared with the menu and quit tests, which check listed titles the same way.
    ''' </summary>
    Friend Shared Function Titles(Main As yLaunch2.frmMain) As String()
        Return Main.List1.Items.Cast(Of yLaunch2.clsEntry).Select(Function(E) E.Title).ToArray()
    End Function

    ''' <summary>
    ''' The earlier selection is cleared first, so only the wanted entries stay selected; titles
    ''' match exactly and case-sensitively, e.g. "SUB" for the folder.
    ''' </summary>
    Friend Shared Sub SelectTitles(Main As yLaunch2.frmMain, ParamArray Wanted() As String)
        Main.List1.ClearSelected()
        For i As Integer = 0 To Main.List1.Items.Count - 1
            If Wanted.Contains(CType(Main.List1.Items(i), yLaunch2.clsEntry).Title) Then Main.List1.SetSelected(i, True)
        Next
    End Sub

    ''' <summary>
    ''' Selecting a text task previews its contents; double-clicking a folder opens it with a ".."
    ''' entry, and ".." leads back to Tasks, where no ".." is listed, so the list goes no higher.
    ''' </summary>
    <Fact>
    Public Sub ListOpensFoldersGoesUpNoHigherThanTasksAndPreviewsText()
        Dim Tasks As String = Path.Combine(NewHome(), "Tasks")
        Directory.CreateDirectory(Path.Combine(Tasks, "Sub"))
        File.WriteAllText(Path.Combine(Tasks, "Sub", "inner.txt"), "inner text")
        File.WriteAllText(Path.Combine(Tasks, "top.txt"), "top text")
        Using Main = StartMain()
            SelectTitles(Main, "top")
            Assert.Equal("top text", Main.txtPreview.Text)

            SelectTitles(Main, "SUB")
            Raise(Main, "List1_DoubleClick")
            Assert.Equal({"..", "inner"}, Titles(Main))

            SelectTitles(Main, "..")
            Raise(Main, "List1_DoubleClick")
            Assert.Equal({"SUB", "top", "yLaunch2 Tasks Folder"}, Titles(Main))
        End Using
    End Sub

    <Fact>
    Public Sub RunSkipsCommentsAndSplitsQuotedAndPlainLinesOfEachSelectedTask()
        Dim Data As String = NewHome()
        Dim Log As String = Path.Combine(Data, "ran.log")
        Dim Spaced As String = Recorder(Path.Combine(Data, "my tools"), "rec.sh", Log)
        Dim Plain As String = Recorder(Path.Combine(Data, "bin"), "rec.sh", Log)
        ' Task "a" holds a "#" comment line naming a program that must not run, a blank line, a
        ' quoted path with a quoted argument, and a plain path whose double space still gives two
        ' arguments, logged as "2|alpha beta".
        File.WriteAllText(Path.Combine(Data, "Tasks", "a.txt"), "# """ & Plain & """ comment" & vbCrLf & vbCrLf &
                          """" & Spaced & """ ""file one.txt""" & vbCrLf & Plain & " alpha  beta")
        File.WriteAllText(Path.Combine(Data, "Tasks", "b.txt"), """" & Spaced & """")
        ' Line-feed-only endings also split the task into separate runs.
        File.WriteAllText(Path.Combine(Data, "Tasks", "c.txt"), Plain & " gamma" & vbLf & Plain & " delta" & vbLf)
        Using Main = StartMain()
            SelectTitles(Main, "a", "b", "c")
            Main.cmdRun.PerformClick()
            ' The programs run side by side, so after five lines arrive a short wait lets any
            ' extra line show, and the lines are sorted ordinally before comparing.
            WaitForLines(Log, 5)
            Threading.Thread.Sleep(300)
            Assert.Equal({Path.Combine(Data, "bin") & "|1|delta", Path.Combine(Data, "bin") & "|1|gamma", Path.Combine(Data, "bin") & "|2|alpha beta", Path.Combine(Data, "my tools") & "|0|", Path.Combine(Data, "my tools") & "|1|file one.txt"},
                         File.ReadAllLines(Log).OrderBy(Function(L) L, StringComparer.Ordinal))
            ' After running, the main window is hidden.
            Assert.False(Main.Visible)
        End Using
    End Sub

    ''' <summary>
    ''' The address is taken from after "URL=" up to the line end, so the IconIndex line after it is
    ''' not part of it.
    ''' </summary>
    <Fact>
    Public Sub ShortcutRunsTheAddressAfterUrlUpToTheLineEnd()
        Dim Data As String = NewHome()
        Dim Opened As String = FakeOpener()
        File.WriteAllText(Path.Combine(Data, "Tasks", "site.url"), "[InternetShortcut]" & vbCrLf & "URL=http://127.0.0.1:9/page" & vbCrLf & "IconIndex=0" & vbCrLf)
        Using Main = StartMain()
            SelectTitles(Main, "site (Shortcut)")
            Raise(Main, "List1_DoubleClick")
            Assert.Equal("http://127.0.0.1:9/page", WaitForLines(Opened, 1).Single().Split("|"c)(2))
        End Using
    End Sub

    <Fact>
    Public Sub NewTaskStripsBadCharactersAndRefusesAnExistingName()
        Dim Tasks As String = Path.Combine(NewHome(), "Tasks")
        Using Main = StartMain()
            ' Bad characters are stripped, so "my:task?" makes "mytask.txt", holding the one-line
            ' instruction comment.
            Answer(Sub() Main.NewTaskToolStripMenuItem.PerformClick(), Type("my:task?"))
            Assert.Equal("# Paste one or more files you want to run below, including full path and enclosed in double quotes", File.ReadAllText(Path.Combine(Tasks, "mytask.txt")))
            Assert.Contains("mytask", Titles(Main))

            ' An existing name is refused, and the message appears as the second item returned.
            Dim Seen = Answer(Sub() Main.ctxNew.PerformClick(), Type("mytask"), Click("OK"))
            Assert.Contains("That filename is already in use", Seen(1))

            ' A name made only of bad characters creates nothing: the two files are "mytask.txt"
            ' and the generated tasks-folder file.
            Answer(Sub() Main.ctxNew.PerformClick(), Type("?*"))
            Assert.Equal(2, Directory.GetFiles(Tasks).Length)
        End Using
    End Sub

    <Fact>
    Public Sub EditSavesTheTextAndRenamesInPlaceKeepingTheExtension()
        Dim Tasks As String = Path.Combine(NewHome(), "Tasks")
        Directory.CreateDirectory(Path.Combine(Tasks, "Sub"))
        File.WriteAllText(Path.Combine(Tasks, "Sub", "old.txt"), "old text")
        File.WriteAllText(Path.Combine(Tasks, "Sub", "other.txt"), "other text")
        Using Main = StartMain()
            ' With the folder entry current, edit refuses it as not a text file.
            Dim Seen = Answer(Sub() Main.cmdEdit.PerformClick(), Click("OK"))
            Assert.Contains("Cannot edit this entry. Not a text file.", Seen.Single())
            Dim Refused As List(Of String) = Nothing
            Dim Editor As yLaunch2.frmEdit = Nothing

            ' This opens the Sub folder, so the list then shows "..", "old" and "other".
            Raise(Main, "List1_DoubleClick")
            SelectTitles(Main, "old")
            ' Inside the editor, renaming to "other" is refused while that file exists and both
            ' files stay untouched; the second save, under "new", writes the text and removes
            ' "old.txt".
            Seen = Answer(Sub() Main.ctxEdit.PerformClick(),
                          Sub(F)
                              Dim Edit = CType(F, yLaunch2.frmEdit)
                              Editor = Edit
                              Edit.txtTask.Text = "other"
                              Edit.TextBox1.Text = "new text"
                              Refused = Answer(Sub() Edit.cmdSave.PerformClick(), Sub(Open) Return, Click("OK"))
                              Assert.Equal("other text", File.ReadAllText(Path.Combine(Tasks, "Sub", "other.txt")))
                              Assert.True(File.Exists(Path.Combine(Tasks, "Sub", "old.txt")))
                              Edit.txtTask.Text = "new"
                              Edit.cmdSave.PerformClick()
                          End Sub)
            ' The one window recorded is the editor: its recorded text starts with "Edit: " and
            ' holds the old file text as loaded.
            Assert.StartsWith("Edit: ", Seen.Single())
            Assert.True(Editor.IsDisposed)
            Assert.Contains("old text", Seen.Single())
            Assert.Contains("already exists. Cancelled.", Refused(1))
            Assert.Equal("new text", File.ReadAllText(Path.Combine(Tasks, "Sub", "new.txt")))
            Assert.False(File.Exists(Path.Combine(Tasks, "Sub", "old.txt")))
            ' After saving, the list is refreshed inside Sub, the renamed entry is selected, and
            ' the main window must be enabled again.
            Assert.Equal({"..", "new", "other"}, Titles(Main))
            Assert.Equal({"new"}, Main.List1.SelectedItems.Cast(Of yLaunch2.clsEntry).Select(Function(E) E.Title))
            Assert.True(Main.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub RenameKeepsFolderAndExtensionAndRefusesAnExistingName()
        Dim Tasks As String = Path.Combine(NewHome(), "Tasks")
        File.WriteAllText(Path.Combine(Tasks, "site.url"), "URL=x")
        File.WriteAllText(Path.Combine(Tasks, "web.url"), "URL=y")
        Using Main = StartMain()
            SelectTitles(Main, "site (Shortcut)")
            ' "web.url" already exists, so renaming "site" to "web" is cancelled.
            Dim Seen = Answer(Sub() Main.ctxRename.PerformClick(), Type("web"), Click("OK"))
            Assert.Contains("already exists. Cancelled.", Seen(1))

            ' A file that cannot be read (here held open by another) is left where it is.
            Using Held As New FileStream(Path.Combine(Tasks, "site.url"), FileMode.Open, FileAccess.ReadWrite, FileShare.None)
                SelectTitles(Main, "site (Shortcut)")
                Seen = Answer(Sub() Main.ctxRename.PerformClick(), Type("page"), Click("OK"))
            End Using
            ' FileShare.None keeps the file from being read, so the rename is cancelled and no
            ' "page.url" appears.
            Assert.Contains("cannot be read. Cancelled.", Seen(1))
            Assert.False(File.Exists(Path.Combine(Tasks, "page.url")))

            SelectTitles(Main, "site (Shortcut)")
            ' The rename keeps the folder and the ".url" extension and carries over the contents.
            Answer(Sub() Main.ctxRename.PerformClick(), Type("page"))
            Assert.Equal("URL=x", File.ReadAllText(Path.Combine(Tasks, "page.url")))
            Assert.False(File.Exists(Path.Combine(Tasks, "site.url")))
        End Using
    End Sub

    <Fact>
    Public Sub DuplicateCopiesEachSelectedTaskOnceAndReportsConflictsOnce()
        Dim Tasks As String = Path.Combine(NewHome(), "Tasks")
        File.WriteAllText(Path.Combine(Tasks, "a.txt"), "a text")
        File.WriteAllText(Path.Combine(Tasks, "b.txt"), "b text")
        Using Main = StartMain()
            SelectTitles(Main, "a", "b")
            ' After the Yes confirmation, each selected task is copied once as name_copy with the
            ' same extension.
            Answer(Sub() Main.ctxDuplicate.PerformClick(), Click("Yes"))
            Assert.Equal("a text", File.ReadAllText(Path.Combine(Tasks, "a_copy.txt")))
            Assert.Equal("b text", File.ReadAllText(Path.Combine(Tasks, "b_copy.txt")))

            File.WriteAllText(Path.Combine(Tasks, "a_copy.txt"), "kept")
            SelectTitles(Main, "a", "b")
            ' Both copies now exist, yet only one message follows the confirmation, and the
            ' existing "a_copy.txt" keeps its text.
            Dim Seen = Answer(Sub() Main.ctxDuplicate.PerformClick(), Click("Yes"), Click("OK"), Click("OK"))
            Assert.Equal(2, Seen.Count)
            Assert.Contains("could not be cloned", Seen(1))
            Assert.Equal("kept", File.ReadAllText(Path.Combine(Tasks, "a_copy.txt")))
        End Using
    End Sub

    <Fact>
    Public Sub DeleteErasesSelectedFilesButNeverFolders()
        Dim Tasks As String = Path.Combine(NewHome(), "Tasks")
        Directory.CreateDirectory(Path.Combine(Tasks, "Sub"))
        File.WriteAllText(Path.Combine(Tasks, "a.txt"), "")
        File.WriteAllText(Path.Combine(Tasks, "b.txt"), "")
        Using Main = StartMain()
            SelectTitles(Main, "SUB", "a", "b")
            ' Answering No leaves every selected file in place.
            Answer(Sub() Main.ctxDelete.PerformClick(), Click("No"))
            Assert.True(File.Exists(Path.Combine(Tasks, "a.txt")))

            SelectTitles(Main, "SUB", "a", "b")
            Answer(Sub() Main.cmdDelete.PerformClick(), Click("Yes"))
            ' Yes removes both files, while the selected folder is kept and still listed.
            Assert.Equal({"SUB", "yLaunch2 Tasks Folder"}, Titles(Main))
            Assert.True(Directory.Exists(Path.Combine(Tasks, "Sub")))
        End Using
    End Sub
End Class
