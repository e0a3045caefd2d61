Imports LibLorbetoControls

''' <summary>
''' RichTextBoxUndo's own history, fed the key messages that typing sends it in the example.
''' </summary>
Public Class UndoTests

    ''' <summary>
    ''' Windows message numbers for key down, key up, character and left button down, as WndProc
    ''' receives them.
    ''' </summary>
    Private Const WM_KEYDOWN As Integer = &H100, WM_KEYUP As Integer = &H101, WM_CHAR As Integer = &H102, WM_LBUTTONDOWN As Integer = &H201

    ''' <summary>
    ''' WndProc is protected, so it is reached through reflection; the tests expect this one call to
    ''' bring both the text change and the history entry that real typing would.
    ''' </summary>
    Private Sub Send(Box As RichTextBoxUndo, Msg As Integer, WParam As Integer)
        ' Reading Box.Handle creates the window handle if it does not exist yet.
        Dim Args() As Object = {Message.Create(Box.Handle, Msg, New IntPtr(WParam), IntPtr.Zero)}
        GetType(RichTextBoxUndo).GetMethod("WndProc", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(Box, Args)
    End Sub

    ''' <summary>
    ''' One key press: key down, the character it types (if any), key up.
    ''' </summary>
    Private Sub Press(Box As RichTextBoxUndo, Key As Keys, Optional Typed As Integer = -1)
        Send(Box, WM_KEYDOWN, Key)
        ' Keys such as Delete type no character, so only their down and up messages are sent.
        If Typed >= 0 Then Send(Box, WM_CHAR, Typed)
        Send(Box, WM_KEYUP, Key)
    End Sub

    Private Sub Type(Box As RichTextBoxUndo, Text As String)
        For Each C As Char In Text
            Select Case C
                Case " "c : Press(Box, Keys.Space, 32)
                Case ControlChars.Cr : Press(Box, Keys.Return, 13)
                ' Letters map by their offset from Keys.A, e.g. "c" gives Keys.A + 2 = Keys.C with
                ' character code 99; only letters, space and carriage return fall in the range
                ' this mapping covers.
                Case Else : Press(Box, CType(Keys.A + (AscW(Char.ToUpper(C)) - AscW("A"c)), Keys), AscW(C))
            End Select
        Next
    End Sub

    ''' <summary>
    ''' The box is shown and focused so it has a handle and keyboard focus, and DoEvents lets the
    ''' pending messages run before any typing.
    ''' </summary>
    Private Function ShowBox(Example As ControlsExample.frmExample) As RichTextBoxUndo
        Example.Show()
        Example.txtUndo.Focus()
        Application.DoEvents()
        Return Example.txtUndo
    End Function

    ''' <summary>
    ''' "ab c" comes back in two steps: the first undo takes " c", so the space joins the word after
    ''' it, and the second takes "ab".
    ''' </summary>
    <Fact>
    Public Sub TypedWordsUndoAndRedoStepByStep()
        Using Example As New ControlsExample.frmExample
            Dim Box = ShowBox(Example)
            Type(Box, "ab c")
            Assert.Equal("ab c", Box.Text)
            Assert.True(Box.CanUndo)
            Assert.False(Box.CanRedo)
            ' The example's Undo and Redo buttons.
            Example.cmdUndo.PerformClick()
            Assert.Equal("ab", Box.Text)
            Example.cmdUndo.PerformClick()
            Assert.Equal("", Box.Text)
            Assert.False(Box.CanUndo)
            ' An undo with an empty history leaves the text as it is.
            Example.cmdUndo.PerformClick()
            Assert.Equal("", Box.Text)
            Example.cmdRedo.PerformClick()
            Example.cmdRedo.PerformClick()
            Assert.Equal("ab c", Box.Text)
            Assert.False(Box.CanRedo)
        End Using
    End Sub

    ''' <summary>
    ''' Enter is typed as a carriage return but reads back as a line feed in Text; the third undo
    ''' removes the line break and "cd" together as one step.
    ''' </summary>
    <Fact>
    Public Sub EnterBackspaceAndDeleteAreUndoneAndRedone()
        Using Example As New ControlsExample.frmExample
            Dim Box = ShowBox(Example)
            Type(Box, "ab" & vbCr & "cd")
            Press(Box, Keys.Back, 8)
            Assert.Equal("ab" & vbLf & "c", Box.Text)
            ' With the caret at the start, Delete removes the "a" after it.
            Box.SelectionStart = 0
            Press(Box, Keys.Delete)
            Assert.Equal("b" & vbLf & "c", Box.Text)

            Box.Undo()
            Assert.Equal("ab" & vbLf & "c", Box.Text)
            Box.Undo()
            Assert.Equal("ab" & vbLf & "cd", Box.Text)
            Box.Undo()
            Assert.Equal("ab", Box.Text)
            Box.Redo()
            Box.Redo()
            Assert.Equal("ab" & vbLf & "c", Box.Text)
            Box.Redo()
            Assert.Equal("b" & vbLf & "c", Box.Text)
        End Using
    End Sub

    <Fact>
    Public Sub TypingOverASelectionIsTwoStepsAndAClickEndsTheTypedWord()
        Using Example As New ControlsExample.frmExample
            Dim Box = ShowBox(Example)
            Type(Box, "abcd")
            ' The click ends the typed word "abcd", so the "X" typed next becomes a separate undo
            ' step.
            Send(Box, WM_LBUTTONDOWN, 0)
            Box.SelectionStart = 0
            Type(Box, "X")
            ' The selection is made with the mouse: a press ends the typed word.
            Send(Box, WM_LBUTTONDOWN, 0)
            Box.Select(2, 2)
            Type(Box, "YZ")
            ' Replacing the selected "bc" with "YZ" is undone in two steps: first the typed "YZ"
            ' goes, then the removed "bc" comes back.
            Assert.Equal("XaYZd", Box.Text)
            Box.Undo()
            Assert.Equal("Xad", Box.Text)
            Box.Undo()
            Assert.Equal("Xabcd", Box.Text)
            Box.Undo()
            Assert.Equal("abcd", Box.Text)
            Box.Undo()
            Assert.Equal("", Box.Text)
        End Using
    End Sub

    <Fact>
    Public Sub SelectionsReplacedBySpaceOrTypedOverAfterShiftAreUndoneInSteps()
        Using Example As New ControlsExample.frmExample
            Dim Box = ShowBox(Example)
            Type(Box, "abcd")
            Send(Box, WM_LBUTTONDOWN, 0)
            Box.Select(1, 2)
            ' A space typed over the selected "bc" is likewise two steps: the space is undone
            ' first, then "bc" is restored.
            Press(Box, Keys.Space, 32)
            Assert.Equal("a d", Box.Text)
            Box.Undo()
            Assert.Equal("ad", Box.Text)
            Box.Undo()
            Assert.Equal("abcd", Box.Text)

            ' Shift held on the display's keyboard while the selection is extended leftwards.
            Box.SelectionStart = 4
            ' xdotool holds Shift on the X display, so the keyboard state reads Shift as down
            ' while the key messages are sent; this needs xdotool and a running display, and
            ' DoEvents lets the key event arrive first.
            Process.Start("xdotool", "keydown shift").WaitForExit()
            Application.DoEvents()
            Press(Box, Keys.ShiftKey)
            Send(Box, WM_KEYDOWN, Keys.Left)
            ' This sets the selection that Shift+Left would make, "cd", which the typed "x" then
            ' replaces in two undo steps.
            Box.Select(2, 2)
            Process.Start("xdotool", "keyup shift").WaitForExit()
            Application.DoEvents()
            Type(Box, "x")
            Assert.Equal("abx", Box.Text)
            Box.Undo()
            Assert.Equal("ab", Box.Text)
            Box.Undo()
            Assert.Equal("abcd", Box.Text)
        End Using
    End Sub

    ''' <summary>
    ''' AddInsertedItem and AddDeletedItem record edits the host made by setting Text; the undos
    ''' replay them in reverse, first restoring "ell" at 1, then removing "Hello" from 0.
    ''' </summary>
    <Fact>
    Public Sub HostItemsAreUndoneAndClearUndoEmptiesBothHistories()
        Using Example As New ControlsExample.frmExample
            Dim Box = ShowBox(Example)
            Box.Text = "Hello"
            Box.AddInsertedItem(0, "Hello")
            Box.Text = "Ho"
            Box.AddDeletedItem(1, "ell")
            Box.Undo()
            Assert.Equal("Hello", Box.Text)
            Box.Undo()
            Assert.Equal("", Box.Text)
            Box.Redo()
            Assert.True(Box.CanUndo)
            Assert.True(Box.CanRedo)
            ' After one redo both histories hold an item, so ClearUndo is checked against both.
            Box.ClearUndo()
            Assert.False(Box.CanUndo)
            Assert.False(Box.CanRedo)
        End Using
    End Sub
End Class
