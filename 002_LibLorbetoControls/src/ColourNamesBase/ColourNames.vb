' Holds the string keys that name each theme colour. Fields are mutable Public variables, not
' constants. The value stored, not the field name, is the key, and for two fields these differ.
Namespace ColourNamesBase
Public Module ColourNames

    Public MenuFG As String = "MenuFG"
    Public MenuBG As String = "MenuBG"
    Public TextFG As String = "TextFG"
    Public ControlBG As String = "ControlBG"
    Public ControlFG As String = "ControlFG"
    Public ButtonBG As String = "ButtonBG"
    Public ButtonFG As String = "ButtonFG"
    ''' <summary>
    ''' The key is "TabHeaderBG", not the field's own name.
    ''' </summary>
    Public TabHeaderActiveBG As String = "TabHeaderBG"
    Public TabHeaderInactiveBG As String = "TabHeaderInactiveBG"
    Public TabHeaderFG As String = "TabHeaderFG"
    Public ListHeaderBG As String = "ListHeaderBG"
    Public ListHeaderFG As String = "ListHeaderFG"
    Public FormBG As String = "FormBG"
    Public FieldBG As String = "FieldBG"
    Public SelectedRowBG As String = "SelectedRowBG"
    Public SelectedRowFG As String = "SelectedRowFG"
    Public SelectedRowUnfocusedBG As String = "SelectedRowUnfocusedBG"
    Public SelectedRowUnfocusedFG As String = "SelectedRowUnfocusedFG"
    Public ScrollbarChannelBG As String = "ScrollbarChannelBG"
    ''' <summary>
    ''' The field has a capital B in ScrollBar, but the key it holds uses a lowercase b.
    ''' </summary>
    Public ScrollBarThumbFG As String = "ScrollbarThumbFG"

End Module
End Namespace
