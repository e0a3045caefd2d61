Namespace CustomControls

    ''' <summary>
    ''' One cell of a clsRow: its text and how it is drawn. Empty colours, a Nothing font and
    ''' alignment None mean the row's or header's own are used.
    ''' </summary>
    Public Class clsCell
        Public Property Text As String = ""
        Public Property Alignment As CellAlignment = CellAlignment.None
        ''' <summary>
        ''' A fixed width in pixels; 0 means the width is measured.
        ''' </summary>
        Public Property FixedWidth As Single
        Public Property FG As Color = Color.Empty
        Public Property BG As Color = Color.Empty
        Public Property Font As Font
        ''' <summary>
        ''' The name of the cell's icon in the icon resources handed to SJList.IconResource.
        ''' </summary>
        Public Property IconName As String = ""

        Public Sub New()
        End Sub

        Public Sub New(Text As String)
            Me.Text = Text
        End Sub

        Public ReadOnly Property HasIcon As Boolean
            Get
                Return IconName <> ""
            End Get
        End Property

        ''' <summary>
        ''' The icon named IconName, or Nothing when there are no icon resources or it is not
        ''' among them.
        ''' </summary>
        Public ReadOnly Property Icon As Image
            Get
                If Not HasIcon OrElse IconResource Is Nothing Then Return Nothing
                Return TryCast(IconResource.GetObject(IconName), Image)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Design-time support of SJScrollbar: the control is sized, not edited inside.
    ''' </summary>
    Public Class ScrollbarControlDesigner
        Inherits System.Windows.Forms.Design.ControlDesigner
    End Class

    ''' <summary>
    ''' Design-time support of SJScrollbarV.
    ''' </summary>
    Public Class ScrollbarControlDesignerV
        Inherits System.Windows.Forms.Design.ControlDesigner
    End Class
End Namespace
