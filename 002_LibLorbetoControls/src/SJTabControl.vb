''' <summary>
''' Runs a tab strip of buttons and matching panels held in two parallel collections, where each
''' item's Tag holds its zero-based index. Load registers the designer's first button and panel as
''' index 0. AddPanel appends a docked panel and a button placed to the right. The TabCount setter
''' grows or shrinks both collections through ChangeTabCount. A button click stores its Tag as the
''' selected index, and ShowCurrentPanel, which also runs on every paint, shows only the panel whose
''' Tag matches. Most methods catch exceptions and discard them.
''' </summary>
Public Class SJTabControl

    Private mvarTabCount As Integer = 1
    Private mvarSelectedTab As Integer = 0

    Private colPanels As New LibLorbeto.clsCollection(Of Panel)
    Private colButtons As New LibLorbeto.clsCollection(Of Button)

    Public Property TabCount() As Integer
        Get
            TabCount = mvarTabCount
        End Get
        Set(value As Integer)
            ' Zero and the current count are both ignored, leaving the collections untouched.
            If value = 0 Then
                Exit Property
            End If
            If value = mvarTabCount Then
                Exit Property
            End If
            ChangeTabCount(value)
        End Set
    End Property

    Private Sub ChangeTabCount(NewCount As Integer)
        Try

            If NewCount < mvarTabCount Then
                'Remove panels, and their buttons and panels from the control
                Do While colButtons.Count() > NewCount
                    ' Removes from index Count downward until only NewCount items remain.
                    colButtons(colButtons.Count).Dispose()
                    colButtons.Remove(colButtons.Count)
                Loop
                Do While colPanels.Count > NewCount
                    colPanels(colPanels.Count).Dispose()
                    colPanels.Remove(colPanels.Count)
                Loop
                ' If the selected tab was removed, the new last tab is selected; for example,
                ' shrinking from 5 tabs with index 4 selected to 3 tabs selects index 2.
                If mvarSelectedTab >= NewCount Then
                    mvarSelectedTab = NewCount - 1
                End If
            ElseIf NewCount > mvarTabCount Then
                Dim newTabs As Integer
                newTabs = NewCount - mvarTabCount
                ' Titles restart at 1 on each call, so growing from 2 to 4 tabs adds "New Tab 1"
                ' and "New Tab 2".
                For i As Integer = 1 To newTabs
                    Me.AddPanel("New Tab " & i)
                Next
            End If
            ' AddPanel does not touch the count, so it is stored here, after the collections
            ' change.
            mvarTabCount = NewCount

        Catch ex As Exception

        End Try
    End Sub

    Private Sub SJTabControl_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try
            ' The first tab is registered once, here or by an AddPanel that runs before Load.
            If colPanels.Count > 0 Then Exit Sub
            cmdTab.Tag = "0"
            PanelTab.Tag = "0"
            Me.colPanels.Add(Me.PanelTab, "", Nothing, Nothing)
            Me.colButtons.Add(Me.cmdTab, "", Nothing, Nothing)
        Catch ex As Exception

        End Try
    End Sub
    Public Sub AddPanel(Title As String)
        Try
            ' Registering the designer tab first means the new panel gets index 1, not 0.
            If colPanels.Count = 0 Then SJTabControl_Load(Me, EventArgs.Empty)
            Dim newPanel As New Panel
            newPanel.Parent = PanelTabControl
            newPanel.Dock = DockStyle.Fill
            ' Count before the Add is the new tab's zero-based index.
            newPanel.Tag = colPanels.Count
            colPanels.Add(newPanel, "", Nothing, Nothing)
            Dim newButton As New Button
            newButton.Text = Title
            newButton.Tag = colButtons.Count
            AddHandler newButton.Click, AddressOf Tab_Click
            newButton.Parent = PanelButtons
            newButton.Width = cmdTab.Width
            newButton.Height = cmdTab.Height
            newButton.Top = cmdTab.Top
            ' Buttons sit 10 pixels apart; for example, the second button (Count 1) has Left =
            ' cmdTab.Left + cmdTab.Width + 10.
            newButton.Left = cmdTab.Left + ((cmdTab.Width + 10) * colButtons.Count)
            colButtons.Add(newButton, "", Nothing, Nothing)

        Catch ex As Exception

        End Try

    End Sub
    Protected Overrides Sub OnPaint(e As System.Windows.Forms.PaintEventArgs)

        ShowCurrentPanel()
        MyBase.OnPaint(e)

    End Sub

    Private Sub Tab_Click(sender As Object, e As EventArgs) Handles cmdTab.Click
        Try
            ' CType turns both the string tag "0" and the integer tags into the selected index.
            mvarSelectedTab = CType(sender, Button).Tag
            Me.ShowCurrentPanel()

        Catch ex As Exception

        End Try
    End Sub
    Private Sub ShowCurrentPanel()

        Try
            For Each p As Panel In colPanels
                If CInt(p.Tag) = mvarSelectedTab Then
                    p.Visible = True
                Else
                    p.Visible = False
                End If
            Next
        Catch ex As Exception

        End Try

    End Sub

    Private Sub PanelTab_Paint(sender As Object, e As System.Windows.Forms.PaintEventArgs) Handles PanelTab.Paint

    End Sub
End Class
