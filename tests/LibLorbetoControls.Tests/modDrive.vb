''' <summary>
''' Drives the controls as the mouse and keyboard would, through their own event handlers.
''' </summary>
Friend Module modDrive

    ''' <summary>
    ''' Shows the example program, with a theme folder of its own.
    ''' </summary>
    Public Function ShowExample() As ControlsExample.frmExample
        Dim Example As New ControlsExample.frmExample
        Example.ThemeFolder = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Example.Show()
        Application.DoEvents()
        Return Example
    End Function

    ''' <summary>
    ''' Calls one of a control's event handlers, as the event it handles would.
    ''' </summary>
    Public Sub Raise(Target As Object, Handler As String, Args As EventArgs, Optional Sender As Object = Nothing)
        Dim Method = Target.GetType().GetMethods(Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public) _
            .First(Function(M) M.Name = Handler AndAlso M.GetParameters().Length = 2 AndAlso M.GetParameters()(1).ParameterType.IsInstanceOfType(Args))
        Method.Invoke(Target, {If(Sender, Target), Args})
    End Sub

    Public Function Mouse(X As Integer, Y As Integer, Optional Delta As Integer = 0) As MouseEventArgs
        Return New MouseEventArgs(MouseButtons.Left, 1, X, Y, Delta)
    End Function

    ''' <summary>
    ''' A left press and release at X, Y of a scrollbar, with the pointer put there first (the
    ''' bars read the pointer's place).
    ''' </summary>
    Public Sub Press(Bar As Control, X As Integer, Y As Integer)
        Cursor.Position = Bar.PointToScreen(New Point(X, Y))
        Raise(Bar, "CustomScrollbar_MouseDown", Mouse(X, Y))
        Raise(Bar, "CustomScrollbar_MouseUp", Mouse(X, Y))
    End Sub

    Public Function AllControls(Parent As Control) As IEnumerable(Of Control)
        Return Parent.Controls.Cast(Of Control).SelectMany(Function(C) {C}.Concat(AllControls(C)))
    End Function
End Module
