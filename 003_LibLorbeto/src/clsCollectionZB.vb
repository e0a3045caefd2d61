Namespace LibLorbeto

    ''' <summary>
    ''' A list of items, each with an optional key, counted from 0: For i = 0 To Count - 1, or
    ''' FirstIndex To LastIndex. A key of "" means no key. cCol is the live store that derived
    ''' classes work on.
    ''' </summary>
    Public Class clsCollectionZB(Of T)
        Implements IEnumerable(Of T)

        Protected cCol As New clsCollection(Of T).clsItems

        ''' <summary>
        ''' Adds an item at the end, or before or after another entry given as its 0-based index,
        ''' its key or the item itself. Returns False when the key is already taken or the
        ''' anchor is not found.
        ''' </summary>
        Public Function Add(Item As T, Optional Key As String = "", Optional Before As Object = Nothing, Optional After As Object = Nothing) As Boolean
            If cCol.HasKey(Key) Then Return False
            Dim Entry As New clsCollection(Of T).clsItem With {.Item = Item, .Key = Key}
            If Before Is Nothing AndAlso After Is Nothing Then
                cCol.Add(Entry)
                Return True
            End If
            Dim Place As Integer = Position(If(Before, After))
            If Place < 0 Then Return False
            cCol.Insert(If(Before IsNot Nothing, Place, Place + 1), Entry)
            Return True
        End Function

        Private Function Position(Anchor As Object) As Integer
            If TypeOf Anchor Is Integer Then Return If(CInt(Anchor) < cCol.Count, CInt(Anchor), -1)
            Return cCol.IndexOfAnchor(Anchor)
        End Function

        Public ReadOnly Property Count As Integer
            Get
                Return cCol.Count
            End Get
        End Property

        ''' <summary>
        ''' The item at a 0-based index; throws when the index is out of range.
        ''' </summary>
        Default Public ReadOnly Property Item(Index As Integer) As T
            Get
                Return cCol(Index).Item
            End Get
        End Property

        Default Public ReadOnly Property Item(Key As String) As T
            Get
                Return cCol(Key).Item
            End Get
        End Property

        Public Function ByIndex(Index As Integer) As T
            Return Item(Index)
        End Function

        Public Function ByKey(Key As String) As T
            Return Item(Key)
        End Function

        ''' <summary>
        ''' The item whose ID, its 0-based place, is given.
        ''' </summary>
        Public Function ByID(ID As Integer) As T
            Return Item(ID)
        End Function

        Public Function Contains(Key As String) As Boolean
            Return cCol.HasKey(Key)
        End Function

        Public Function ContainsKey(Key As String) As Boolean
            Return Contains(Key)
        End Function

        ''' <summary>
        ''' The 0-based place of the entry with this key, or -1.
        ''' </summary>
        Public Function IndexOfKey(Key As String) As Integer
            If Not Contains(Key) Then Return -1
            Return cCol.IndexOfAnchor(Key)
        End Function

        Public ReadOnly Property FirstIndex As Integer
            Get
                Return 0
            End Get
        End Property

        Public ReadOnly Property LastIndex As Integer
            Get
                Return cCol.Count - 1
            End Get
        End Property

        Public Sub Remove(Index As Integer)
            cCol.RemoveAt(Index)
        End Sub

        Public Sub Clear()
            cCol.Clear()
        End Sub

        Public Function GetEnumerator() As IEnumerator(Of T) Implements IEnumerable(Of T).GetEnumerator
            Return cCol.Items().GetEnumerator()
        End Function

        Private Function GetEnumeratorObject() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class
End Namespace
