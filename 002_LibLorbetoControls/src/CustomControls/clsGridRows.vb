' Keeps a grid's rows in a zero-based keyed collection and keeps each row's Index field equal to
' its position. An append sets the new row's index directly, while inserts and removals renumber
' every row unless updates are suppressed. SuppressUpdate and ResumeUpdate raise and lower a
' counter in pairs to control that. Every add sets NeedsSort, and Clear resets it.
Imports LibLorbeto

Namespace CustomControls
Public Class clsGridRows
    Inherits clsCollectionZB(Of clsRow)

    ''' <summary>
    ''' Nesting depth of SuppressUpdate calls, and renumbering is skipped while it is above zero.
    ''' ResumeUpdate does not renumber, so RenumberRows must be called after a batch to bring Index
    ''' values back in line with positions.
    ''' </summary>
    Private SuppressCount As Integer = 0
    Private _NeedsSort As Boolean
    Public Property NeedsSort() As Boolean
        Get
            Return _NeedsSort
        End Get
        Set(value As Boolean)
            _NeedsSort = value
        End Set
    End Property

    Public Sub SuppressUpdate()
        SuppressCount += 1
    End Sub
    Public Sub ResumeUpdate()
        SuppressCount -= 1
    End Sub

    ''' <summary>
    ''' Resets the nesting to zero however many SuppressUpdate calls are still unmatched.
    ''' </summary>
    Protected Friend Sub ClearSuppressCount()
        SuppressCount = 0
    End Sub

    Private Function Suppressed() As Boolean
        If SuppressCount > 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Overloads Function Add(R As clsRow,
                                  Optional Key As String = "",
                                  Optional Before As Object = Nothing,
                                  Optional After As Object = Nothing) As Boolean
        Dim B As Boolean = False
        Try
            ' An empty Key falls back to the row's own key, so a row is stored under R.Key unless
            ' another key is passed.
            If Key = "" Then
                Key = R.Key
            End If
            B = MyBase.Add(R, Key, Before, After)
            ' An append lands at the end, so its index is the last position: the fourth row added
            ' to a three-row list gets 3, though a row whose index is already 0 or more keeps it.
            ' An insert before or after another entry shifts the later rows, so every row is
            ' renumbered.
            If Before Is Nothing And After Is Nothing Then
                If R.Index < 0 Then
                    R.Index = cCol.Count - 1
                End If
            Else
                If Not Suppressed() Then
                    RenumberRows()
                End If
            End If
            NeedsSort = True
        Catch ex As Exception

        End Try
        Return B
    End Function

    Public Overloads Sub RenumberRows()
        Dim I As Integer
        For I = 0 To cCol.Count - 1
            cCol(I).Item.Index = I
        Next
    End Sub

    Public Overloads Sub Clear()
        NeedsSort = False
        MyBase.Clear()
    End Sub

    Public Overloads Sub RemoveByKey(Key As String)
        Remove(Key)
    End Sub

    Public Overloads Function Remove(Key As String) As Boolean
        Dim Entry As clsCollection(Of clsRow).clsItem
        If cCol.Contains(Key) Then
            Entry = cCol.Item(Key)
            cCol.Remove(Entry)
            If Not Suppressed() Then
                RenumberRows()
            End If
            Return True
        Else
            Return False
        End If
    End Function

    Public Overloads Function Remove(Index As Integer) As Boolean
        Try
            MyBase.Remove(Index)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function IndexOfItem(R As clsRow) As Integer
        For I As Integer = 0 To MyBase.Count() - 1
            If cCol.Item(I).Item Is R Then
                Return I
            End If
        Next I
        Return -1
    End Function

    Public Overloads Function Remove(R As clsRow) As Boolean
        Dim Entry As clsCollection(Of clsRow).clsItem
        Dim K As Integer

        If R.Key.Length = 0 Then
            K = IndexOfItem(R)
            If K >= 0 Then
                Me.cCol.RemoveAt(K)
                If Not Suppressed() Then
                    RenumberRows()
                End If
                Return True
            Else
                Return False
            End If
        End If
        If cCol.Contains(R.Key) Then
            Entry = cCol.Item(R.Key)
            cCol.Remove(Entry)
            If Not Suppressed() Then
                RenumberRows()
            End If
            Return True
        Else
            Return False
        End If
    End Function

End Class
End Namespace
