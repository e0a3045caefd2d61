''' <summary>
''' Enables visual styles, then runs the main form's message loop, showing any exception's message
''' in a box.
''' </summary>
Public Module modStartup

    <STAThread>
    Public Sub Main()
        Try
            Application.EnableVisualStyles()
            Application.SetCompatibleTextRenderingDefault(True)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        ' A separate block, so a styling failure still lets the form run.
        Try
            Application.Run(New frmMain)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
End Module
