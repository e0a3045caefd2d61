Namespace CustomControls

    Partial Public Class SJScrollbar
        Inherits UserControl

        Private Sub InitializeComponent()
            Me.SuspendLayout()
            '
            'SJScrollbar
            '
            Me.DoubleBuffered = True
            Me.ImeMode = System.Windows.Forms.ImeMode.Off
            Me.Margin = New System.Windows.Forms.Padding(0)
            Me.Name = "SJScrollbar"
            Me.Size = New System.Drawing.Size(27, 243)
            Me.ResumeLayout(False)

        End Sub

    End Class

End Namespace
