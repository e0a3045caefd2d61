''' <summary>
''' Run as "yLaunch2.Tests.exe folder file": starts yLaunch2's main form, hands it the installer
''' file in folder as the updater would, writes its data folder to the output, and quits through
''' File > Quit, which ends the process.
''' </summary>
Friend Module modQuitHost

    Public Sub Main(Args() As String)
        Dim Main As New yLaunch2.frmMain
        Main.Show()
        Main.TimerUpdate.Enabled = False
        LibLorbetoWin.Globals.cSettings.SetSetting("Quit", "saved")
        Main.Updater_InstallFile(Args(0), Args(1))
        Console.WriteLine(yLaunch2.DATAPATH)
        Main.mnuEnd.PerformClick()
    End Sub
End Module
