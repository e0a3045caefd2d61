' Represents one grid row as an ordered, zero-based list of cells, plus row-level colours, font,
' key, index and layout bounds. The first cell doubles as the row's text and icon, so Text and
' ImageKey read and write cell 0, and setting Text on an empty row creates that cell. The AddCell
' overloads build cells from strings with a chosen alignment, width or colours and append them in
' call order.
Imports LibLorbeto.Globals
Imports LibLorbeto

Namespace CustomControls
Public Class clsRow
    ''' <summary>
    ''' Subitems and Count expose this same collection, so a cell's position here is the column
    ''' number that clsRowComparer uses through SortCol.
    ''' </summary>
    Public Cells As New clsCollectionZB(Of clsCell)

    Public ReadOnly Property Count As Integer
        Get
            Return Cells.Count()
        End Get
    End Property

    Public FG As Color = Color.Empty
    Public Property ForeColor() As Color
        Get
            Return FG
        End Get
        Set(ByVal Value As Color)
            FG = Value
        End Set
    End Property

    Public BG As Color = Color.Empty
    Public Property BackColor() As Color
        Get
            Return BG
        End Get
        Set(ByVal Value As Color)
            BG = Value
        End Set
    End Property

    Public ReadOnly Property Subitems() As clsCollectionZB(Of clsCell)
        Get
            Return Cells
        End Get
    End Property

    Public Property ImageKey() As String
        Get
            If Cells.Count() > 0 Then
                Return Cells.Item(0).IconName
            Else
                ' With no cells there is no icon to report, and the setter ignores the value
                ' instead of creating a cell.
                Return ""
            End If
        End Get
        Set(ByVal value As String)
            If Cells.Count() > 0 Then
                Cells.Item(0).IconName = value
            End If
        End Set
    End Property

    Private mvarFont As Font = Nothing
    Public Property RowFont As Font
        Get
            Return mvarFont
        End Get
        Set(ByVal value As Font)
            mvarFont = value
        End Set
    End Property

    ''' <summary>
    ''' -1 marks a row that has not been placed yet, and clsGridRows sets it to the row's position
    ''' when the row is added.
    ''' </summary>
    Public Index As Integer = -1
    Public Key As String = ""
    Public Tag As String = ""
    Public Selected As Boolean
    Public DeleteMe As Boolean = False
    Public Bounds As Rectangle
    ''' <summary>
    ''' This is the alignment the two-argument-free AddCell(string) applies; the overloads that take
    ''' a cell object use None instead.
    ''' </summary>
    Public DefaultAlignment As CellAlignment = CellAlignment.None

    Public Sub New()
    End Sub

    Public Sub New(strText As String)
        ' On a new row this creates the first cell.
        Text = strText
    End Sub

    Public Sub New(strText As String, strKey As String)
        Text = strText
        Key = strKey
    End Sub

    Public Sub New(RowFG As Color, RowBG As Color)
        FG = RowFG
        BG = RowBG
    End Sub

    Public Sub New(Cell As clsCell)
        Cells.Add(Cell)
    End Sub

    Public Sub New(Cell As clsCell, strKey As String)
        Key = strKey
        Cells.Add(Cell)
    End Sub

    Public Sub New(RowFG As Color, RowBG As Color, RowCells As clsCollection(Of clsCell))
        FG = RowFG
        BG = RowBG
        CopyCells(RowCells)
    End Sub

    Public Sub New(RowKey As String, RowFG As Color, RowBG As Color, RowCells As clsCollection(Of clsCell))
        FG = RowFG
        BG = RowBG
        Key = RowKey
        CopyCells(RowCells)
    End Sub
    Public Property Text() As String
        Get
            If Cells.Count() = 0 Then
                Return ""
            Else
                Return Cells.Item(0).Text
            End If
        End Get
        Set(ByVal value As String)
            If Cells.Count() = 0 Then
                Cells.Add(New clsCell(value))
            Else
                Cells.Item(0).Text = value
            End If
        End Set
    End Property
    Public Function Name() As String
        Return Key
    End Function

    Public Function AddCell(strContent As String) As clsCell
        Return AddCell(strContent, DefaultAlignment)
    End Function

    Public Function AddCell(strContent As String, Alignment As CellAlignment) As clsCell
        Dim Cell As New clsCell
        Try
            Cell.Text = strContent
            Cell.Alignment = Alignment
            Cells.Add(Cell)
        Catch ex As Exception
            cLog.AddAction(ex, System.Reflection.MethodBase.GetCurrentMethod())
        End Try
        Return Cell
    End Function

    Public Function AddCell(strContent As String,
                            Alignment As CellAlignment,
                            Width As Integer) As clsCell
        Dim Cell As New clsCell
        Cell.Text = strContent
        Cell.Alignment = Alignment
        Cell.FixedWidth = Width
        Cells.Add(Cell)
        Return Cell
    End Function

    Public Function AddCell(strContent As String,
                            Alignment As CellAlignment,
                            FG As Color,
                            BG As Color) As clsCell
        Dim Cell As New clsCell
        Cell.Text = strContent
        Cell.Alignment = Alignment
        Cell.FG = FG
        Cell.BG = BG
        Cells.Add(Cell)
        Return Cell
    End Function

    Public Sub AddCell(C As clsCell)
        ' Passing None overwrites any alignment the cell already had, because the overload below
        ' always assigns it.
        AddCell(C, CellAlignment.None)
    End Sub

    Public Sub AddCell(C As clsCell, Alignment As CellAlignment)
        Cells.Add(C)
        C.Alignment = Alignment
    End Sub

    Private Sub CopyCells(ByVal colCells As clsCollection(Of clsCell))
        ' Existing cells are cleared first, so the row ends up with exactly the source's cells in
        ' the source's order.
        Cells.Clear()
        For Each Cell As clsCell In colCells
            Cells.Add(Cell)
        Next
    End Sub
End Class
End Namespace
