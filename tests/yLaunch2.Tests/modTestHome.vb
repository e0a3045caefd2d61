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

''' <summary>
''' Drives the modal windows (message boxes, input boxes, frmEdit) that a menu item or button opens.
''' </summary>
Friend Module modModal

    ''' <summary>
    ''' Runs Act; each time it opens a modal window, the next of Responses answers it. Returns the
    ''' captions of the windows answered, their texts joined to them.
    ''' </summary>
    Public Function Answer(Act As Action, ParamArray Responses() As Action(Of Form)) As List(Of String)
        Dim Seen As New List(Of String)
        Dim Answered As New HashSet(Of Form)
        Dim Timer As New Timer With {.Interval = 100}
        AddHandler Timer.Tick, Sub()
                                   For Each F As Form In Application.OpenForms.Cast(Of Form).ToArray()
                                       If F.Modal AndAlso F.Visible AndAlso Not Answered.Contains(F) AndAlso Seen.Count < Responses.Length Then
                                           Answered.Add(F)
                                           Seen.Add(F.Text & ": " & String.Join(" ", AllControls(F).Select(Function(C) C.Text).Concat(OwnTexts(F))))
                                           Responses(Seen.Count - 1)(F)
                                       End If
                                   Next
                               End Sub
        Timer.Start()
        Try
            Act()
        Finally
            Timer.Stop()
            Timer.Dispose()
        End Try
        Return Seen
    End Function

    ''' <summary>
    ''' Clicks the window's button with this caption (access keys ignored).
    ''' </summary>
    Public Function Click(Caption As String) As Action(Of Form)
        Return Sub(F) AllControls(F).OfType(Of Button).First(Function(B) B.Text.Replace("&", "") = Caption).PerformClick()
    End Function

    ''' <summary>
    ''' Types Text into the window's first text box, then clicks OK.
    ''' </summary>
    Public Function Type(Text As String) As Action(Of Form)
        Return Sub(F)
                   AllControls(F).OfType(Of TextBox).First().Text = Text
                   Click("OK")(F)
               End Sub
    End Function

    ''' <summary>
    ''' The texts a window holds in its own string fields (a message box draws its message).
    ''' </summary>
    Private Function OwnTexts(F As Form) As IEnumerable(Of String)
        Return F.GetType().GetFields(Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.DeclaredOnly) _
            .Where(Function(Field) Field.FieldType Is GetType(String)).Select(Function(Field) CStr(Field.GetValue(F)))
    End Function

    Public Function AllControls(Parent As Control) As IEnumerable(Of Control)
        Return Parent.Controls.Cast(Of Control).SelectMany(Function(C) {C}.Concat(AllControls(C)))
    End Function

    ''' <summary>
    ''' Calls one of the form's event handlers, as the event it handles would.
    ''' </summary>
    Public Sub Raise(Target As Object, Handler As String, Optional Args As EventArgs = Nothing, Optional Sender As Object = Nothing)
        Target.GetType().GetMethod(Handler, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public).Invoke(Target, {If(Sender, Target), If(Args, EventArgs.Empty)})
    End Sub

    ''' <summary>
    ''' Writes an executable script that appends its working folder, the number of its arguments
    ''' and the arguments, as "folder|count|arguments", to Log.
    ''' </summary>
    Public Function Recorder(Folder As String, Name As String, Log As String) As String
        Directory.CreateDirectory(Folder)
        Dim Script As String = Path.Combine(Folder, Name)
        File.WriteAllText(Script, "#!/bin/sh" & vbLf & "echo ""$PWD|$#|$*"" >> '" & Log & "'" & vbLf)
        Process.Start("chmod", "+x """ & Script & """").WaitForExit()
        Return Script
    End Function

    ''' <summary>
    ''' The lines of the file once it holds at least Count of them (waits up to 10 s).
    ''' </summary>
    Public Function WaitForLines(Filename As String, Count As Integer) As String()
        For i As Integer = 1 To 100
            If File.Exists(Filename) AndAlso File.ReadAllLines(Filename).Length >= Count Then Exit For
            Threading.Thread.Sleep(100)
        Next
        If Not File.Exists(Filename) Then Return {}
        Return File.ReadAllLines(Filename)
    End Function
End Module

''' <summary>
''' Records what yLaunch2 hands to the desktop's opener.
''' </summary>
Friend Module modOpener

    ''' <summary>
    ''' Makes a recorder the browser that xdg-open falls back to on a desktop without its own
    ''' opener; returns the file it logs to.
    ''' </summary>
    Public Function FakeOpener() As String
        Dim Folder As String = Path.Combine(Environment.GetEnvironmentVariable("XDG_DATA_HOME"), "bin")
        Dim Log As String = Path.Combine(Folder, "opened.log")
        Environment.SetEnvironmentVariable("BROWSER", Recorder(Folder, "browser", Log))
        ' No desktop files, so no other application is chosen for a folder or document.
        Environment.SetEnvironmentVariable("XDG_DATA_DIRS", Folder)
        Return Log
    End Function
End Module
