Namespace CustomControls
    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
    Partial Class SJList
        Inherits System.Windows.Forms.UserControl

        'UserControl overrides dispose to clean up the component list.
        <System.Diagnostics.DebuggerNonUserCode()>
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            Try
                If disposing AndAlso components IsNot Nothing Then
                    components.Dispose()
                End If
            Finally
                MyBase.Dispose(disposing)
            End Try
        End Sub

        'Required by the Windows Form Designer
        Private components As System.ComponentModel.IContainer

        'NOTE: The following procedure is required by the Windows Form Designer
        'It can be modified using the Windows Form Designer.  
        'Do not modify it using the code editor.
        <System.Diagnostics.DebuggerStepThrough()>
        Private Sub InitializeComponent()
            Me.components = New System.ComponentModel.Container()
            Me.PicDisplay = New System.Windows.Forms.PictureBox()
            Me.PanelMain = New System.Windows.Forms.Panel()
            Me.TimerAutoScroll = New System.Windows.Forms.Timer(Me.components)
            Me.ScrollV = New SJScrollbar()
            Me.ScrollH = New SJScrollbar()
            CType(Me.PicDisplay, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.PanelMain.SuspendLayout()
            Me.SuspendLayout()
            '
            'PicDisplay
            '
            Me.PicDisplay.AccessibleRole = System.Windows.Forms.AccessibleRole.List
            Me.PicDisplay.BackColor = System.Drawing.SystemColors.Window
            Me.PicDisplay.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
            Me.PicDisplay.Cursor = System.Windows.Forms.Cursors.Default
            Me.PicDisplay.Location = New System.Drawing.Point(25, 19)
            Me.PicDisplay.Margin = New System.Windows.Forms.Padding(0)
            Me.PicDisplay.Name = "PicDisplay"
            Me.PicDisplay.Size = New System.Drawing.Size(300, 165)
            Me.PicDisplay.TabIndex = 4
            Me.PicDisplay.TabStop = False
            '
            'PanelMain
            '
            Me.PanelMain.Controls.Add(Me.PicDisplay)
            Me.PanelMain.Controls.Add(Me.ScrollV)
            Me.PanelMain.Controls.Add(Me.ScrollH)
            Me.PanelMain.Dock = System.Windows.Forms.DockStyle.Fill
            Me.PanelMain.Location = New System.Drawing.Point(0, 0)
            Me.PanelMain.Margin = New System.Windows.Forms.Padding(0)
            Me.PanelMain.Name = "PanelMain"
            Me.PanelMain.Padding = New System.Windows.Forms.Padding(3)
            Me.PanelMain.Size = New System.Drawing.Size(388, 245)
            Me.PanelMain.TabIndex = 0
            Me.PanelMain.TabStop = True
            '
            'TimerAutoScroll
            '
            Me.TimerAutoScroll.Interval = 300
            '
            'ScrollV
            '
            Me.ScrollV.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
            Me.ScrollV.ChannelColor = System.Drawing.SystemColors.ControlLight
            Me.ScrollV.ForeColor = System.Drawing.SystemColors.ButtonHighlight
            Me.ScrollV.ImeMode = System.Windows.Forms.ImeMode.Off
            Me.ScrollV.Location = New System.Drawing.Point(351, 50)
            Me.ScrollV.Margin = New System.Windows.Forms.Padding(0)
            Me.ScrollV.Minimum = 0
            Me.ScrollV.MinimumSize = New System.Drawing.Size(15, 92)
            Me.ScrollV.Name = "ScrollV"
            Me.ScrollV.ScrollbarHeight = 0
            Me.ScrollV.ScrollbarWidth = 0
            Me.ScrollV.Size = New System.Drawing.Size(19, 145)
            Me.ScrollV.TabIndex = 0
            Me.ScrollV.TabStop = False
            Me.ScrollV.ThumbColor = System.Drawing.SystemColors.ControlDark
            Me.ScrollV.Value = 0
            '
            'ScrollH
            '
            Me.ScrollH.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
            Me.ScrollH.ChannelColor = System.Drawing.SystemColors.ControlLight
            Me.ScrollH.ImeMode = System.Windows.Forms.ImeMode.Off
            Me.ScrollH.Location = New System.Drawing.Point(16, 207)
            Me.ScrollH.Margin = New System.Windows.Forms.Padding(0)
            Me.ScrollH.Minimum = 0
            Me.ScrollH.MinimumSize = New System.Drawing.Size(92, 15)
            Me.ScrollH.Name = "ScrollH"
            Me.ScrollH.Orientation = System.Windows.Forms.Orientation.Horizontal
            Me.ScrollH.ScrollbarHeight = 0
            Me.ScrollH.ScrollbarWidth = 0
            Me.ScrollH.Size = New System.Drawing.Size(165, 21)
            Me.ScrollH.TabIndex = 0
            Me.ScrollH.TabStop = False
            Me.ScrollH.ThumbColor = System.Drawing.SystemColors.ControlDark
            Me.ScrollH.Value = 0
            '
            'SJList
            '
            Me.AllowDrop = True
            Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
            Me.Controls.Add(Me.PanelMain)
            Me.DoubleBuffered = True
            Me.Name = "SJList"
            Me.Size = New System.Drawing.Size(388, 245)
            CType(Me.PicDisplay, System.ComponentModel.ISupportInitialize).EndInit()
            Me.PanelMain.ResumeLayout(False)
            Me.ResumeLayout(False)

        End Sub

        Friend WithEvents PicDisplay As System.Windows.Forms.PictureBox
        Friend WithEvents ScrollV As SJScrollbar
        Friend WithEvents PanelMain As System.Windows.Forms.Panel
        Friend WithEvents TimerAutoScroll As System.Windows.Forms.Timer
        Friend WithEvents ScrollH As SJScrollbar

    End Class
End Namespace
