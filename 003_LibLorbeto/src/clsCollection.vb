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
        End Class

        Protected cCol As New clsItems

        Public Sub Add(Item As T, Optional Key As String = "")
            cCol.Add(New clsItem With {.Item = Item, .Key = Key})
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
            Return cCol.Select(Function(Entry) Entry.Item).GetEnumerator()
        End Function

        Private Function GetEnumeratorObject() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class
End Namespace
