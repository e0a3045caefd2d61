''' <summary>
''' Gives each test its own data home, so yLaunch2's data folder (and its Tasks folder) starts
''' empty. Mono reads HOME once, so tests/run sets a temporary HOME and each test a new
''' XDG_DATA_HOME (the local application data folder) inside it.
''' </summary>
Friend Module modTestHome

    ''' <summary>
    ''' Points XDG_DATA_HOME at a new folder and returns the data folder yLaunch2 will use in it.
    ''' Its ini file turns the automatic update check off and points the web links at a closed
    ''' port on this machine.
    ''' </summary>
    Public Function NewHome() As String
        Dim Home As String = Path.Combine(Environment.GetEnvironmentVariable("HOME"), Guid.NewGuid().ToString("N"))
        Environment.SetEnvironmentVariable("XDG_DATA_HOME", Home)
        Dim Data As String = LibLorbetoWin.Globals.cSpecialFolders.LocalAppFolderNoVersion
        Directory.CreateDirectory(Path.Combine(Data, "Tasks"))
        File.WriteAllText(Path.Combine(Data, "yLaunch.ini"), "NoAutoCheck=True" & vbLf & "WebRoot=http://127.0.0.1:9/" & vbLf)
        Return Data
    End Function

    ''' <summary>
    ''' Starts the main form as modStartup does (its Load runs on Show) and stops its update timer.
    ''' </summary>
    Public Function StartMain() As yLaunch2.frmMain
        Dim Main As New yLaunch2.frmMain
        Main.Show()
        Main.TimerUpdate.Enabled = False
        Return Main
    End Function
End Module
