Namespace LibLorbetoWin.Globals

    ''' <summary>
    ''' The helper objects of Windows programs. cFile, cLog and cText hand on the objects of
    ''' LibLorbeto.Globals, so both names reach one file helper and one log.
    ''' </summary>
    Public Module modGlobals
        Public ReadOnly cSettings As New clsSettings
        Public ReadOnly cSettingsW As New clsSettingsW
        Public ReadOnly cSpecialFolders As New clsSpecialFolders
        Public ReadOnly cDelay As New clsDelay

        Public ReadOnly Property cFile As LibLorbeto.clsFile
            Get
                Return LibLorbeto.Globals.cFile
            End Get
        End Property

        Public ReadOnly Property cLog As LibLorbeto.clsLog
            Get
                Return LibLorbeto.Globals.cLog
            End Get
        End Property

        Public ReadOnly Property cText As LibLorbeto.clsText
            Get
                Return LibLorbeto.Globals.cText
            End Get
        End Property
    End Module
End Namespace

Namespace LibLorbetoWin.App

    ''' <summary>
    ''' The program's own folder (App.App.Path); hands on LibLorbeto.Compat.App.
    ''' </summary>
    Public Module App
        Public ReadOnly Property Path As String
            Get
                Return LibLorbeto.Compat.App.Path
            End Get
        End Property
    End Module
End Namespace

Namespace LibLorbetoWin

    ''' <summary>
    ''' Drive kinds, as cFile.DriveType reports them.
    ''' </summary>
    Public Enum DriveTypes
        NoDriveType = 0
        NotReady = 1
        RemovableDrive = 2
        FixedDrive = 3
        RemoteDrive = 4
        CDRomDrive = 5
        RamDisk = 6
        Networkdrive = 7
    End Enum

    ''' <summary>
    ''' Small user-interface helpers.
    ''' </summary>
    Public Module cSubs

        ''' <summary>
        ''' Shows the wait cursor until NormalMouse.
        ''' </summary>
        Public Sub BusyMouse()
            Cursor.Current = Cursors.WaitCursor
        End Sub

        Public Sub NormalMouse()
            Cursor.Current = Cursors.Default
        End Sub
    End Module

    ''' <summary>
    ''' Pauses that keep the windows responding.
    ''' </summary>
    Public Class clsDelay

        ''' <summary>
        ''' Waits the given milliseconds while windows go on handling their messages.
        ''' </summary>
        Public Sub Sleep(Milliseconds As Integer)
            Dim Timer As Stopwatch = Stopwatch.StartNew()
            Do While Timer.ElapsedMilliseconds < Milliseconds
                Application.DoEvents()
                Threading.Thread.Sleep(10)
            Loop
        End Sub

        Public Sub DoEvents()
            Application.DoEvents()
        End Sub
    End Class

    ''' <summary>
    ''' Folders of the current user.
    ''' </summary>
    Public Class clsSpecialFolders

        ''' <summary>
        ''' The program's data folder under the user's local application data, named after the
        ''' company and product but not the version, so it is kept across updates.
        ''' </summary>
        Public ReadOnly Property LocalAppFolderNoVersion As String
            Get
                Dim Folder As String = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData)
                If Application.CompanyName <> "" Then Folder = Path.Combine(Folder, Application.CompanyName)
                Return Path.Combine(Folder, Application.ProductName)
            End Get
        End Property
    End Class
End Namespace
