''' <summary>
''' The update check and web pages, run against the stand-in site on this machine.
''' </summary>
Public Class UpdateTests

    ''' <summary>
    ''' A new home whose ini points the web links at a stand-in site serving a folder that
    ''' publishes Version (for the beta too), with the automatic check turned on.
    ''' </summary>
    Private Function SiteHome(Version As String, ByRef Data As String) As LorbetoWeb.clsLorbetoWeb
        Data = NewHome()
        Dim Site As String = Path.Combine(Data, "site", "updates")
        Directory.CreateDirectory(Site)
        For Each Kind As String In {"", "Beta"}
            File.WriteAllText(Path.Combine(Site, "yLaunch2" & Kind & "Version.txt"), Version & vbLf)
            File.WriteAllText(Path.Combine(Site, "yLaunch2" & Kind & "Details.txt"), Kind & " details of " & Version)
            File.WriteAllText(Path.Combine(Site, "yLaunch2" & Kind & "Upd.exe"), Kind & " installer")
        Next
        ' Binding port 0 makes the system pick a free loopback port. The listener is stopped again
        ' so that clsLorbetoWeb can bind that port.
        Dim Free As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        Free.Start()
        Dim Port As Integer = CType(Free.LocalEndpoint, Net.IPEndPoint).Port
        Free.Stop()
        Dim Web As New LorbetoWeb.clsLorbetoWeb(Path.Combine(Data, "site"), Port)
        ' Writing the ini replaces the one NewHome wrote, so only WebRoot remains and NoAutoCheck
        ' is dropped.
        File.WriteAllText(Path.Combine(Data, "yLaunch.ini"), "WebRoot=" & Web.Root & vbLf)
        Return Web
    End Function

    Private Function Updater(Main As yLaunch2.frmMain) As LibLorbetoWin.frmUpdater
        ' Reads frmMain's private _Updater field through reflection, since the updater form is not
        ' exposed.
        Return CType(GetType(yLaunch2.frmMain).GetField("_Updater", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(Main), LibLorbetoWin.frmUpdater)
    End Function

    Private Function RunOnExit(Main As yLaunch2.frmMain) As String
        ' RunOnExit stays Nothing until an installer is accepted; the beta test asserts this after
        ' Cancel.
        Return CStr(GetType(yLaunch2.frmMain).GetField("RunOnExit", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(Main))
    End Function

    <Fact>
    Public Sub AutomaticCheckRaisesNewVersionAndTheBalloonClickOffersTheInstaller()
        Dim Data As String = Nothing
        Using Web = SiteHome("99.0.0.0", Data), Main = StartMain()
            Dim Raised As String = Nothing
            AddHandler Updater(Main).NewVersionAvailable, Sub(V) Raised = V
            ' StartMain disabled the timer, so the tick handler is called directly. The asserts
            ' that follow expect the check to have finished within that call.
            Raise(Main, "TimerUpdate_Tick")
            Assert.EndsWith(" 99.0.0.0", Raised)
            Assert.EndsWith("99.0.0.0 is available.", Main.tsbStatus.Text)
            ' An automatic check only reports the new version. The updater stays hidden until the
            ' balloon is clicked.
            Assert.False(Updater(Main).Visible)
            Assert.False(Updater(Main).DoCheckNow)

            Raise(Main, "NotifyIcon1_BalloonTipClicked")
            Assert.True(Updater(Main).Visible)
            Assert.Equal(" details of 99.0.0.0", Updater(Main).txtDetails.Text)
            Updater(Main).cmdInstall.PerformClick()
            ' The installer is downloaded into the data folder rather than run at once. Its path
            ' is kept in RunOnExit for when the program quits.
            Assert.Equal(" installer", File.ReadAllText(Path.Combine(Data, "yLaunch2Upd.exe")))
            Assert.Equal(Path.Combine(Data, "yLaunch2Upd.exe"), RunOnExit(Main))
            Assert.EndsWith("will be installed when the program quits.", Main.tsbStatus.Text)
            ' Mono's icon would otherwise close its balloon from the finalizer, after the display is gone.
            Main.NotifyIcon1.Visible = False
        End Using
    End Sub

    <Fact>
    Public Sub BetaCheckUsesTheBetaFilesAndDecliningInstallsNothing()
        Dim Data As String = Nothing
        Using Web = SiteHome("99.0.0.0", Data), Main = StartMain()
            ' The beta menu item opens the updater directly, filled from the Beta files.
            Main.CheckForBetaVersionToolStripMenuItem.PerformClick()
            Assert.Equal("Beta details of 99.0.0.0", Updater(Main).txtDetails.Text)
            Updater(Main).cmdCancel.PerformClick()
            Assert.Null(RunOnExit(Main))

            Main.CheckForBetaVersionToolStripMenuItem.PerformClick()
            Updater(Main).cmdInstall.PerformClick()
            Assert.Equal("Beta installer", File.ReadAllText(Path.Combine(Data, "yLaunch2BetaUpd.exe")))
            Assert.EndsWith("yLaunch2BetaUpd.exe", RunOnExit(Main))
        End Using
    End Sub

    <Fact>
    Public Sub SameOrOlderVersionIsUpToDateAndAnUnreachableSiteEndsQuietly()
        Dim Data As String = Nothing
        ' The site publishes 0.1, which the test expects to be no newer than the running version,
        ' so nothing is offered.
        Using Web = SiteHome("0.1", Data), Main = StartMain()
            Main.CheckForUpdateToolStripMenuItem.PerformClick()
            Assert.EndsWith(" is up to date.", Main.tsbStatus.Text)
            Assert.False(Updater(Main).Visible)

            ' Disposing the site leaves its port closed. The check must then fail with a status
            ' message and still log that the updater finished.
            Web.Dispose()
            Main.CheckForUpdateToolStripMenuItem.PerformClick()
            Assert.StartsWith("Could not check for a new version: ", Main.tsbStatus.Text)
            Assert.EndsWith("Updater has finished.", File.ReadAllLines(Path.Combine(Data, "log.txt")).Last())
        End Using
    End Sub

    <Fact>
    Public Sub HelpPagesOpenOnTheSiteAndAboutShowsNameAndVersion()
        ' Passing Nothing for the ByRef argument discards the data folder, which this test does
        ' not need.
        Using Web = SiteHome("1.0", Nothing), Main = StartMain()
            Dim Opened As String = FakeOpener()
            Main.QuickStartGuideToolStripMenuItem.PerformClick()
            ' Waiting after each click keeps the opener's appended lines in click order. Field 2
            ' of each "folder|count|arguments" line is the URL handed over.
            WaitForLines(Opened, 1)
            Main.YLaunchHomePageToolStripMenuItem.PerformClick()
            WaitForLines(Opened, 2)
            Main.WhyFreeToolStripMenuItem.PerformClick()
            Assert.Equal({Web.Root & "yLaunch2_Quickstart.html", Web.Root & "yLaunch2.html", Web.Root & "WhyFree.html"},
                         WaitForLines(Opened, 3).Select(Function(L) L.Split("|"c)(2)))

            Main.mnuAbout.PerformClick()
            Dim About = Application.OpenForms.OfType(Of LibLorbetoWin.frmAbout).Single()
            ' The expected label text is a name without spaces, then a line "Version" followed by
            ' a dotted number.
            Assert.Matches("^\S+\r\nVersion \d+(\.\d+)+\r\n", About.lblAbout.Text)
            About.Close()
        End Using
    End Sub
End Class
