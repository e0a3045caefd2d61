''' <summary>
''' Makes three path strings, unassigned here, and an enumeration of file kinds available
''' program-wide.
''' </summary>
Public Module modGlobals

    Public DATAPATH As String
    Public SETTINGS_FILE As String
    Public TASKPATH As String

    Public Enum FileType
        None = 0
        Folder = 1
        Text = 2
        Shortcut = 3
    End Enum
End Module
