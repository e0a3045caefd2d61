' Lists task files from a tasks folder under the local application data folder: .txt files hold
' command lines and .url files hold shortcuts. From the list the user can browse subfolders and
' run, edit, duplicate, rename, delete or create tasks, and a strip of buttons opens drives; the
' form is shown and hidden from the tray icon. CurrentFolder is the shared state: ScanTasks fills
' List1 from it, and every handler that changes files calls ScanTasks afterwards. RunCommands
' turns each task line into a file, a working folder and parameters for cFile.RunFile, and
' RunShortcut extracts the URL= value from a .url file. Closing the window only hides it, while
' ExitProg saves settings, runs any downloaded installer and ends the process.
Imports System.IO
Imports LibLorbeto
Imports LibLorbetoWin
Imports LibLorbetoWin.Globals.modGlobals
Imports LibLorbetoWin.cSubs

Friend Class frmMain
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Passed to the link builders in CheckForUpdate to form the version and details links.
    ''' </summary>
    Private Const ProgName As String = "yLaunch2"
    ''' <summary>
    ''' Set only by Updater_InstallFile; while it stays empty, ExitProg launches nothing.
    ''' </summary>
    Private RunOnExit As String 'if the user selects a new version - this is what will run once the main program is closed
    ''' <summary>
    ''' Read by NotifyIcon1_MouseClick to decide whether a left click hides the form or calls
    ''' Showlist, so every path that shows or hides the form updates it.
    ''' </summary>
    Private Showing As Boolean 'true if form visible

    ''' <summary>
    ''' Stays at TASKPATH or below when the user browses through the list, because List1_DoubleClick
    ''' clamps the ".." step to TASKPATH.
    ''' </summary>
    Private CurrentFolder As String 'folder currently being shown
    ''' <summary>
    ''' Keeps the drive buttons created at run time so SetupDriveLetters can detach and dispose them
    ''' before building the strip again.
    ''' </summary>
    Private colDriveButtons As New Collection

    ''' <summary>
    ''' Shared by the toolbar button and the context menu; it erases only file entries, so folder
    ''' rows and the ".." row are skipped even when selected, and the list is rescanned only if the
    ''' user confirms.
    ''' </summary>
    Private Sub cmdDelete_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDelete.Click, ctxDelete.Click
        Dim Entry As clsEntry

        If MsgBox("Are you sure you want to erase the selected item(s)?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
            For Each Entry In List1.SelectedItems
                If Not Entry.Filetype = FileType.Folder Then
                    cFile.EraseFile(Entry.FileWithPath)
                End If
            Next
            ScanTasks(CurrentFolder)
        End If
    End Sub

    ''' <summary>
    ''' Attached with AddHandler in SetupDriveLetters rather than by Handles; the button text is a
    ''' single letter, so "C" opens "C:\" through cFile.RunFile after the form hides itself.
    ''' </summary>
    Private Sub cmdDrive_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Me.Hide()
        Showing = False 'form now invisible
        cFile.RunFile(CType(eventSender, System.Windows.Forms.Button).Text & ":\")
    End Sub

    Private Sub cmdEdit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEdit.Click, ctxEdit.Click

        Dim ItemIndex As Integer

        ItemIndex = List1.SelectedIndex

        ' SelectedIndex is -1 when no row is selected, in which case nothing happens.
        If ItemIndex >= 0 Then
            If CType(List1.SelectedItem, clsEntry).Filetype = FileType.Text Then
                'load edit form
                Dim fEdit As New frmEdit
                ' SelectedFilename returns the entry's full path here, because only text entries
                ' reach this point.
                fEdit.Edit(SelectedFilename)
                fEdit.ShowDialog()
                ' A dialog that Close has ended is not disposed by ShowDialog; left to the finalizer it
                ' would detach from its owner after the owner is gone.
                fEdit.Dispose()
                ScanTasks(CurrentFolder)
                ' ScanTasks selects row 0, so that selection is cleared and the row the user had
                ' selected is put back.
                List1.ClearSelected()
                List1.SelectedIndex = ItemIndex

            Else
                MsgBox("Cannot edit this entry. Not a text file.")
            End If
        End If

    End Sub

    ''' <summary>
    ''' Storing the window settings before hiding lets Showlist put the window back where it was.
    ''' </summary>
    Private Sub cmdHide_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdHide.Click
        cSettingsW.StoreWindowSettings("main", Me)
        Showing = False 'form now invisible
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Runs every selected row in turn; folder rows match neither branch and are ignored.
    ''' </summary>
    Private Sub cmdRun_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdRun.Click, ctxRun.Click
        Dim Entry As clsEntry

        For Each Entry In List1.SelectedItems
            If Entry.Filetype = FileType.Text Then
                RunCommands(Entry.FileWithPath)
            ElseIf Entry.Filetype = FileType.Shortcut Then
                RunShortcut(Entry.FileWithPath)
            End If
        Next

    End Sub

    ''' <summary>
    ''' The order matters: DATAPATH must exist before the log is redirected into it, and
    ''' SETTINGS_FILE and TASKPATH must be set before MoveOldFiles moves files into them and before
    ''' LoadSettings reads them.
    ''' </summary>
    Private Sub frmMain_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        BusyMouse()
        Dim fSplash As New frmSplash(My.Resources.yLaunch2Splash)
        fSplash.lblStatus.Text = "Starting up"
        fSplash.Show()
        ' Load runs on the UI thread, so DoEvents is what lets the splash status repaint between
        ' the slow steps.
        System.Windows.Forms.Application.DoEvents()

        DATAPATH = cSpecialFolders.LocalAppFolderNoVersion
        cFile.MkMissingDir(DATAPATH)
        cLog.OverrideLogFilename(Path.Combine(DATAPATH, "log.txt"))

        cLog.AddAction("Starting up", True)

        SETTINGS_FILE = Path.Combine(DATAPATH, "yLaunch.ini")
        TASKPATH = Path.Combine(DATAPATH, "Tasks\")
        cFile.MkMissingDir(TASKPATH)


        ' Runs before LoadSettings so that a settings file moved from the program folder is the
        ' one that gets loaded.
        MoveOldFiles()

        'load basic settings
        cLog.AddAction("Loading settings")
        cSettings.LoadSettings(SETTINGS_FILE)

        fSplash.lblStatus.Text = "Scanning tasks"
        System.Windows.Forms.Application.DoEvents()

        cLog.AddAction("Scanning tasks")
        ' The marker file is written only when absent, so later starts leave an existing one as it
        ' is.
        If Not cFile.FileExists(Path.Combine(TASKPATH, "yLaunch2 Tasks Folder.txt")) Then
            cFile.WriteTextFile(Path.Combine(TASKPATH, "yLaunch2 Tasks Folder.txt"), TASKPATH, False)
        End If
        'create a file in the task folder indicating where it is for the user to explore

        CurrentFolder = TASKPATH
        ' The first scan is at the root, so the list has no ".." row.
        ScanTasks(CurrentFolder)


        'now show the screen so we can see what's going on (hidden by default)
        cSettingsW.ReadWindowSettings("Main", Me, False)
        ' ReadWindowSettings has just set the position, so this overrides it; for example a width
        ' of 400 gives Left = -450. Showlist reads the settings again, which brings the form back
        ' on screen.
        Me.Left = 0 - Me.Width - 50 'force off left edge - correcting the position kills on multiscreen 

        fSplash.lblStatus.Text = "Scanning drives"
        System.Windows.Forms.Application.DoEvents()
        cLog.AddAction("Scanning drives")
        SetupDriveLetters()
        NormalMouse()

        ' The count includes folder rows, so a root that holds only subfolders shows no warning.
        If List1.Items.Count = 0 Then
            cLog.AddAction("No tasks found - showing warning")
            MsgBox("Create TXT files in the " & TASKPATH & " folder, each with commands, urls or explorer folders to open. Ensure each line in these files is wrapped in double quotes. (" & Chr(34) & ")")
        End If

        ' The updater must exist before the timer starts, because TimerUpdate_Tick reads its
        ' properties without a null check.
        Updater = New frmUpdater(SETTINGS_FILE, False)
        TimerUpdate.Enabled = True

        cLog.AddAction("Startup complete")

        fSplash.lblStatus.Text = "Startup complete"
        System.Windows.Forms.Application.DoEvents()
        ' The 500 ms pause keeps the final status on the splash long enough to be read before it
        ' hides.
        cDelay.Sleep(500)
        fSplash.Hide()

        ' With Showing false, the first left click on the tray icon calls Showlist.
        Showing = False 'form now invisible

    End Sub

    ''' <summary>
    ''' Builds the list in a fixed order: the ".." row (only below the root), subfolders in upper
    ''' case, .txt tasks, then .url shortcuts. Every caller passes CurrentFolder, which is also the
    ''' folder that the directory listing and the entry paths use.
    ''' </summary>
    Private Sub ScanTasks(ByVal TaskFolder As String)

        Try
            Dim FileList As New clsCollection(Of String)
            Dim DirList = My.Computer.FileSystem.GetDirectories(CurrentFolder, Microsoft.VisualBasic.FileIO.SearchOption.SearchTopLevelOnly)
            Dim i As Integer

            cFile.FillFiles(TaskFolder, "*.txt", FileList)

            List1.SuspendLayout()

            List1.Items.Clear()

            ' The ".." row carries the parent of CurrentFolder as its path; at the root it is left
            ' out, so the list gives no way above TASKPATH.
            If Not TaskFolder = TASKPATH Then
                List1.Items.Add(New clsEntry("..", cFile.RemoveLastFolder(CurrentFolder), FileType.Folder))
            End If
            For i = 0 To DirList.Count - 1
                List1.Items.Add(New clsEntry(cFile.LastFolder(DirList(i)).ToUpper(), DirList(i), FileType.Folder))
            Next i

            For i = FileList.FirstIndex To FileList.LastIndex
                ' Text entries get their title from clsEntry's two-argument constructor, while
                ' shortcut rows below are given an explicit title with " (Shortcut)" appended.
                List1.Items.Add(New clsEntry(Path.Combine(CurrentFolder, FileList(i)), FileType.Text))
            Next i

            'now urls
            FileList.Clear()
            cFile.FillFiles(TaskFolder, "*.url", FileList)

            For i = FileList.FirstIndex To FileList.LastIndex
                List1.Items.Add(New clsEntry(cFile.FileRootExPath(FileList(i)) & " (Shortcut)", Path.Combine(CurrentFolder, FileList(i)), FileType.Shortcut))
            Next


            List1.ResumeLayout()
            ' The tray Run menu is always rebuilt from TASKPATH, not from CurrentFolder, so it
            ' shows the whole tree from the root whatever folder the list is browsing.
            FillCTXMenu(ToolStripMenuRun, TASKPATH)

            ' With an empty list the action buttons are disabled; otherwise row 0 is selected,
            ' which raises SelectedIndexChanged and fills the preview.
            If List1.Items.Count = 0 Then
                cmdDelete.Enabled = False
                cmdEdit.Enabled = False
                cmdRun.Enabled = False
            Else
                List1.SelectedIndex = 0
                cmdDelete.Enabled = True
                cmdEdit.Enabled = True
                cmdRun.Enabled = True
            End If
        Catch ex As Exception
            cLog.AddAction(ex, Reflection.MethodBase.GetCurrentMethod)
        End Try

    End Sub

    ''' <summary>
    ''' Each folder submenu carries its path in Tag and is filled only when it opens, so deeper
    ''' levels are read on demand and show files added since the last opening.
    ''' </summary>
    Private Sub MenuItem_DropDownOpening(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim Menu As ToolStripMenuItem = CType(sender, ToolStripMenuItem)
        Dim Folder As String = CType(Menu.Tag, String)
        FillCTXMenu(Menu, Folder)
    End Sub

    ''' <summary>
    ''' Clears the given menu, then adds one submenu per subfolder followed by one item per task
    ''' file. The collection is expected to hold both .txt and .url names, because each name whose
    ''' extension is not "txt" is treated as a shortcut.
    ''' </summary>
    Private Sub FillCTXMenu(ByVal ParentMenu As ToolStripMenuItem, ByVal Folder As String)
        'used to build the tray menu
        Dim i As Integer
        Dim FileList As New clsCollection(Of String)
        Dim Entry As clsEntry
        Dim DirList = My.Computer.FileSystem.GetDirectories(Folder, Microsoft.VisualBasic.FileIO.SearchOption.SearchTopLevelOnly)
        Dim Filename As String
        Dim SubFolder As ToolStripMenuItem
        Dim SubFile As ToolStripItem

        cFile.FillFiles(Folder, "txt url", FileList)

        ParentMenu.DropDownItems.Clear()
        ' Folder submenus start empty; the DropDownOpening handler attached below fills them later
        ' by calling this method again.
        For i = 0 To DirList.Count - 1
            Entry = New clsEntry(DirList(i), FileType.Folder)
            SubFolder = New ToolStripMenuItem(Entry.Title.ToUpper)
            SubFolder.Tag = DirList(i)
            ParentMenu.DropDownItems.Add(SubFolder)
            AddHandler SubFolder.DropDownOpening, AddressOf MenuItem_DropDownOpening
        Next

        'add files
        For i = 1 To FileList.Count
            Filename = Path.Combine(Folder, FileList(i))
            If cFile.ExtOnly(Filename) = "txt" Then
                Entry = New clsEntry(Filename, FileType.Text)
            Else
                Entry = New clsEntry(Filename, FileType.Shortcut)
            End If
            ' The item shows the entry title and keeps the full path in Tag for MenuEntry_Click.
            SubFile = ParentMenu.DropDownItems.Add(Entry.Title)
            SubFile.Tag = Entry.FileWithPath
            AddHandler SubFile.Click, AddressOf MenuEntry_Click
        Next

    End Sub

    ''' <summary>
    ''' Both kinds of item come here, because RunCommands sends .url files on to RunShortcut.
    ''' </summary>
    Private Sub MenuEntry_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim Menu As ToolStripItem = CType(sender, ToolStripItem)
        Dim Filename As String = CType(Menu.Tag, String)
        RunCommands(Filename)
    End Sub

    Private Sub ShowMainToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ShowMainToolStripMenuItem.Click
        Showlist()
    End Sub


    Public Sub mnuAbout_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuAbout.Click
        Dim fAbout As New frmAbout
        fAbout.Show()
    End Sub


    Public Sub mnuEnd_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ctxQuit.Click, mnuEnd.Click
        ExitProg()
    End Sub

    ''' <summary>
    ''' Saves window and program settings, removes the tray icon, writes the pending log and then
    ''' launches any installer stored in RunOnExit. The End statement stops the process at once, so
    ''' every step that must happen has to come before it; errors in these steps are logged and do
    ''' not prevent the exit.
    ''' </summary>
    Private Sub ExitProg()

        If Not Updater Is Nothing Then
            Updater = Nothing
        End If
        Try
            cLog.AddAction("Closing program")
            cSettingsW.StoreWindowSettings("Main", Me)
            cSettings.SaveSettings(SETTINGS_FILE)

            ' Hiding the icon explicitly keeps it from lingering in the notification area after
            ' the process ends.
            NotifyIcon1.Visible = False ' remove tray icon

            Me.Hide()
            cLog.AddAction("Shutdown complete")
            ' The log is flushed before the installer is started, so the shutdown entries are on
            ' disk first.
            cLog.WriteActionsToLog(vbNewLine)

            If Not RunOnExit = "" Then
                cFile.RunFile(RunOnExit)
                cDelay.Sleep(2000) 'allow a chance to start running
            End If

        Catch ex As Exception
            cLog.AddAction(ex, Reflection.MethodBase.GetCurrentMethod)
        End Try

        End
    End Sub


    Public Sub mnuRescan_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuRescan.Click
        ScanTasks(CurrentFolder)
    End Sub

    ''' <summary>
    ''' Shows the form and cycles it through Minimized to Normal before the saved position is read,
    ''' which also brings the window back from the off-screen Left set in Load. The drive strip is
    ''' rebuilt on every show, so drives attached since the last showing appear.
    ''' </summary>
    Private Sub Showlist()

        Try
            cDelay.DoEvents()
            Showing = True 'form now visible
            Me.Show()
            Me.WindowState = Windows.Forms.FormWindowState.Minimized
            Me.WindowState = Windows.Forms.FormWindowState.Normal
            cSettingsW.ReadWindowSettings("Main", Me, False)
            Me.BringToFront()
            SetupDriveLetters()
            System.Windows.Forms.Application.DoEvents()
        Catch ex As Exception
            cLog.AddAction(ex, Reflection.MethodBase.GetCurrentMethod)
        End Try
    End Sub

    ''' <summary>
    ''' Takes the text after the first "URL=" up to the next line feed and runs it; a file without
    ''' "URL=" runs nothing. For example "[InternetShortcut]\r\nURL=abc\r\nIconIndex=0" becomes
    ''' "abc\nIconIndex=0" after the leader is removed and line ends are converted, then "abc".
    ''' </summary>
    Private Sub RunShortcut(ByVal Filename As String)
        Dim sContent As String
        Dim Pos As Integer

        sContent = cFile.ReadUnicodeForcedF(Filename)


        Pos = sContent.IndexOf("URL=")
        If Pos >= 0 Then
            sContent = sContent.Substring(Pos)
            sContent = Replace(sContent, "URL=", "") 'remove the leader - which we must have from the test above
            'now remove anything from crlf or above
            sContent = cText.CRLF2LF(sContent)
            ' The test is > 0, so a value that starts with a line feed is left whole.
            If sContent.IndexOf(vbLf) > 0 Then
                sContent = sContent.Substring(0, sContent.IndexOf(vbLf))
            End If

            cFile.RunFile(sContent)
        End If
    End Sub

    ''' <summary>
    ''' Hides the form, sends .url files to RunShortcut, then launches each command line of a text
    ''' task in turn. A read error in FileContent yields an empty string, so nothing runs.
    ''' </summary>
    Private Sub RunCommands(ByVal Filename As String)
        Dim LineArr() As String
        Dim i As Short
        Dim Filepath As String
        Dim Parms As String
        Dim FolderPath As String
        Dim Pos As Integer

        Me.Hide()
        Showing = False 'form now invisible


        If cFile.ExtOnly(Filename) = "url" Then
            RunShortcut(Filename)
            Exit Sub
        End If

        BusyMouse()

        Dim qMark As String = Chr(34)

        Try

            ' Lines are split on CR LF or LF. A line is skipped only when it is empty or starts
            ' with # in the first column, so an indented # line is treated as a command.
            LineArr = Split(cText.CRLF2LF(FileContent(Filename)), vbLf)
            For i = 0 To LineArr.Length - 1
                If Not LineArr(i) = "" And Not LineArr(i).StartsWith("#") Then
                    Filepath = ""
                    Parms = ""
                    FolderPath = ""
                    cLog.AddAction("Analysing " & LineArr(i))

                    ' Quoted lines are split on quote-space-quote after cText.RemoveDblSpaces. For
                    ' example "C:\a b\x.exe" "p1" "p2" splits into [ "C:\a b\x.exe | p1 | p2" ];
                    ' the file becomes C:\a b\x.exe, p1 stays as it is, p2" gains a leading quote,
                    ' and the join gives p1 "p2".
                    If LineArr(i).Contains(qMark) Then 'if double quote is found - deal with it
                        Dim NewSplit() As String
                        NewSplit = Split(cText.RemoveDblSpaces(LineArr(i)), qMark & " " & qMark)
                        Filepath = Replace(NewSplit(0), qMark, "") 'just get first element at this stage
                        ' Blanking element 0 keeps the file path out of the joined parameters; the
                        ' leading space it leaves is trimmed below.
                        NewSplit(0) = ""
                        If NewSplit.Length > 1 Then
                            For Pos = 1 To NewSplit.Length - 1
                                NewSplit(Pos) = NewSplit(Pos).Trim()
                                If NewSplit(Pos).EndsWith(qMark) Then
                                    NewSplit(Pos) = qMark & NewSplit(Pos)
                                End If
                                'greater length so we have more than one item
                            Next
                            Parms = Join(NewSplit, " ")
                            Parms = Parms.Trim() 'remove leading space
                        Else
                            Parms = "" 'there are no parameters as the length is just one
                        End If
                    Else
                        'no double quote so simply split the items
                        Filepath = LineArr(i).Trim()
                        If Filepath.Contains(" ") Then
                            Parms = Mid(Filepath, InStr(Filepath, " ")).Trim()
                            Filepath = Strings.Left(Filepath, InStr(Filepath, " ")).Trim()
                        Else
                            Parms = ""
                        End If

                    End If

                    FolderPath = cFile.PathOnly(Filepath)
                    ' A relative path starting with "." gets no working folder, so RunFile
                    ' receives an empty one.
                    If FolderPath.StartsWith(".") Then FolderPath = ""
                    If Parms = "" Then
                        cLog.AddAction("Running " & Filepath & " in folder " & FolderPath)
                    Else
                        cLog.AddAction("Running " & Filepath & " in folder " & FolderPath & " with parameters " & Parms)
                    End If

                    cFile.RunFile(Filepath, FolderPath, Parms)

                End If
            Next i

        Catch ex As Exception
            cLog.AddAction(ex, Reflection.MethodBase.GetCurrentMethod)
        End Try

        ' Reached after the Catch as well, so the busy cursor is cleared even when a line fails;
        ' the .url branch returns before BusyMouse is called.
        NormalMouse()

    End Sub


    Public Sub mnuShow_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Me.Show()
        Me.WindowState = Windows.Forms.FormWindowState.Normal
        Showing = True 'form now visible
    End Sub

    Public Sub mnuQuit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        ExitProg()
    End Sub

    ''' <summary>
    ''' Only a user close is turned into a hide; other close reasons, such as Windows shutting down,
    ''' proceed. Settings are saved only while the form is visible.
    ''' </summary>
    Private Sub frmMain_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If eventArgs.CloseReason = CloseReason.UserClosing Then
            If Me.Visible = True Then   'dont save if not visible - avoids logic errors on screen reloaded minimized
                cSettingsW.StoreWindowSettings("Main", Me)
                cSettings.SaveSettings(SETTINGS_FILE)
            End If
            Me.Hide()
            eventArgs.Cancel = True
            Showing = False       'form now invisible
        End If
    End Sub


    ''' <summary>
    ''' Removes the old drive buttons, then probes letters A to Z (Chr(65 + i) for i from 0 to 25)
    ''' and adds a button for each drive type that is not excluded below.
    ''' </summary>
    Private Sub SetupDriveLetters()


        Dim TextDrv As String
        Dim DrvType As DriveTypes
        Dim Btn As System.Windows.Forms.Button
        Dim ShowSimply As Boolean

        fraDriveLetters.SuspendLayout()

        'next remove the drive buttons
        For Each Btn In colDriveButtons
            Try
                ' Detaching the button, removing its handler and disposing it means the old button
                ' neither stays in the frame nor keeps firing cmdDrive_Click.
                Btn.Parent = Nothing
                Btn.Visible = False
                RemoveHandler Btn.Click, AddressOf cmdDrive_Click
                Btn.Dispose()
                Btn = Nothing
            Catch ex As Exception
                cLog.AddAction(ex, Reflection.MethodBase.GetCurrentMethod)
            End Try
        Next
        colDriveButtons.Clear()

        Try
            'and add again
            For i As Integer = 0 To 25
                TextDrv = Chr(65 + i)
                DrvType = cFile.DriveType(TextDrv)
                Select Case DrvType
                    ' CD-ROM, not-ready, no-type, RAM-disk and remote drives get no button; fixed,
                    ' removable, network and any other type do.
                    Case DriveTypes.CDRomDrive, DriveTypes.NotReady, DriveTypes.NoDriveType, DriveTypes.RamDisk, DriveTypes.RemoteDrive
                        ShowSimply = False
                    Case Else
                        ShowSimply = True
                End Select

                'add to button bar
                If ShowSimply Then
                    Btn = New System.Windows.Forms.Button
                    Btn.AutoSize = False
                    Btn.Parent = fraDriveLetters
                    Btn.Text = TextDrv
                    Btn.TextAlign = ContentAlignment.MiddleCenter
                    Btn.Tag = DrvType
                    Btn.Width = 23
                    Btn.Height = 25
                    Btn.UseVisualStyleBackColor = True
                    Btn.Visible = True
                    ' The button font is two points smaller than the form's own font.
                    Btn.Font = New Font(Me.Font.Name, Me.Font.Size - 2, FontStyle.Regular)
                    Btn.Margin = New Padding(1)
                    Btn.Padding = New Padding(0)
                    ToolTip1.SetToolTip(Btn, cFile.DriveLabel(TextDrv))

                    AddHandler Btn.Click, AddressOf cmdDrive_Click

                    ' The colour depends on the type: dark red for fixed drives, the normal
                    ' control colour for removable drives, and bold dark green for network drives;
                    ' other types keep the default.
                    Select Case DrvType
                        Case DriveTypes.FixedDrive
                            Btn.ForeColor = Color.DarkRed
                        Case DriveTypes.RemovableDrive
                            Btn.ForeColor = SystemColors.ControlText
                        Case DriveTypes.Networkdrive
                            Btn.ForeColor = Color.DarkGreen
                            Btn.Font = New Font(Btn.Font, FontStyle.Bold)
                    End Select

                    colDriveButtons.Add(Btn)
                End If 'showsimple

            Next i

        Catch ex As Exception
            cLog.AddAction(ex, Reflection.MethodBase.GetCurrentMethod)
        End Try

        fraDriveLetters.ResumeLayout()

    End Sub

    Private Sub QuitToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles QuitToolStripMenuItem.Click
        ExitProg()
    End Sub

    ''' <summary>
    ''' If a resize ends with the form minimized, it is set back to Normal and hidden, so the next
    ''' Showlist starts from a normal window state.
    ''' </summary>
    Private Sub frmMain_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ResizeEnd
        If Me.WindowState = Windows.Forms.FormWindowState.Minimized Then
            Me.WindowState = Windows.Forms.FormWindowState.Normal
            Me.Visible = False
            Showing = False
        End If
    End Sub

    ''' <summary>
    ''' The ".." row moves up one level and rescans, and a folder row moves into that folder; text
    ''' and shortcut rows run.
    ''' </summary>
    Private Sub List1_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles List1.DoubleClick
        Dim Entry As clsEntry

        Entry = CType(List1.SelectedItem, clsEntry)
        If Not Entry Is Nothing Then
            If Entry.Filetype = FileType.Folder Then
                If Entry.Title = ".." Then
                    CurrentFolder = cFile.RemoveLastFolder(CurrentFolder)
                    ' If the parent is shorter than TASKPATH, the folder is reset to TASKPATH, so
                    ' repeated ".." steps cannot leave the tasks root.
                    If CurrentFolder.Length < TASKPATH.Length Then CurrentFolder = TASKPATH
                    ScanTasks(CurrentFolder)
                Else
                    ' Title was upper-cased in ScanTasks, so the folder's own name is taken from its
                    ' path; paths are case-sensitive outside Windows.
                    CurrentFolder = Path.Combine(CurrentFolder, cFile.LastFolder(Entry.FileWithPath))
                    ScanTasks(CurrentFolder)
                End If

            ElseIf Entry.Filetype = FileType.Text Then
                RunCommands(Entry.FileWithPath)
            ElseIf Entry.Filetype = FileType.Shortcut Then
                RunShortcut(Entry.FileWithPath)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Only text entries update the preview; folder and shortcut rows leave the previous preview
    ''' text in place, and any error here is silently ignored.
    ''' </summary>
    Private Sub List1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles List1.SelectedIndexChanged
        Try
            Dim Entry As clsEntry
            Entry = CType(List1.SelectedItem, clsEntry)
            If Not Entry Is Nothing Then
                If Entry.Filetype = FileType.Text Then
                    txtPreview.Text = FileContent(Entry.FileWithPath)
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub QuickStartGuideToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles QuickStartGuideToolStripMenuItem.Click
        Dim WWW As New clsWww
        WWW.VisitLorbetoCom("yLaunch2_Quickstart.html")
    End Sub

    ''' <summary>
    ''' Clears the balloon, then runs a check with the updater form shown, because SuppressForm is
    ''' false.
    ''' </summary>
    Private Sub NotifyIcon1_BalloonTipClicked(ByVal sender As Object, ByVal e As System.EventArgs) Handles NotifyIcon1.BalloonTipClicked
        Try
            NotifyIcon1.BalloonTipIcon = ToolTipIcon.None
            NotifyIcon1.BalloonTipText = ""
            NotifyIcon1.BalloonTipTitle = ""
            cDelay.DoEvents()
            CheckForUpdate(False, False)
        Catch ex As Exception
            cLog.AddAction(ex, Reflection.MethodBase.GetCurrentMethod)
        End Try
    End Sub


    ''' <summary>
    ''' A left click toggles the form; other mouse buttons are left to the tray icon's own handling.
    ''' </summary>
    Private Sub NotifyIcon1_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles NotifyIcon1.MouseClick
        If e.Button = Windows.Forms.MouseButtons.Left Then
            If Showing Then
                Showing = False
                Me.Hide()
                Showing = False 'form now invisible
            Else
                Showlist()
            End If
        End If
    End Sub

    ''' <summary>
    ''' The timer is one-shot: it is disabled on its first tick, and an automatic check runs with
    ''' the updater form suppressed only when auto-checking is on and DoCheckNow returns true.
    ''' </summary>
    Private Sub TimerUpdate_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TimerUpdate.Tick
        TimerUpdate.Enabled = False

        If Not Updater.NoAutoCheck Then

            If Updater.DoCheckNow Then
                CheckForUpdate(True, False)
            End If
        End If
    End Sub

    Private Sub WhyFreeToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WhyFreeToolStripMenuItem.Click
        Dim WWW As New clsWww
        WWW.VisitLorbetoCom("WhyFree.html")
    End Sub

    ''' <summary>
    ''' The Beta flag selects both the links and the installer file name, for example
    ''' "yLaunch2BetaUpd.exe" for beta; the running version and product name are passed so the
    ''' updater can compare against them.
    ''' </summary>
    Private Sub CheckForUpdate(ByVal SuppressForm As Boolean, ByVal Beta As Boolean)
        Dim WWW As New clsWww
        Dim VersionPath As String
        Dim InfoPath As String
        Dim UpdateFilename As String

        VersionPath = WWW.GenVersionLink(ProgName, Beta)
        InfoPath = WWW.GenDetailsLink(ProgName, Beta)
        If Beta Then
            UpdateFilename = "yLaunch2BetaUpd.exe"
        Else
            UpdateFilename = "yLaunch2Upd.exe"
        End If

        Updater.CheckForUpdate(SuppressForm, VersionPath, InfoPath, UpdateFilename, DATAPATH, My.Application.Info.Version.ToString, My.Application.Info.ProductName)
    End Sub

    Private WithEvents Updater As frmUpdater

    Private Sub Updater_NewVersionAvailable(ByVal VersionString As String) Handles Updater.NewVersionAvailable
        ' The balloon is requested for 10000 ms; clicking it leads to
        ' NotifyIcon1_BalloonTipClicked, which runs a visible check.
        NotifyIcon1.ShowBalloonTip(10000, "Update available", VersionString & " is available. Click here for details.", ToolTipIcon.Info)
    End Sub

    Public Sub Updater_Finished() Handles Updater.Finished
        cLog.Add("Updater has finished.")
    End Sub

    Public Sub Updater_Status(ByVal Message As String) Handles Updater.Status
        tsbStatus.Text = Message
    End Sub

    Public Sub Updater_InstallFile(ByVal SaveToFolder As String, ByVal UpdateFilename As String) Handles Updater.InstallFile
        ' Stores the installer path so that ExitProg runs it after the program has closed its
        ' settings and log.
        RunOnExit = Path.Combine(SaveToFolder, UpdateFilename)
    End Sub

    Private Sub YLaunchHomePageToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles YLaunchHomePageToolStripMenuItem.Click
        Dim WWW As New clsWww
        WWW.VisitLorbetoCom("yLaunch2.html")
    End Sub

    ''' <summary>
    ''' Moves data from the program folder into DATAPATH: it erases the old log, moves the old
    ''' settings file to SETTINGS_FILE if present, and moves each file in the old Tasks folder into
    ''' TASKPATH before erasing that folder. Any error is logged and startup continues.
    ''' </summary>
    Private Sub MoveOldFiles()
        Try
            Dim OldData As String
            Dim OldIni As String
            Dim FileList As clsCollection(Of String)

            OldData = Path.Combine(App.App.Path, "Tasks")
            cFile.EraseFile(Path.Combine(App.App.Path, "log.txt"))
            OldIni = Path.Combine(App.App.Path, "ylaunch.ini")
            If cFile.FileExists(OldIni) Then
                cLog.AddAction("Moving old settings file")
                cFile.MoveFile(OldIni, SETTINGS_FILE)
            End If

            If cFile.FolderExists(OldData) Then
                FileList = New clsCollection(Of String)
                cFile.FillFiles(OldData, "*.*", FileList)
                If FileList.Count() > 0 Then
                    cLog.AddAction("Moving old data")
                    For Each Filename As String In FileList
                        cFile.MoveFile(Path.Combine(OldData, Filename), Path.Combine(TASKPATH, Filename))
                    Next
                End If
                cFile.EraseFolder(OldData, False)
            End If

        Catch ex As Exception
            cLog.AddAction(ex, Reflection.MethodBase.GetCurrentMethod)
        End Try

    End Sub

    Private Sub CheckForUpdateToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckForUpdateToolStripMenuItem.Click
        CheckForUpdate(False, False)
    End Sub

    Private Sub CheckForBetaVersionToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckForBetaVersionToolStripMenuItem.Click
        CheckForUpdate(False, True)
    End Sub

    Private Sub ViewLogFileToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ViewLogFileToolStripMenuItem.Click
        cLog.WriteActionsToLog(vbNewLine)
        cFile.RunFile(cLog.CurrentLogFilename)
    End Sub

    Private Sub NotifyIcon1_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles NotifyIcon1.MouseDoubleClick
    End Sub

    Private Sub fraDriveLetters_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles fraDriveLetters.Paint

    End Sub

    Private Sub frmMain_Move(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Move
        ' Window settings are stored on every move, so the last position is kept even if the
        ' program does not exit through ExitProg.
        cSettingsW.StoreWindowSettings("Main", Me)
    End Sub

    Private Sub ctxList_Opening(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles ctxList.Opening

    End Sub

    ''' <summary>
    ''' Copies each selected text task to "&lt;title&gt;_copy.txt" in CurrentFolder; for example an
    ''' entry titled Backup becomes Backup_copy.txt. An existing copy is never overwritten: the
    ''' conflict is logged and reported once after the whole selection has been processed.
    ''' </summary>
    Private Sub ctxDuplicate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ctxDuplicate.Click
        Try
            Dim Entry As clsEntry
            Dim CloneFile As String
            Dim NewFilename As String
            Dim BadFile As Boolean

            BadFile = False

            If MsgBox("Are you sure you want to duplicate the selected item(s)?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then

                For Each Entry In List1.SelectedItems
                    If Entry.Filetype = FileType.Text Then
                        CloneFile = Entry.Title & "_copy.txt"
                        NewFilename = Path.Combine(CurrentFolder, CloneFile)
                        If cFile.FileExists(NewFilename) Then
                            BadFile = True
                            cLog.Add("File " & NewFilename & " already exists, cannot create a new copy.")
                        Else
                            cFile.WriteUnicodeForced(NewFilename, FileContent(Entry.FileWithPath))
                        End If
                    End If
                Next
                ScanTasks(CurrentFolder)
                If BadFile Then
                    MsgBox("One or more tasks could not be cloned due to filename conflicts. See the log file for more.")
                End If
            End If
        Catch ex As Exception

        End Try


    End Sub

    ''' <summary>
    ''' Returns the full path of a selected text or shortcut entry; for a folder row or no selection
    ''' it returns "".
    ''' </summary>
    Private Function SelectedFilename() As String
        Dim Entry As clsEntry

        Entry = CType(List1.SelectedItem, clsEntry)
        If Not Entry Is Nothing Then
            If Entry.Filetype = FileType.Text Or Entry.Filetype = FileType.Shortcut Then
                Return Entry.FileWithPath
            Else
                Return ""
            End If
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Any read error becomes "", so the preview shows nothing, RunCommands runs no lines and a
    ''' duplicate ends up empty.
    ''' </summary>
    Private Function FileContent(ByVal Filename As String) As String
        Try
            Return cFile.ReadUnicodeForcedF(Filename)
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Renames a text or shortcut file within its folder and keeps its extension; for example
    ''' Work.txt renamed to Home becomes Home.txt. An empty or unchanged name does nothing, and an
    ''' existing target cancels.
    ''' </summary>
    Private Sub ctxRename_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ctxRename.Click
        Dim Entry As clsEntry
        Dim NewContent As String
        Dim NewName As String
        Dim OldFilename As String
        Dim NewFilename As String



        Entry = CType(List1.SelectedItem, clsEntry)
        If Not Entry Is Nothing Then
            If Entry.Filetype = FileType.Text Or Entry.Filetype = FileType.Shortcut Then
                OldFilename = Entry.FileWithPath
                Dim BareFilename As String = cFile.FileWithoutExt(Entry.BareFile)
                NewName = InputBox("Rename " & BareFilename, "Rename", BareFilename)
                If Not NewName = "" And Not NewName = BareFilename Then
                    NewFilename = Path.Combine(cFile.PathOnly(OldFilename), NewName & "." & cFile.ExtOnly(OldFilename))

                    If cFile.FileExists(NewFilename) Then
                        MsgBox(NewFilename & " already exists. Cancelled.", MsgBoxStyle.Critical)
                    Else
                        ' The new file is written before the old one is erased, and only when the
                        ' old one could be read.
                        Try
                            NewContent = cFile.ReadUnicodeForcedF(OldFilename)
                        Catch ex As Exception
                            MsgBox(OldFilename & " cannot be read. Cancelled.", MsgBoxStyle.Critical)
                            Exit Sub
                        End Try
                        cFile.WriteUnicodeForced(NewFilename, NewContent)
                        cFile.EraseFile(OldFilename)
                        ScanTasks(CurrentFolder)
                    End If
                End If
            End If
        End If
    End Sub

    Private Sub OpenTaskFolderToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OpenTaskFolderToolStripMenuItem.Click
        cFile.RunFile(TASKPATH)
    End Sub

    ''' <summary>
    ''' The name is stripped of invalid file characters before the empty check, so input made only
    ''' of such characters creates nothing. The new file starts with a # line, which RunCommands
    ''' skips.
    ''' </summary>
    Private Sub NewItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NewTaskToolStripMenuItem.Click, ctxNew.Click
        Dim Newname As String
        Dim NewFilename As String

        Newname = InputBox("Rename FileNoExt", "Enter a name for your task")
        Newname = cFile.StripBadFileChar(Newname)
        If Newname = "" Then Exit Sub
        NewFilename = Path.Combine(CurrentFolder, Newname & ".txt")
        If cFile.FileExists(NewFilename) Then
            MsgBox("That filename is already in use")
        Else
            cFile.WriteUnicodeForced(NewFilename, "# Paste one or more files you want to run below, including full path and enclosed in double quotes")
            ScanTasks(CurrentFolder)
        End If

    End Sub

    Private Sub RescanDrivesToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RescanDrivesToolStripMenuItem.Click
        ' Rebuilds the drive strip on request, for drives attached or removed while the form stays
        ' open.
        SetupDriveLetters()
    End Sub
End Class
