' Holds one file entry: a title, the bare file name, the full path, the folder and a file type.
' Both constructors derive the folder and bare file name from the full path through cFile helpers.
' The first derives the title from the file name, while the second keeps a title the caller
' supplies. The properties only wrap private backing fields, with no checks.
Imports LibLorbetoWin.Globals

Public Class clsEntry

    Public Property Title As String
        Get
            Return _Title
        End Get
        Set(value As String)
            _Title = value
        End Set
    End Property
    Public Property BareFile As String
        Get
            Return _BareFile
        End Get
        Set(value As String)
            _BareFile = value
        End Set
    End Property
    Public Property FileWithPath As String
        Get
            Return _FileWithPath
        End Get
        Set(value As String)
            _FileWithPath = value
        End Set
    End Property
    Public Property Folder As String
        Get
            Return _Folder
        End Get
        Set(value As String)
            _Folder = value
        End Set
    End Property
    Public Property Filetype As FileType
        Get
            Return _Filetype
        End Get
        Set(value As FileType)
            _Filetype = value
        End Set
    End Property

    Private _Title As String
    Private _BareFile As String
    Private _FileWithPath As String
    Private _Folder As String
    Private _Filetype As FileType


    Sub New(FullFileWithPath As String, WhatIsIt As FileType)
        Folder = cFile.PathOnly(FullFileWithPath)
        Filetype = WhatIsIt

        FileWithPath = FullFileWithPath
        ' BareFile is read from the FileWithPath property, so FileWithPath must be assigned before
        ' this line.
        BareFile = cFile.FileOnly(FileWithPath)

        ' The title is derived from the bare file name through cFile.FileWithoutExt.
        Title = cFile.FileWithoutExt(BareFile)
    End Sub

    ''' <summary>
    ''' Does the same path derivations as the first constructor, but stores the caller's title
    ''' unchanged.
    ''' </summary>
    Sub New(strTitle As String, FullFileWithPath As String, WhatIsIt As FileType)
        Folder = cFile.PathOnly(FullFileWithPath)
        Filetype = WhatIsIt

        FileWithPath = FullFileWithPath
        BareFile = cFile.FileOnly(FileWithPath)

        Title = strTitle
    End Sub


End Class
