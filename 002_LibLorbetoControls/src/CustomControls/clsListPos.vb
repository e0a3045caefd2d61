' Records the focused item and the top visible item of a list by key, then later restores focus,
' selection and scroll position, for use around a refill of the list. It handles both a standard
' ListView, through item names, and the SJList control, through row keys. If a remembered key no
' longer exists after the refill, it is cleared and the first item is selected instead.
Imports System.Windows.Forms.ListView

Namespace CustomControls
Public Class clsListPos
    Private SelectedItemKey As String
    Private TopItemKey As String

    Public Sub New(ListView1 As ListView)
        RememberSelectedItem(ListView1)
    End Sub

    Public Sub New(List As SJList)
        RememberSelectedItem(List)
    End Sub

    Private Sub RememberSelectedItem(List As SJList)
        SelectedItemKey = ""
        TopItemKey = ""
        Try
            If List.Items.Count() > 0 Then
                If List.FocusedItem IsNot Nothing Then
                    SelectedItemKey = List.FocusedItem.Name()
                    TopItemKey = List.TopItem.Name()
                Else
                    ' With no focused row, the first row stands in as both the selected item and
                    ' the top item.
                    SelectedItemKey = List.Row(0).Key
                    TopItemKey = SelectedItemKey
                End If

            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub RememberSelectedItem(ListView1 As ListView)
        Try
            If ListView1.Items.Count > 0 Then
                If ListView1.FocusedItem IsNot Nothing Then
                    SelectedItemKey = ListView1.FocusedItem.Name
                    TopItemKey = ListView1.TopItem.Name
                End If
            End If
        Catch ex As Exception
            SelectedItemKey = ""
            TopItemKey = ""
        End Try
    End Sub

    Public Sub Restore(ListView1 As ListView)
        If ListView1.Items.Count = 0 Then Return
        Try
            ListView1.SuspendLayout()
            If ListView1.Items.ContainsKey(SelectedItemKey) Then
                ListView1.Items(SelectedItemKey).Selected = True
                ListView1.Items(SelectedItemKey).Focused = True
            Else
                SelectedItemKey = ""
                If ListView1.Items.Count > 0 Then
                    ListView1.Items(0).Selected = True
                    ListView1.Items(0).Focused = True
                End If
            End If
            If ListView1.Items.ContainsKey(TopItemKey) Then
                ' Scrolling to the last item first means the next EnsureVisible has to scroll
                ' upward, which leaves the remembered item at the top of the view rather than at
                ' the bottom.
                ListView1.Items(ListView1.Items.Count - 1).EnsureVisible()
                ListView1.Items(TopItemKey).EnsureVisible()
            Else
                TopItemKey = ""
                ' Without a remembered top item the view is still pushed to the end first, then
                ' brought back so the focused item shows.
                ListView1.Items(ListView1.Items.Count - 1).EnsureVisible()
                If ListView1.FocusedItem IsNot Nothing Then
                    ListView1.FocusedItem.EnsureVisible()
                End If
            End If
        Catch ex As Exception
        Finally
            ListView1.ResumeLayout()
        End Try
    End Sub

    Public Sub Restore(SJL As SJList)
        If SJL.Items.Count() = 0 Then Return
        Try
            SJL.SuspendLayout()
            If SJL.Items.Contains(SelectedItemKey) Then
                SJL.Items(SelectedItemKey).Selected = True
                SJL.FocusRowByKey(SelectedItemKey, True)
            Else
                SelectedItemKey = ""
                If SJL.Items.Count() > 0 Then
                    SJL.Items.Item(0).Selected = True
                    SJL.FocusRow(SJL.Items.Item(0), True)
                End If
            End If

            If SJL.Items.Contains(TopItemKey) Then
                ' SJList can put a row at the top directly, so no scroll-to-end step is needed
                ' here.
                SJL.MakeTop(SJL.Items(TopItemKey).Index)
            Else
                TopItemKey = ""
                If SJL.FocusedItem IsNot Nothing Then
                    SJL.EnsureVisible(SJL.FocusedIndex)
                End If
            End If

        Catch ex As Exception
        Finally
            SJL.ResumeLayout()
        End Try

    End Sub
End Class
End Namespace
