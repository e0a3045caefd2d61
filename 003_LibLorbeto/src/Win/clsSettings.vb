Namespace LibLorbetoWin

    ''' <summary>
    ''' The program's settings: named values kept in an ini file as Name=Value lines. Names are
    ''' not case-sensitive, as in Windows ini files.
    ''' </summary>
    Public Class clsSettings

        Private mvarValues As New SortedDictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

        ''' <summary>
        ''' Reads the settings from the file in place of the current ones; a missing file leaves
        ''' none.
        ''' </summary>
        Public Sub LoadSettings(Filename As String)
            mvarValues.Clear()
            If Not File.Exists(Filename) Then Exit Sub
            For Each Line As String In File.ReadAllLines(Filename)
                Dim Pos As Integer = Line.IndexOf("="c)
                If Pos > 0 Then mvarValues(Line.Substring(0, Pos).Trim()) = Line.Substring(Pos + 1)
            Next
        End Sub

        Public Sub SaveSettings(Filename As String)
            File.WriteAllLines(Filename, mvarValues.Select(Function(V) V.Key & "=" & V.Value))
        End Sub

        ''' <summary>
        ''' The value stored under Name, or DefaultValue when there is none.
        ''' </summary>
        Public Function GetSetting(Name As String, DefaultValue As String) As String
            Dim Value As String = Nothing
            If mvarValues.TryGetValue(Name, Value) Then Return Value
            Return DefaultValue
        End Function

        Public Sub SetSetting(Name As String, Value As String)
            mvarValues(Name) = Value
        End Sub
    End Class

    ''' <summary>
    ''' Stores and restores a form's position and size in cSettings under a key.
    ''' </summary>
    Public Class clsSettingsW

        ''' <summary>
        ''' Stores the place of a normal window that is on a screen; a minimised, maximised or
        ''' off-screen window (as a hidden form is parked) leaves the stored place alone.
        ''' </summary>
        Public Sub StoreWindowSettings(Key As String, F As Form)
            If F.WindowState <> FormWindowState.Normal Then Exit Sub
            If Not Screen.AllScreens.Any(Function(S) S.WorkingArea.IntersectsWith(F.Bounds)) Then Exit Sub
            With Globals.cSettings
                .SetSetting(Key & ".Left", F.Left.ToString())
                .SetSetting(Key & ".Top", F.Top.ToString())
                .SetSetting(Key & ".Width", F.Width.ToString())
                .SetSetting(Key & ".Height", F.Height.ToString())
            End With
        End Sub

        ''' <summary>
        ''' Puts the form back where it was stored; with PositionOnly its size is kept. When no
        ''' place was stored under the key, the form is centred on the primary screen.
        ''' </summary>
        Public Sub ReadWindowSettings(Key As String, F As Form, PositionOnly As Boolean)
            With Globals.cSettings
                If .GetSetting(Key & ".Left", "") = "" Then
                    Dim Area As Rectangle = Screen.PrimaryScreen.WorkingArea
                    F.Location = New Point(Area.Left + (Area.Width - F.Width) \ 2, Area.Top + (Area.Height - F.Height) \ 2)
                    Exit Sub
                End If
                Dim Place As New Rectangle(CInt(.GetSetting(Key & ".Left", "0")), CInt(.GetSetting(Key & ".Top", "0")),
                                           CInt(.GetSetting(Key & ".Width", F.Width.ToString())), CInt(.GetSetting(Key & ".Height", F.Height.ToString())))
                If PositionOnly Then
                    F.Location = Place.Location
                Else
                    F.Bounds = Place
                End If
            End With
        End Sub
    End Class
End Namespace
