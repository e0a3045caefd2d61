Imports System.Text
Imports LibLorbetoWin

Namespace LibLorbeto

    ''' <summary>
    ''' File and path helpers. Paths may use \ or / as separators; both are treated alike.
    ''' </summary>
    Public Class clsFile

        Private Shared ReadOnly Separators() As Char = {"\"c, "/"c}
        ' Characters Windows refuses in a file name, plus the control characters.
        Private Const BadFileChars As String = "\/:*?""<>|"

#Region "Path parts"
        ''' <summary>
        ''' The folder part of a path, without a trailing separator (a root keeps its own):
        ''' C:\Tools\app.exe gives C:\Tools, notepad gives "".
        ''' </summary>
        Public Function PathOnly(Filename As String) As String
            Dim Pos As Integer = Filename.LastIndexOfAny(Separators)
            If Pos < 0 Then Return ""
            If Pos = 0 OrElse Filename(Pos - 1) = ":"c Then Return Filename.Substring(0, Pos + 1)
            Return Filename.Substring(0, Pos)
        End Function

        ''' <summary>
        ''' The file name without its folder; with NoExtension also without its extension.
        ''' </summary>
        Public Function FileOnly(Filename As String, Optional NoExtension As Boolean = False) As String
            Dim Bare As String = Filename.Substring(Filename.LastIndexOfAny(Separators) + 1)
            If NoExtension Then Return FileWithoutExt(Bare)
            Return Bare
        End Function

        ''' <summary>
        ''' Drops the extension and its dot: work.txt gives work.
        ''' </summary>
        Public Function FileWithoutExt(Filename As String) As String
            Dim Pos As Integer = Filename.LastIndexOf("."c)
            If Pos <= Filename.LastIndexOfAny(Separators) Then Return Filename
            Return Filename.Substring(0, Pos)
        End Function

        ''' <summary>
        ''' The extension without its dot, as written: C:\a\work.txt gives txt.
        ''' </summary>
        Public Function ExtOnly(Filename As String) As String
            Dim Pos As Integer = Filename.LastIndexOf("."c)
            If Pos <= Filename.LastIndexOfAny(Separators) Then Return ""
            Return Filename.Substring(Pos + 1)
        End Function

        ''' <summary>
        ''' The root of the file name, with no folder and no extension.
        ''' </summary>
        Public Function FileRootExPath(Filename As String) As String
            Return FileWithoutExt(FileOnly(Filename))
        End Function

        ''' <summary>
        ''' The name of the last folder of a path: C:\Tasks\Work\ gives Work.
        ''' </summary>
        Public Function LastFolder(Folder As String) As String
            Return FileOnly(Folder.TrimEnd(Separators))
        End Function

        ''' <summary>
        ''' The parent folder, with its trailing separator: C:\Tasks\Work gives C:\Tasks\.
        ''' </summary>
        Public Function RemoveLastFolder(Folder As String) As String
            Dim Trimmed As String = Folder.TrimEnd(Separators)
            Return Trimmed.Substring(0, Trimmed.LastIndexOfAny(Separators) + 1)
        End Function

        ''' <summary>
        ''' Removes the characters a file name may not hold; the result may be "".
        ''' </summary>
        Public Function StripBadFileChar(Filename As String) As String
            Dim Result As New StringBuilder
            For Each C As Char In Filename
                If BadFileChars.IndexOf(C) < 0 AndAlso Not Char.IsControl(C) Then Result.Append(C)
            Next
            Return Result.ToString()
        End Function
#End Region

#Region "Files and folders"
        Public Function FileExists(Filename As String) As Boolean
            Return File.Exists(Filename)
        End Function

        Public Function FolderExists(Folder As String) As Boolean
            Return Directory.Exists(Folder)
        End Function

        ''' <summary>
        ''' Creates the folder, with any missing parents, when it is not there yet.
        ''' </summary>
        Public Sub MkMissingDir(Folder As String)
            If Not Directory.Exists(Folder) Then Directory.CreateDirectory(Folder)
        End Sub

        ''' <summary>
        ''' Erases the file if it is there; returns False when it could not be erased.
        ''' </summary>
        Public Function EraseFile(Filename As String) As Boolean
            Try
                If File.Exists(Filename) Then File.Delete(Filename)
                Return True
            Catch ex As Exception
                Globals.cLog.AddAction(ex, Reflection.MethodBase.GetCurrentMethod)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Erases the folder. Without Recursive only an empty folder goes; returns False when it
        ''' could not be erased.
        ''' </summary>
        Public Function EraseFolder(Folder As String, Recursive As Boolean) As Boolean
            Try
                Directory.Delete(Folder, Recursive)
                Return True
            Catch ex As Exception
                Globals.cLog.AddAction(ex, Reflection.MethodBase.GetCurrentMethod)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Moves a file, replacing the destination if it exists.
        ''' </summary>
        Public Sub MoveFile(Source As String, Destination As String)
            If File.Exists(Destination) Then File.Delete(Destination)
            File.Move(Source, Destination)
        End Sub

        ''' <summary>
        ''' Adds to Files the bare names of the files in Folder that match Pattern, sorted by name.
        ''' Pattern is a wildcard ("*.txt", "*.*") or a list of extensions ("txt url").
        ''' </summary>
        Public Sub FillFiles(Folder As String, Pattern As String, Files As clsCollection(Of String))
            Dim Found As New List(Of String)
            For Each Part As String In Pattern.Split(" "c)
                If Part = "" Then Continue For
                If Not Part.Contains("*") AndAlso Not Part.Contains("?") Then Part = "*." & Part
                For Each Filename As String In Directory.GetFiles(Folder, Part)
                    Found.Add(FileOnly(Filename))
                Next
            Next
            Found.Sort(StringComparer.OrdinalIgnoreCase)
            For Each Filename As String In Found
                Files.Add(Filename)
            Next
        End Sub
#End Region

#Region "Reading and writing text"
        ''' <summary>
        ''' Reads the whole file; a byte order mark decides the encoding, else UTF-8.
        ''' </summary>
        Public Function ReadUnicodeForcedF(Filename As String) As String
            Return File.ReadAllText(Filename)
        End Function

        Public Sub ReadUnicodeForced(Filename As String, ByRef Content As String)
            Content = ReadUnicodeForcedF(Filename)
        End Sub

        ''' <summary>
        ''' Writes the text as Unicode, creating or overwriting the file.
        ''' </summary>
        Public Sub WriteUnicodeForced(Filename As String, Content As String)
            File.WriteAllText(Filename, Content, Encoding.Unicode)
        End Sub

        ''' <summary>
        ''' Reads the whole file as ANSI text, unless a byte order mark says otherwise.
        ''' </summary>
        Public Function ReadAsciiForcedF(Filename As String) As String
            Return File.ReadAllText(Filename, Encoding.Default)
        End Function

        ''' <summary>
        ''' Writes the text as ANSI, creating or overwriting the file; False when it fails.
        ''' </summary>
        Public Function WriteAsciiForced(Filename As String, Content As String) As Boolean
            Try
                File.WriteAllText(Filename, Content, Encoding.Default)
                Return True
            Catch ex As Exception
                Globals.cLog.AddAction(ex, Reflection.MethodBase.GetCurrentMethod)
                Return False
            End Try
        End Function

        Public Sub CopyFile(Source As String, Destination As String)
            File.Copy(Source, Destination, True)
        End Sub

        ''' <summary>
        ''' Writes or, with Append, adds plain text to the file.
        ''' </summary>
        Public Sub WriteTextFile(Filename As String, Content As String, Append As Boolean)
            If Append Then
                File.AppendAllText(Filename, Content)
            Else
                File.WriteAllText(Filename, Content)
            End If
        End Sub
#End Region

#Region "Running and drives"
        ''' <summary>
        ''' Opens a program, folder, document or link as the desktop would; returns False and logs
        ''' when it cannot be started.
        ''' </summary>
        Public Function RunFile(Filename As String, Optional WorkingFolder As String = "", Optional Parameters As String = "") As Boolean
            Try
                ' Outside Windows a local path's \ separators become /.
                If Path.DirectorySeparatorChar = "/"c AndAlso Not Filename.Contains("://") Then
                    Filename = Filename.Replace("\"c, "/"c)
                    WorkingFolder = WorkingFolder.Replace("\"c, "/"c)
                End If
                Dim Info As New ProcessStartInfo(Filename, Parameters)
                Info.UseShellExecute = True
                If WorkingFolder <> "" Then Info.WorkingDirectory = WorkingFolder
                Try
                    Process.Start(Info)
                Catch ex As ComponentModel.Win32Exception When Path.DirectorySeparatorChar = "/"c AndAlso
                    (Filename.Contains("://") OrElse Directory.Exists(Filename) OrElse File.Exists(Filename))
                    ' Outside Windows a folder, link or document is handed to the desktop's opener.
                    Process.Start("xdg-open", """" & Filename & """")
                End Try
                Return True
            Catch ex As Exception
                Globals.cLog.AddAction("Cannot run " & Filename & ": " & ex.Message)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' The kind of the drive with this letter (no colon); NoDriveType when there is none.
        ''' </summary>
        Public Function DriveType(Letter As String) As DriveTypes
            Dim Drive As DriveInfo = FindDrive(Letter)
            If Drive Is Nothing Then Return DriveTypes.NoDriveType
            If Not Drive.IsReady Then Return DriveTypes.NotReady
            Select Case Drive.DriveType
                Case IO.DriveType.Fixed : Return DriveTypes.FixedDrive
                Case IO.DriveType.Removable : Return DriveTypes.RemovableDrive
                Case IO.DriveType.Network : Return DriveTypes.Networkdrive
                Case IO.DriveType.CDRom : Return DriveTypes.CDRomDrive
                Case IO.DriveType.Ram : Return DriveTypes.RamDisk
                Case Else : Return DriveTypes.NoDriveType
            End Select
        End Function

        ''' <summary>
        ''' The volume label of the drive with this letter, or "" when it has none.
        ''' </summary>
        Public Function DriveLabel(Letter As String) As String
            Dim Drive As DriveInfo = FindDrive(Letter)
            If Drive Is Nothing OrElse Not Drive.IsReady Then Return ""
            Return Drive.VolumeLabel
        End Function

        Private Function FindDrive(Letter As String) As DriveInfo
            For Each Drive As DriveInfo In DriveInfo.GetDrives()
                If Drive.Name.StartsWith(Letter & ":", StringComparison.OrdinalIgnoreCase) Then Return Drive
            Next
            Return Nothing
        End Function
#End Region
    End Class
End Namespace
