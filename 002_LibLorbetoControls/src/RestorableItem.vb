''' <summary>
''' As a Structure, each assignment copies all fields. Position is a character index in the same
''' terms as SelectionStart.
''' </summary>
Public Structure RestorableItem
    'The action performed by the element to be restored.
    Public Overloads Property EditType() As EditType
    Public Property Position As Integer

    'The text to undo/redo
    Public Overloads Property Text() As String
    Public Overloads Overrides Function ToString() As String
        Return "Position: " & Position & " Action: " & EditType.ToString & " Text: [" & Text & "]"
    End Function

End Structure
