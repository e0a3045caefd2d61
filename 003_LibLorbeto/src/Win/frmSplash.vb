Namespace LibLorbetoWin

    ''' <summary>
    ''' A borderless start-up window showing the image it is given, with a status line below.
    ''' </summary>
    Public Class frmSplash
        Inherits Form

        Public lblStatus As New Label
        Private picSplash As New PictureBox

        Public Sub New(Picture As Image)
            FormBorderStyle = FormBorderStyle.None
            StartPosition = FormStartPosition.CenterScreen
            ShowInTaskbar = False
            TopMost = True
            picSplash.Image = Picture
            ' AutoSize makes the picture box take the image's own size, which the window size
            ' below is worked out from.
            picSplash.SizeMode = PictureBoxSizeMode.AutoSize
            lblStatus.Dock = DockStyle.Bottom
            lblStatus.TextAlign = ContentAlignment.MiddleCenter
            ' Sizing happens after AutoSize so the picture's width is already known; the height
            ' adds the label's so the bottom-docked status line sits under the image instead of
            ' over it.
            ClientSize = New Size(picSplash.Width, picSplash.Height + lblStatus.Height)
            Controls.Add(picSplash)
            Controls.Add(lblStatus)
        End Sub
    End Class

    ''' <summary>
    ''' Shows the program's name, version and maker.
    ''' </summary>
    Public Class frmAbout
        Inherits Form

        Public lblAbout As New Label

        Public Sub New()
            Text = "About " & Application.ProductName
            FormBorderStyle = FormBorderStyle.FixedDialog
            MaximizeBox = False
            MinimizeBox = False
            StartPosition = FormStartPosition.CenterScreen
            ' The label fills this fixed 300 by 100 area, so long names may not fit.
            ClientSize = New Size(300, 100)
            lblAbout.Dock = DockStyle.Fill
            lblAbout.TextAlign = ContentAlignment.MiddleCenter
            ' The name, version and company come from the program's assembly attributes and show
            ' as three centred lines.
            lblAbout.Text = Application.ProductName & vbNewLine & "Version " & Application.ProductVersion & vbNewLine & Application.CompanyName
            Controls.Add(lblAbout)
        End Sub
    End Class
End Namespace
