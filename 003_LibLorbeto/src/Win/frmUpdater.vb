Namespace LibLorbetoWin

    ''' <summary>
    ''' Checks the web site for a newer version of the program. When one is published it either
    ''' raises NewVersionAvailable (SuppressForm) or shows its details and offers to download the
    ''' installer, which InstallFile then hands to the program. Finished ends every check; Status
    ''' tells how it goes. The time of the last check is kept in the program's settings file.
    ''' </summary>
    Public Class frmUpdater
        Inherits Form

        Public Event NewVersionAvailable(VersionString As String)
        Public Event Status(Message As String)
        Public Event InstallFile(SaveToFolder As String, UpdateFilename As String)
        Public Event Finished()

        Private mvarSettingsFile As String
        Private mvarNoAutoCheck As Boolean
        Private mvarInstallerLink As String
        Private mvarSaveToFolder As String
        Private mvarUpdateFilename As String

        Public txtDetails As New TextBox
        Public WithEvents cmdInstall As New Button
        Public WithEvents cmdCancel As New Button

        ''' <summary>
        ''' NoAutoCheck is the value of the NoAutoCheck setting while the settings file has none.
        ''' </summary>
        Public Sub New(SettingsFile As String, NoAutoCheck As Boolean)
            mvarSettingsFile = SettingsFile
            mvarNoAutoCheck = NoAutoCheck
            StartPosition = FormStartPosition.CenterScreen
            ClientSize = New Size(420, 300)
            txtDetails.Multiline = True
            txtDetails.ReadOnly = True
            txtDetails.ScrollBars = ScrollBars.Vertical
            txtDetails.SetBounds(8, 8, 404, 248)
            cmdInstall.Text = "Download and install"
            cmdInstall.SetBounds(172, 264, 150, 28)
            cmdCancel.Text = "Not now"
            cmdCancel.SetBounds(330, 264, 82, 28)
            Controls.AddRange({txtDetails, cmdInstall, cmdCancel})
        End Sub

        ''' <summary>
        ''' True when the user turned the automatic check off (setting NoAutoCheck).
        ''' </summary>
        Public ReadOnly Property NoAutoCheck As Boolean
            Get
                Return CBool(Globals.cSettings.GetSetting("NoAutoCheck", mvarNoAutoCheck.ToString()))
            End Get
        End Property

        ''' <summary>
        ''' True when no check has been made today.
        ''' </summary>
        Public ReadOnly Property DoCheckNow As Boolean
            Get
                Return Globals.cSettings.GetSetting("LastUpdateCheck", "") <> Today.ToString("yyyy-MM-dd")
            End Get
        End Property

        ''' <summary>
        ''' Reads the published version from VersionLink and compares it with CurrentVersion. The
        ''' installer is UpdateFilename in VersionLink's folder and is saved into SaveToFolder.
        ''' </summary>
        Public Sub CheckForUpdate(SuppressForm As Boolean, VersionLink As String, DetailsLink As String, UpdateFilename As String, SaveToFolder As String, CurrentVersion As String, ProductName As String)
            RaiseEvent Status("Checking for a new version of " & ProductName & "...")
            Try
                Dim Published As String = Download(VersionLink).Trim()
                Globals.cSettings.SetSetting("LastUpdateCheck", Today.ToString("yyyy-MM-dd"))
                Globals.cSettings.SaveSettings(mvarSettingsFile)

                If New Version(Published) <= New Version(CurrentVersion) Then
                    RaiseEvent Status(ProductName & " " & CurrentVersion & " is up to date.")
                ElseIf SuppressForm Then
                    RaiseEvent Status(ProductName & " " & Published & " is available.")
                    RaiseEvent NewVersionAvailable(ProductName & " " & Published)
                Else
                    mvarInstallerLink = VersionLink.Substring(0, VersionLink.LastIndexOf("/"c) + 1) & UpdateFilename
                    mvarSaveToFolder = SaveToFolder
                    mvarUpdateFilename = UpdateFilename
                    Text = ProductName & " " & Published & " is available"
                    txtDetails.Text = Download(DetailsLink)
                    RaiseEvent Status(ProductName & " " & Published & " is available.")
                    Show()
                    ' Finished follows when the user answers.
                    Exit Sub
                End If
            Catch ex As Exception
                Globals.cLog.AddAction(ex, Reflection.MethodBase.GetCurrentMethod)
                RaiseEvent Status("Could not check for a new version: " & ex.Message)
            End Try
            RaiseEvent Finished()
        End Sub

        Private Sub cmdInstall_Click(sender As Object, e As EventArgs) Handles cmdInstall.Click
            Hide()
            Try
                RaiseEvent Status("Downloading " & mvarUpdateFilename & "...")
                File.WriteAllBytes(Path.Combine(mvarSaveToFolder, mvarUpdateFilename), DownloadBytes(mvarInstallerLink))
                RaiseEvent Status(mvarUpdateFilename & " will be installed when the program quits.")
                RaiseEvent InstallFile(mvarSaveToFolder, mvarUpdateFilename)
            Catch ex As Exception
                Globals.cLog.AddAction(ex, Reflection.MethodBase.GetCurrentMethod)
                RaiseEvent Status("Could not download the new version: " & ex.Message)
            End Try
            RaiseEvent Finished()
        End Sub

        Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
            Hide()
            RaiseEvent Finished()
        End Sub

        ''' <summary>
        ''' Closing the window declines the update; the form is kept for the next check.
        ''' </summary>
        Private Sub frmUpdater_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
            If e.CloseReason = CloseReason.UserClosing Then
                e.Cancel = True
                cmdCancel.PerformClick()
            End If
        End Sub

        Private Function Download(Link As String) As String
            Return System.Text.Encoding.UTF8.GetString(DownloadBytes(Link))
        End Function

        Private Function DownloadBytes(Link As String) As Byte()
            Dim Request As Net.WebRequest = Net.WebRequest.Create(Link)
            Request.Timeout = 15000
            Using Response As Net.WebResponse = Request.GetResponse(), Data As New MemoryStream
                Response.GetResponseStream().CopyTo(Data)
                Return Data.ToArray()
            End Using
        End Function
    End Class
End Namespace
