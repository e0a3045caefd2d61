Imports System.Collections.ObjectModel

Namespace LibLorbeto

    ''' <summary>
    ''' A list of items, each with an optional key, counted from 1 like a VB Collection:
    ''' For i = 1 To Count, or FirstIndex To LastIndex. A key of "" means no key.
    ''' </summary>
    Public Class clsCollection(Of T)
        Implements IEnumerable(Of T)

        ''' <summary>
        ''' One entry of the collection: the item and the key it was added under.
        ''' </summary>
        Public Class clsItem
            Public Item As T
            Public Key As String
        End Class

        ''' <summary>
        ''' The live store, counted from 0; keyless entries are kept but cannot be found by key.
        ''' </summary>
        Public Class clsItems
            Inherits KeyedCollection(Of String, clsItem)

            Protected Overrides Function GetKeyForItem(Entry As clsItem) As String
                If Entry.Key = "" Then Return Nothing
                Return Entry.Key
            End Function

            Public Function HasKey(Key As String) As Boolean
                Return Key <> "" AndAlso Contains(Key)
            End Function

            ''' <summary>
            ''' The 0-based place of the entry with this key, else of this item, or -1.
            ''' </summary>
            Public Function IndexOfAnchor(Anchor As Object) As Integer
                If TypeOf Anchor Is String AndAlso HasKey(CStr(Anchor)) Then Return IndexOf(Me(CStr(Anchor)))
                For i As Integer = 0 To Count - 1
                    If Equals(Me(i).Item, Anchor) Then Return i
                Next
                Return -1
            End Function

            Public Function Items() As IEnumerable(Of T)
                Return Me.Select(Function(Entry) Entry.Item)
            End Function
        End Class

        Protected cCol As New clsItems

        ''' <summary>
        ''' Adds an item, at the end or before or after another entry, given as its 1-based index,
        ''' its key or the item itself. Throws when the key is already taken.
        ''' </summary>
        Public Sub Add(Item As T, Optional Key As String = "", Optional Before As Object = Nothing, Optional After As Object = Nothing)
            Dim Entry As New clsItem With {.Item = Item, .Key = Key}
            If Before IsNot Nothing Then
                cCol.Insert(Position(Before), Entry)
            ElseIf After IsNot Nothing Then
                cCol.Insert(Position(After) + 1, Entry)
            Else
                cCol.Add(Entry)
            End If
        End Sub

        ''' <summary>
        ''' The 0-based place of an entry given as its 1-based index, its key or its item.
        ''' </summary>
        Private Function Position(Anchor As Object) As Integer
            If TypeOf Anchor Is Integer Then Return CInt(Anchor) - 1
            Dim Place As Integer = cCol.IndexOfAnchor(Anchor)
            If Place < 0 Then Throw New ArgumentException("Entry not found")
            Return Place
        End Function

        Public Function Contains(Key As String) As Boolean
            Return cCol.HasKey(Key)
        End Function

        Public Function ByKey(Key As String) As T
            Return cCol(Key).Item
        End Function

        Public Sub Remove(Index As Integer)
            cCol.RemoveAt(Index - 1)
        End Sub

        Default Public ReadOnly Property Item(Index As Integer) As T
            Get
                Return cCol(Index - 1).Item
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return cCol.Count
            End Get
        End Property

        Public ReadOnly Property FirstIndex As Integer
            Get
                Return 1
            End Get
        End Property

        Public ReadOnly Property LastIndex As Integer
            Get
                Return cCol.Count
            End Get
        End Property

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
