Namespace LibLorbeto.Globals

    ''' <summary>
    ''' The shared helper objects; LibLorbetoWin.Globals hands on these same objects.
    ''' </summary>
    Public Module modGlobals
        Public ReadOnly cFile As New clsFile
        Public ReadOnly cLog As New clsLog
        Public ReadOnly cText As New clsText
        Public ReadOnly cXML As New XMLClasses.clsXML
    End Module
End Namespace

Namespace LibLorbeto.Compat

    ''' <summary>
    ''' The program's own folder, as App.Path gave it: no trailing separator.
    ''' </summary>
    Public Module App
        Public ReadOnly Property Path As String
            Get
                Return AppDomain.CurrentDomain.BaseDirectory.TrimEnd("\"c, "/"c)
            End Get
        End Property
    End Module
End Namespace
