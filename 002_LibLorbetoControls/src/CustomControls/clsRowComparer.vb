' Orders grid rows by the cell in column SortCol. The comparison is numeric when both cells parse
' as numbers, otherwise it uses lower-cased text, and the result is reversed for descending order.
' Nothing rows sort after real rows in either direction. Errors, such as a row with too few cells,
' are logged and rethrown.
Imports LibLorbeto.Globals

Namespace CustomControls
Public Class clsRowComparer
    Implements Generic.IComparer(Of clsRow)
    Public SortCol As Integer
    Public SortOrder As SortOrder

    Public Function Compare(R1 As clsRow, R2 As clsRow) As Integer Implements IComparer(Of clsRow).Compare
        Try
            If R1 Is Nothing And R2 IsNot Nothing Then Return 1
            If R1 IsNot Nothing And R2 Is Nothing Then Return -1
            If R1 Is Nothing And R2 Is Nothing Then Return 0
            Dim C1 As clsCell = R1.Cells(SortCol)
            Dim C2 As clsCell = R2.Cells(SortCol)
            ' If only one cell is numeric, the text comparison is used, so "10" against "9a"
            ' compares as strings; when both are numbers they compare as values, so 9 comes before
            ' 10.
            If IsNumeric(C1.Text) And
               IsNumeric(C2.Text) Then
                If CDbl(C1.Text) < CDbl(C2.Text) Then
                    If SortOrder = SortOrder.Descending Then Return 1
                    Return -1
                End If
                If CDbl(C1.Text) = CDbl(C2.Text) Then Return 0
                If SortOrder = SortOrder.Descending Then Return -1
                Return 1
            Else
                If C1.Text.ToLower() < C2.Text.ToLower() Then
                    If SortOrder = SortOrder.Descending Then Return 1
                    Return -1
                End If
                If C1.Text.ToLower() = C2.Text.ToLower() Then Return 0
                If SortOrder = SortOrder.Descending Then Return -1
                Return 1
            End If
        Catch ex As Exception
            cLog.AddAction(ex, System.Reflection.MethodBase.GetCurrentMethod())
            Throw ex
        End Try
    End Function

End Class
End Namespace
