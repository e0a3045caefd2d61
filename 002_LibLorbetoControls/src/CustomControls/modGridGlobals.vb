' Holds shared, writable default colors and a cell alignment enum in a module, so any code can
' read or change them without qualifying the name.
Namespace CustomControls
Public Module modGridGlobals
    Public clr_GridBG As Drawing.Color = Color.Black
    Public clr_GridFG As Drawing.Color = Color.White
    Public clr_DefaultHeaderFG As Drawing.Color = Color.LightSlateGray
    Public clr_DefaultHeaderBG As Drawing.Color = Color.FromArgb(30, 30, 30)

    Public clr_GridHightlightBG As Drawing.Color = Color.FromArgb(64, 64, 64)

    Public Enum CellAlignment
        ''' <summary>
        ''' None is zero, so an unassigned CellAlignment variable holds None.
        ''' </summary>
        None = 0
        Left = 1
        Right = 2
        Center = 3
    End Enum

End Module
End Namespace
