Imports System.ComponentModel
Imports System.IO
Imports System.Runtime.InteropServices

''' <summary>
''' RichTextBox with its own undo history. Edits are recorded as RestorableItems in clsUndoRedoClass
''' from key and mouse messages, before the base control acts on them.
''' </summary>
Public Class RichTextBoxUndo
    Inherits System.Windows.Forms.RichTextBox

    'Create a Master Class and struct with all the rules and 
    'procedures for the Undo/Redo/UndoRedoList action
    Private WithEvents UndoRedoHandler As New clsUndoRedoClass
    ''' <summary>
    ''' True while CurrentItem is an open insert whose Text is filled in later, from the text
    ''' between its Position and the caret.
    ''' </summary>
    Private mvarIsTyping As Boolean
    Private mvarPrevCursorLoc As Integer = -1
    Private mvarCurrentCursorLoc As Integer

#Region "RichTextBox Methods/Fields that interop with native controls"

    Public Const WM_USER As Integer = &H400
    Private Const EM_STREAMIN As Integer = (WM_USER + 73)
    Public Const EM_STREAMOUT As Integer = (WM_USER + 74)
    Public Const SF_UNICODE As Int32 = &H10
    Public Const SF_TEXT As Int32 = &H1
    Public Const SF_RTF As Int32 = &H2
    Public Const SF_RTFNOOBJS As Int32 = &H3
    Public Const SF_TEXTIZED As Int32 = &H4
    Public Const SF_USECODEPAGE As Int32 = &H20
    Public Const SF_NCRFORNONASCII As Int32 = &H40
    Public Const CP_UTF8 As Int32 = 65001
    ''' <summary>
    ''' A code page in the high word, together with SF_USECODEPAGE, asks for RTF encoded in UTF-8;
    ''' &amp;HFDE9 is 65001.
    ''' </summary>
    Public Const CP_UTF8_HIGH As Int32 = &HFDE90000
    Public Const SFF_SELECTION As Int32 = &H8000
    Public Const SFF_PLAINRTF As Int32 = &H4000

    Private Delegate Function EditStreamCallback(ByVal dwCookie As MemoryStream, ByVal pbBuff As IntPtr, ByVal cb As Int32, <Out()> ByRef pcb As Int32) As Int32

    Private Enum WindowMessages As Integer
        WM_LBUTTONDOWN = &H201
        WM_RBUTTONDOWN = &H204
        WM_MBUTTONDOWN = &H207
        WM_KEYDOWN = &H100
        WM_KEYUP = &H101
    End Enum
    'Send Win32 Message via Interop
    <DllImport("user32.dll", EntryPoint:="SendMessage", CharSet:=CharSet.Auto, SetLastError:=True)>
    Private Shared Function SendMessage(ByVal hWnd As IntPtr, ByVal msg As UInt32, ByVal wParam As Int32, ByVal lParam As EDITSTREAM) As IntPtr
    End Function

    ''' <summary>
    ''' Sequential layout keeps the fields in the order the native EDITSTREAM expects.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)>
    Private Class EDITSTREAM
        'Community donating Stream used as tempBuffer
        Public dwCookie As MemoryStream
        Public dwError As Integer
        Public pfnCallback As EditStreamCallback
    End Class
    Public Function ReadRTF() As String
        Dim retText As String = String.Empty
        'Grab RichTextBox RTF via a bytestream
        Using _tempBuffer As New MemoryStream()
            Dim es As New EDITSTREAM()
            es.pfnCallback = AddressOf EditStreamProc
            es.dwCookie = _tempBuffer
            ' The control calls EditStreamProc repeatedly before SendMessage returns, so the
            ' buffer is complete when it is rewound.
            SendMessage(Me.Handle, EM_STREAMOUT, CP_UTF8_HIGH Or SF_USECODEPAGE Or SF_RTF, es)
            _tempBuffer.Seek(0, SeekOrigin.Begin)
            Using _sr As New StreamReader(_tempBuffer)
                retText = _sr.ReadToEnd()
            End Using
        End Using
        Return retText
    End Function
    Private Function EditStreamProc(
     ByVal dwCookie As MemoryStream,
     ByVal pbBuff As IntPtr,
     ByVal cb As Int32,
     <Out()> ByRef pcb As Int32) As Int32

        ' Reports all cb bytes as taken; returning 0 lets the control keep streaming.
        pcb = cb

        'Copy the bytes from the control.

        Dim buff As Byte() = New Byte(cb - 1) {}
        Marshal.Copy(pbBuff, buff, 0, cb)

        'Write the Rich Text Box content to what was passed in. (Stream)

        dwCookie.Write(buff, 0, cb)

        Return 0
    End Function
#End Region

    Private Property IsTyping() As Boolean
        Get
            Return mvarIsTyping
        End Get
        Set(ByVal value As Boolean)
            mvarIsTyping = value
        End Set
    End Property

#Region "Public Methods and Properties"
    Public ReadOnly Property CanUndo() As Boolean
        Get
            Return UndoRedoHandler.CanUndo()
        End Get
    End Property
    Public ReadOnly Property CanRedo() As Boolean
        Get
            Return UndoRedoHandler.CanRedo()
        End Get
    End Property
    Public Overloads Sub ClearUndo()
        UndoRedoHandler.Clear()
        ' Clears the native history as well, so the base control cannot undo behind this history.
        MyBase.ClearUndo()
    End Sub

    Public Overloads Sub Undo()
        Try
            ' Commits pending typed text first, so the open insert holds its full Text before it
            ' is undone.
            UpdateLastRestorableItem()
            UndoRedoHandler.Undo()
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Public Overloads Sub Redo()
        Try
            UndoRedoHandler.Redo()
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Public Sub AddDeletedItem(ByVal Pos As Integer, ByVal Text As String)
        'Add a deleted item to the Undo/Redo Collection.
        AddRestorableItem(EditType.Deleted, Pos, Text)
    End Sub

    Public Sub AddInsertedItem(ByVal Pos As Integer, ByVal Text As String)
        'Add a inserted item to the Undo/Redo Collection.
        AddRestorableItem(EditType.Inserted, Pos, Text)
    End Sub

    Public Sub DebugList()
        For Each ri As RestorableItem In UndoRedoHandler.UndoItems()
        Next
        For Each ri As RestorableItem In UndoRedoHandler.RedoItems()
        Next
    End Sub
#End Region

    ''' <summary>
    ''' Reuses the current item when it is an Inserted item with empty Text, which is the
    ''' placeholder made when typing starts. Otherwise it pushes a new item, whose fields are then
    ''' overwritten below.
    ''' </summary>
    Private Sub AddRestorableItem(ByVal newEditType As EditType, ByVal Position As Integer, ByVal text As String)
        Try
            UpdateLastRestorableItem()
            With UndoRedoHandler
                'If CurrentItem, an inserted item, IS blank, then use it.

                If .CurrentItem.EditType <> EditType.Inserted OrElse Not String.IsNullOrEmpty(.CurrentItem.Text) Then
                    'Otherwise, add a new blank item.
                    Dim ri As New RestorableItem
                    ri.EditType = EditType.None
                    ri.Text = "New Blank Item"
                    UndoRedoHandler.AddItem(ri)
                End If
                .CurrentItem.EditType = newEditType
                .CurrentItem.Position = Position
                .CurrentItem.Text = text
            End With
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Function GetID() As Integer
        Static lastID As Integer
        lastID += 1
        ' Counts up from 1, separately for each instance.
        GetID = lastID

    End Function

    ''' <summary>
    ''' Closes a typing session. The open insert's Text becomes the text from Position up to the
    ''' caret, e.g. Position 10 and caret 14 gives the characters at 10 to 13. If the caret is at or
    ''' before Position, Text is left as it was.
    ''' </summary>
    Private Sub UpdateLastRestorableItem()
        MyBase.ClearUndo()
        Try
            If IsTyping Then
                With UndoRedoHandler.CurrentItem
                    If .EditType = EditType.Inserted Then
                        If .Position < SelectionStart Then
                            .Text = Me.Text.Substring(.Position, Me.SelectionStart - .Position)
                        End If
                    End If
                    IsTyping = False
                End With
            End If
        Catch ex As Exception
            ' The session is closed even on failure, so the same item is not retried.
            IsTyping = False
            Throw ex
        End Try
    End Sub
    Private Sub UndoRestorableItem(ByVal RestorableItem As RestorableItem)
        Try

            ' Undoing an insert removes Text.Length characters at Position; undoing a Backspace or
            ' Delete puts the removed text back at Position, replacing nothing.
            Me.SelectionStart = RestorableItem.Position
            Me.SelectionLength = 0
            Select Case RestorableItem.EditType
                Case EditType.Inserted
                    Me.SelectionLength = RestorableItem.Text.Length
                    Me.SelectedText = ""
                Case EditType.Backspace
                    Me.SelectedText = RestorableItem.Text
                Case EditType.Deleted
                    Me.SelectedText = RestorableItem.Text
            End Select
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Sub RedoRestorableItem(ByVal RestorableItem As RestorableItem)
        Try
            Me.SelectionStart = RestorableItem.Position
            Me.SelectionLength = 0
            Select Case RestorableItem.EditType
                Case EditType.Inserted
                    Me.SelectedText = RestorableItem.Text
                Case EditType.Backspace
                    ' Removes exactly the one character a Backspace records.
                    Me.SelectionLength = 1
                    Me.SelectedText = ""
                Case EditType.Deleted
                    Me.SelectionLength = RestorableItem.Text.Length
                    Me.SelectedText = ""
            End Select
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Protected Overrides Sub WndProc(ByRef m As Message)
        'Notes:  preform before-the-action actions.  This interacts with the before action queue
        Try
            ' Runs before MyBase.WndProc, so positions and text are read before the click or key
            ' takes effect.
            Select Case m.Msg
                Case WindowMessages.WM_LBUTTONDOWN, WindowMessages.WM_RBUTTONDOWN, WindowMessages.WM_MBUTTONDOWN
                    UpdateLastRestorableItem()
                Case WindowMessages.WM_KEYDOWN
                    ' The low 16 bits of wParam carry the virtual-key code.
                    Dim key As Keys = CType(CInt(m.WParam) And 65535, Keys)
                    Select Case key
                        Case Keys.Up, Keys.Down, Keys.Left, Keys.Right, Keys.PageUp, Keys.PageDown, Keys.Home, Keys.End, Keys.Escape, Keys.ControlKey, Keys.ShiftKey, Keys.Alt, Keys.F1 To Keys.F12 'Navigate and commit changes
                            ' The typing session is closed before the caret moves, also when Shift
                            ' extends a selection, so text typed over it is recorded anew.
                            UpdateLastRestorableItem()
                        Case Keys.Enter, Keys.Return 'End the current typing session
                            ' Enter and Space start their own insert, and the characters typed
                            ' after them join that item; its Text is recomputed from the control
                            ' on commit. A selection they replace is recorded as deleted first.
                            If Me.SelectionLength > 0 Then AddRestorableItem(EditType.Deleted, Me.SelectionStart, Me.SelectedText)
                            AddRestorableItem(EditType.Inserted, Me.SelectionStart, vbNewLine)
                            IsTyping = True
                        Case Keys.Space 'A space
                            If Me.SelectionLength > 0 Then AddRestorableItem(EditType.Deleted, Me.SelectionStart, Me.SelectedText)
                            AddRestorableItem(EditType.Inserted, Me.SelectionStart, Space(1))
                            IsTyping = True
                        Case Keys.Back 'If selection has length it considers this a delete.
                            'Else it considers it a backspace
                            If Me.SelectionLength = 0 Then 'Backspace
                                ' Backspace at position 0 removes nothing, so nothing is recorded.
                                If Me.SelectionStart > 0 Then
                                    ' Records the character before the caret, e.g. caret 5 records
                                    ' the character at index 4.
                                    AddRestorableItem(EditType.Backspace, Me.SelectionStart - 1, Me.Text.Substring(Me.SelectionStart - 1, 1))
                                End If
                            Else 'Delete
                                AddRestorableItem(EditType.Deleted, Me.SelectionStart, Me.SelectedText)
                            End If
                        Case Keys.Delete
                            If Me.SelectionLength = 0 Then 'Delete next character
                                ' Delete at the end of the text removes nothing and is not
                                ' recorded.
                                If Me.SelectionStart < Me.TextLength Then
                                    AddRestorableItem(EditType.Deleted, Me.SelectionStart, Me.Text.Substring(Me.SelectionStart, 1))
                                End If
                            Else 'Delete selection
                                AddRestorableItem(EditType.Deleted, Me.SelectionStart, Me.SelectedText)
                            End If
                        Case Else
                            'Don't type if the ctrl key is pressed.
                            Dim IsControlKey As Boolean = False
                            If MyComputer.Keyboard.CtrlKeyDown Then
                                Select Case key
                                    ' Ctrl+X and Ctrl+V change text, so they follow the typing
                                    ' path; other Ctrl combinations are treated as commands.
                                    Case Keys.X, Keys.V
                                    Case Else
                                        IsControlKey = True
                                End Select
                            ElseIf MyComputer.Keyboard.ShiftKeyDown Then
                            ElseIf MyComputer.Keyboard.AltKeyDown Then
                            Else
                            End If
                            If Not IsControlKey Then
                                If Not IsTyping Then
                                    'If text is selected, delete it before you continue.
                                    If Me.SelectionLength > 0 Then AddRestorableItem(EditType.Deleted, Me.SelectionStart, Me.SelectedText)
                                    AddRestorableItem(EditType.Inserted, Me.SelectionStart, "")
                                    IsTyping = True
                                End If
                            End If
                    End Select
            End Select
        Catch ex As Exception
            ' Errors are logged, and the message still reaches the base control.
            LibLorbeto.Globals.modGlobals.cLog.AddAction(ex, System.Reflection.MethodBase.GetCurrentMethod())
        End Try
        MyBase.WndProc(m)
    End Sub

    'Handle changes to cursor
    Private Sub RichTextBoxUndo_SelectionChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Me.SelectionChanged
        mvarPrevCursorLoc = mvarCurrentCursorLoc
        mvarCurrentCursorLoc = Me.SelectionStart
    End Sub

    'Handle custom undo event by undoing item placed in the event args.
    Private Sub UndoRedoHandler_UndoHappened(ByVal sender As Object, ByVal e As UndoRedoEventArgs) Handles UndoRedoHandler.PerformUndo
        With e.CurrentItem
            ' None items are placeholders that change no text.
            If .EditType <> EditType.None Then UndoRestorableItem(e.CurrentItem)
        End With
    End Sub
    'Handle custom redo events by redoing the item placed in the event args
    Private Sub UndoRedoHandler_RedoHappened(ByVal sender As Object, ByVal e As UndoRedoEventArgs) Handles UndoRedoHandler.PerformRedo
        With e.CurrentItem
            If .EditType <> EditType.None Then RedoRestorableItem(e.CurrentItem)
        End With

    End Sub
End Class
