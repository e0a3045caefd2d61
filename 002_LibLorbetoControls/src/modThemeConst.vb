' Supplies default theme colours, each taken from SystemColors so that defaults follow the Windows
' palette. These are mutable Public fields, not constants.
Imports System.Drawing

Public Module modThemeConst
    ''' <summary>
    ''' SystemColors returns known colours whose ARGB values reflect the system settings at the time
    ''' they are read.
    ''' </summary>
    Public DefaultMenuFG As Color = SystemColors.MenuText
    Public DefaultMenuBG As Color = SystemColors.Menu
    Public DefaultTextFG As Color = SystemColors.WindowText

    Public DefaultFormBG As Color = SystemColors.Control
    Public DefaultFieldBG As Color = SystemColors.Window

    Public DefaultControlBG As Color = SystemColors.ButtonFace
    Public DefaultControlFG As Color = SystemColors.ControlText
    Public DefaultButtonFG As Color = SystemColors.ControlText
    Public DefaultButtonBG As Color = SystemColors.ButtonFace


    ''' <summary>
    ''' These names do not follow the ColourNames keys one-for-one, for example "Scrollbar" against
    ''' "ScrollbarChannel" and "Tab" against "TabHeader".
    ''' </summary>
    Public DefaultScrollbarBG As Color = SystemColors.ControlLight
    Public DefaultScrollbarFG As Color = SystemColors.ControlDark

    ''' <summary>
    ''' The active tab uses ControlLightLight while inactive tabs use ButtonFace, which sets the two
    ''' apart under the default palette.
    ''' </summary>
    Public DefaultTabActiveBG As Color = SystemColors.ControlLightLight
    Public DefaultTabInactiveBG As Color = SystemColors.ButtonFace
    Public DefaultTabFG As Color = SystemColors.ControlText


    Public DefaultListHeaderBG As Color = SystemColors.ButtonFace
    Public DefaultListHeaderFG As Color = SystemColors.ControlText

    Public DefaultSelectedRowBG As Color = SystemColors.Highlight
    Public DefaultSelectedRowFG As Color = SystemColors.HighlightText

    ''' <summary>
    ''' Unfocused selections use the inactive caption colours, which differ from the focused
    ''' Highlight pair.
    ''' </summary>
    Public DefaultSelectedRowUnfocusedBG As Color = SystemColors.InactiveCaption
    Public DefaultSelectedRowUnfocusedFG As Color = SystemColors.InactiveCaptionText


End Module
