Namespace LibLorbeto

    ''' <summary>
    ''' The program's log. Actions are queued with AddAction and written to the log file by
    ''' WriteActionsToLog; Add writes a line at once. The log starts as log.txt beside the program.
    ''' </summary>
    Public Class clsLog

        Private mvarLogFilename As String = Path.Combine(Compat.App.Path, "log.txt")
        Private mvarActions As New List(Of String)

        Public ReadOnly Property CurrentLogFilename As String
            Get
                Return mvarLogFilename
            End Get
        End Property

        ''' <summary>
        ''' Sends the log, from now on, to another file.
        ''' </summary>
        Public Sub OverrideLogFilename(Filename As String)
            mvarLogFilename = Filename
        End Sub

        ''' <summary>
        ''' Queues a time-stamped action; with WriteNow the queue is written to the log at once.
        ''' </summary>
        Public Sub AddAction(Action As String, Optional WriteNow As Boolean = False)
            SyncLock mvarActions
                mvarActions.Add(Now.ToString("yyyy-MM-dd HH:mm:ss") & " " & Action)
            End SyncLock
            If WriteNow Then WriteActionsToLog(vbNewLine)
        End Sub

        ''' <summary>
        ''' Queues an exception with the method it was caught in. Never throws, as it is called
        ''' inside Catch blocks.
        ''' </summary>
        Public Sub AddAction(ex As Exception, Method As Reflection.MethodBase)
            Try
                AddAction("Error in " & Method.DeclaringType.Name & "." & Method.Name & ": " & ex.Message)
            Catch
            End Try
        End Sub

        ''' <summary>
        ''' Writes a message to the log at once, after any queued actions.
        ''' </summary>
        Public Sub Add(Message As String)
            AddAction(Message, True)
        End Sub

        ''' <summary>
        ''' Appends the queued actions to the log file, each followed by Separator, and empties
        ''' the queue. When the file cannot be written the actions stay queued.
        ''' </summary>
        Public Sub WriteActionsToLog(Separator As String)
            SyncLock mvarActions
                If mvarActions.Count = 0 Then Exit Sub
                Try
                    File.AppendAllText(mvarLogFilename, String.Join(Separator, mvarActions) & Separator)
                    mvarActions.Clear()
                Catch
                End Try
            End SyncLock
        End Sub
    End Class
End Namespace
