' Draws a scrollbar control in either orientation from two scaled arrow bitmaps, a framed channel
' and a solid thumb, and turns mouse presses, drags and a repeat timer into changes of Value.
' Value runs from Minimum up to GetRealRange(), which is Maximum less (LargeChange - SmallChange).
' SetThumbTop and SetThumbLeft map Value onto thumb pixels, and MoveThumbUD and MoveThumbLR map a
' dragged thumb back to Value. A press on an arrow or the channel calls PerformChange once and, if
' Value moved, starts TimerRepeat, whose ticks repeat that change until it stops moving or the
' mouse is released. Key presses are only passed on through events.
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Drawing.Drawing2D

Imports LibLorbeto.cColours
Imports LibLorbeto.cColours.modColours


Namespace CustomControls

    <Designer(GetType(ScrollbarControlDesigner))>
    Partial Public Class SJScrollbar
        ''' <summary>
        ''' Gates DebugPrint, which returns at once while this is False.
        ''' </summary>
        Private DebugOutput As Boolean = False

        ''' <summary>
        ''' Hides the inherited KeyUp event; CustomScrollbar_KeyUp forwards each base KeyUp through
        ''' it with the same sender and arguments.
        ''' </summary>
        Public Event KeyUp(sender As Object, e As KeyEventArgs)
        ''' <summary>
        ''' Raised from PreviewKeyDown only for the paging, Home/End and arrow keys, and carries the
        ''' full KeyData, so modifier keys are included.
        ''' </summary>
        Public Event KeyDownCustom(Keycode As Keys)

        ''' <summary>
        ''' Delay in milliseconds before the first repeat; after each tick that moves Value,
        ''' TimerRepeat_Tick switches to the shorter SubsequentRepeatInterval, so a held button
        ''' speeds up.
        ''' </summary>
        Const FirstRepeatInterval As Integer = 120
        Const SubsequentRepeatInterval As Integer = 40

        ''' <summary>
        ''' True when StartRepeatTimer was called with ManualStart; LostFocus then leaves the timer
        ''' running, though MouseUp still stops it.
        ''' </summary>
        Dim ParentStartedTimer As Boolean = False
        ''' <summary>
        ''' Lower bound on thumb length, applied in GetThumbHeight and GetThumbWidth; through them
        ''' it also enters MinimumSize in SetupForOrientation.
        ''' </summary>
        Const MinThumbHeight = 56
        Const MinThumbWidth = 56


        ''' <summary>
        ''' These defaults seed the colour fields below; later colour changes go through the
        ''' properties so that UpdateBrushes rebuilds the brushes.
        ''' </summary>
        Dim DefaultChannelColor As Color = SystemColors.ControlLight, DefaultThumbColor As Color = SystemColors.ControlDark

        ''' <summary>
        ''' Field initializers run in order, so mvarChannelColor already holds its default when the
        ''' brush reads ChannelColor.
        ''' </summary>
        Dim mvarChannelColor As Color = DefaultChannelColor, mvarChannelBrush As New SolidBrush(ChannelColor)

        ''' <summary>
        ''' Side length of the square arrow buttons in each orientation. While it is 0,
        ''' RecalcArtwork leaves the arrow bitmaps at resource size and OnPaint draws the buttons
        ''' with zero size.
        ''' </summary>
        Dim mvarScrollBarWidth As Integer = 0
        Dim mvarScrollBarHeight As Integer = 0
        ''' <summary>
        ''' Frame brush and pen are derived from ChannelColor and are replaced by UpdateBrushes
        ''' whenever either colour property is set.
        ''' </summary>
        Dim mvarFrameBrush As New SolidBrush(modColours.Darken(ChannelColor, 20))
        Dim mvarFramePen As New Pen(modColours.DimOrBrighten(ChannelColor, 50))
        Dim mvarThumbColor As Color = DefaultThumbColor, mvarThumbBrush As New SolidBrush(DefaultThumbColor)

        Dim mvarOrientation As Orientation = Orientation.Vertical
        ''' <summary>
        ''' RecalcArtwork disposes these and replaces them with copies scaled to the button square.
        ''' Hit testing and thumb geometry read the current image sizes, so the arrow bitmap size is
        ''' the button size.
        ''' </summary>
        Dim UpArrowImage As Image = My.Resources.uparrow
        Dim DownArrowImage As Image = My.Resources.downarrow
        Dim RightArrowImage As Image = My.Resources.rightarrow
        Dim LeftArrowImage As Image = My.Resources.leftarrow
        Protected mvarLargeChange As Integer = 10
        Protected mvarSmallChange As Integer = 1
        Protected mvarMinimum As Integer = 0
        Protected mvarMaximum As Integer = 100
        ''' <summary>
        ''' Copied from the Minimum and Maximum setters each time those are assigned.
        ''' </summary>
        Dim UserMin As Integer = mvarMinimum
        Dim UserMax As Integer = mvarMaximum


        ''' <summary>
        ''' PerformChange and the drag methods write this field directly, bypassing the Value setter
        ''' and its clamping.
        ''' </summary>
        Protected mvarValue As Integer = 0


        ''' <summary>
        ''' Offset from the thumb's leading edge to the point where the mouse went down, so a drag
        ''' keeps that grip point under the cursor.
        ''' </summary>
        Dim mvarClickPoint As Integer
        ''' <summary>
        ''' Thumb offset in pixels measured from the end of the first arrow button, kept between 0
        ''' and the pixel range.
        ''' </summary>
        Protected mvarThumbTop As Integer = 0
        Protected mvarThumbLeft As Integer = 0
        Protected mvarAutoSize As Boolean = False
        ''' <summary>
        ''' Set by a press inside the thumb and cleared on MouseUp; MouseMove does nothing while it
        ''' is False.
        ''' </summary>
        Dim mvarThumbHeld As Boolean = False
        Dim mvarThumbDragging As Boolean = False
        Public Event Scroll As ScrollEventHandler
        Public Event ValueChanged As EventHandler

        '120ms Repeat when click down
        '40ms Repeat when timer triggered

        WithEvents TimerRepeat As New Timer


        ''' <summary>
        ''' DefaultValue(1) is Orientation.Vertical, the field's initial value. The setter acts only
        ''' on a real change, recomputing MinimumSize for the new axis before repainting.
        ''' </summary>
        <Browsable(True), EditorBrowsable(EditorBrowsableState.Always), Category("Layout"),
         Description("Orientation of the scrollbar"), DefaultValue(1), RefreshProperties(RefreshProperties.Repaint)>
        Public Property Orientation As Orientation
            Get
                Orientation = mvarOrientation
            End Get
            Set(ByVal value As Orientation)
                If mvarOrientation <> value Then
                    mvarOrientation = value
                    SetupForOrientation()
                    If Me.DesignMode Then
                    End If
                    Invalidate()
                End If
            End Set
        End Property


        ''' <summary>
        ''' Side of the square arrow buttons in vertical mode; this class's Width setter also writes
        ''' it.
        ''' </summary>
        <Browsable(True), EditorBrowsable(EditorBrowsableState.Always), Category("Layout"),
         Description("Scrollbar (Vertical) Width"), DefaultValue(12), RefreshProperties(RefreshProperties.Repaint)>
        Public Property ScrollbarWidth As Integer
            Get
                Return mvarScrollBarWidth
            End Get
            Set(ByVal value As Integer)
                mvarScrollBarWidth = value
                Invalidate()
            End Set
        End Property


        ''' <summary>
        ''' Side of the square arrow buttons in horizontal mode; this class's Height setter also
        ''' writes it.
        ''' </summary>
        <Browsable(True), EditorBrowsable(EditorBrowsableState.Always), Category("Layout"),
         Description("Scrollbar (Horizontal) Height"), DefaultValue(12), RefreshProperties(RefreshProperties.Repaint)>
        Public Property ScrollbarHeight As Integer
            Get
                Return mvarScrollBarHeight
            End Get
            Set(ByVal value As Integer)
                mvarScrollBarHeight = value
                Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' Disposes each of the four GDI objects before replacing it, so the old handles are freed;
        ''' called from both colour setters, it rebuilds everything even when only one colour
        ''' changed.
        ''' </summary>
        Private Sub UpdateBrushes()
            mvarChannelBrush.Dispose()
            mvarFrameBrush.Dispose()
            mvarFramePen.Dispose()
            mvarThumbBrush.Dispose()
            mvarChannelBrush = New SolidBrush(ChannelColor)
            mvarFrameBrush = New SolidBrush(modColours.Darken(ChannelColor, 20))
            mvarFramePen = New Pen(modColours.Darken(ChannelColor, 20))
            mvarThumbBrush = New SolidBrush(ThumbColor)
            Invalidate()
        End Sub

        ''' <summary>
        ''' Thumb length scales with LargeChange over Maximum. Example: LargeChange 10, Maximum 100,
        ''' track 222, width 12: 0.1*222 = 22.2, CInt gives 22, plus 12 is 34, which is raised to
        ''' 56. The minimum is applied after the track clamp, so it wins when the track is under 56
        ''' pixels.
        ''' </summary>
        Private Function GetThumbHeight() As Integer
            ' Returning early keeps the division below from producing an infinite ratio, which
            ' CInt would reject with an overflow.
            If mvarMaximum = 0 Then
                Return 0
            End If
            Dim TrackLength As Integer = GetTrackHeight()
            ' The / operator divides in floating point here, so the ratio is not truncated before
            ' multiplying by the track length.
            Dim ThumbHeight As Integer = CInt(LargeChange / mvarMaximum * TrackLength) + Me.Width
            If ThumbHeight > TrackLength Then ThumbHeight = TrackLength
            If ThumbHeight < MinThumbHeight Then
                ThumbHeight = MinThumbHeight
            End If
            Return ThumbHeight
        End Function

        ''' <summary>
        ''' Same scaling as GetThumbHeight but minus 1 instead of plus the width. Example:
        ''' LargeChange 10, Maximum 100, track 301: 30.1 becomes 30, then 29, then the 56 minimum.
        ''' </summary>
        Private Function GetThumbWidth() As Integer
            If mvarMaximum = 0 Then
                Return 0
            End If
            Dim TrackLength As Integer = GetTrackWidth()
            Dim ThumbWidth As Integer = CInt(LargeChange / mvarMaximum * TrackLength) - 1
            If ThumbWidth > TrackLength Then ThumbWidth = TrackLength
            If ThumbWidth < MinThumbWidth Then
                ThumbWidth = MinThumbWidth
            End If
            Return ThumbWidth
        End Function


        ''' <summary>
        ''' Refresh repaints synchronously, and the paint recomputes the thumb position, so the
        ''' thumb follows any layout change at once.
        ''' </summary>
        Protected Overrides Sub OnLayout(ByVal e As System.Windows.Forms.LayoutEventArgs)
            MyBase.OnLayout(e)


            If Me.DesignMode Then
            End If
            Refresh()

        End Sub


        ''' <summary>
        ''' Same figure as GetRealRange: with Maximum 100, SmallChange 1 and LargeChange 10 it is
        ''' 91, the highest Value reachable.
        ''' </summary>
        Public ReadOnly Property RealMax As Integer
            Get
                Return Maximum + SmallChange - LargeChange
            End Get
        End Property

        ''' <summary>
        ''' ResizeRedraw repaints the whole control on resize, and AllPaintingInWmPaint with
        ''' DoubleBuffer paints off-screen to avoid flicker. SetupForOrientation runs while the
        ''' arrows still have their resource sizes.
        ''' </summary>
        Public Sub New()

            ' This call is required by the designer.
            InitializeComponent()
            ' Set the SetStyle method with the ControlStyles enumeration
            SetStyle(ControlStyles.ResizeRedraw, True)
            SetStyle(ControlStyles.AllPaintingInWmPaint, True)
            SetStyle(ControlStyles.DoubleBuffer, True)
            SetupForOrientation()
            TimerRepeat.Interval = FirstRepeatInterval
        End Sub

        ''' <summary>
        ''' MinimumSize along the scroll axis is both arrows plus one thumb, and across it one
        ''' arrow. It uses the image sizes at the time of the call; later rescaling in RecalcArtwork
        ''' does not recompute it.
        ''' </summary>
        Sub SetupForOrientation()
            If (Orientation = Orientation.Vertical) Then
                MinimumSize = New Size(UpArrowImage.Width, UpArrowImage.Height + DownArrowImage.Height + GetThumbHeight())
            Else
                MinimumSize = New Size(LeftArrowImage.Width + RightArrowImage.Width + GetThumbWidth(), LeftArrowImage.Height)
            End If

        End Sub


        ''' <summary>
        ''' The setter only repaints; Value is not re-clamped here, so the new range applies from
        ''' the next Value assignment or PerformChange.
        ''' </summary>
        <Browsable(True), EditorBrowsable(EditorBrowsableState.Always), Category("Layout"),
         Description("LargeChange"), DefaultValue(10)>
        Public Property LargeChange As Integer
            Get
                Return mvarLargeChange
            End Get
            Set(ByVal value As Integer)
                mvarLargeChange = value
                Invalidate()
            End Set
        End Property

        <Browsable(True), EditorBrowsable(EditorBrowsableState.Always), Category("Layout"),
         Description("SmallChange"), DefaultValue(1)>
        Public Property SmallChange As Integer
            Get
                Return mvarSmallChange
            End Get
            Set(ByVal value As Integer)
                mvarSmallChange = value
                Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' Like LargeChange, setting Minimum does not move Value; only later changes clamp against
        ''' it.
        ''' </summary>
        <Browsable(True), EditorBrowsable(EditorBrowsableState.Always), Category("Layout"),
         Description("Minimum"), DefaultValue(0)>
        Public Property Minimum As Integer
            Get
                Return mvarMinimum
            End Get
            Set(ByVal value As Integer)
                mvarMinimum = value
                UserMin = value
                Invalidate()
            End Set
        End Property

        <Browsable(True), EditorBrowsable(EditorBrowsableState.Always), Category("Layout"),
         Description("Maximum"), DefaultValue(100)>
        Public Property Maximum As Integer
            Get
                Return mvarMaximum
            End Get
            Set(ByVal value As Integer)
                mvarMaximum = value
                UserMax = value
                Invalidate()
            End Set
        End Property


        ''' <summary>
        ''' Programmatic setter: clamps into Minimum..GetRealRange(), repositions the thumb and
        ''' repaints, but raises neither ValueChanged nor Scroll. Example: Maximum 100, LargeChange
        ''' 10, SmallChange 1, assigning 95 stores 91.
        ''' </summary>
        <Browsable(True), EditorBrowsable(EditorBrowsableState.Always), Category("Layout"),
         Description("Value"), DefaultValue(0)>
        Public Property Value As Integer
            Get
                Return mvarValue
            End Get
            Set(ByVal value As Integer)


                If value < Minimum Then
                    value = Minimum
                ElseIf value > GetRealRange() Then
                    value = GetRealRange()
                End If
                mvarValue = value
                If Me.Orientation = Orientation.Vertical Then
                    SetThumbTop()
                Else
                    SetThumbLeft()
                End If

                Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' Setting the colour rebuilds all brushes and the pen through UpdateBrushes, which also
        ''' repaints.
        ''' </summary>
        <Browsable(True), EditorBrowsable(EditorBrowsableState.Always), Category("Appearance"),
         Description("Channel Color"), DefaultValue(False)>
        Public Property ChannelColor As Color
            Get
                Return mvarChannelColor
            End Get
            Set(ByVal value As Color)
                mvarChannelColor = value
                UpdateBrushes()


            End Set
        End Property

        ''' <summary>
        ''' Only the thumb brush reads this colour; UpdateBrushes still recreates every brush.
        ''' </summary>
        <Browsable(True), EditorBrowsable(EditorBrowsableState.Always), Category("Appearance"),
         Description("Thumb Color"), DefaultValue(False)>
        Public Property ThumbColor As Color
            Get
                Return mvarThumbColor
            End Get
            Set(ByVal value As Color)
                mvarThumbColor = value
                UpdateBrushes()
            End Set
        End Property

        Private Sub SetThumbTop()

            ' The value maps linearly from Minimum onto the pixels the thumb can travel. Example:
            ' Value 45, range 0..91, 220-pixel track, 56-pixel thumb: 45/91*(220-56) = 81.1. CInt
            ' gives 81, and 80 after the -1.
            Dim PixelRange As Integer = GetPixelRangeHeight()
            Dim RealRange As Integer = GetRealRange()
            Dim UnitValue As Single = 0

            ' When the range is empty the division is skipped and the thumb stays at the start of
            ' the track.
            If RealRange <> Minimum Then
                ' Integer operands with / give a fractional result, so UnitValue is the true
                ' fraction between 0 and 1.
                UnitValue = ((mvarValue - Minimum) / (RealRange - Minimum))
            Else
                UnitValue = 0
            End If

            Dim Movement As Single = (UnitValue) * PixelRange

            ' The 1-pixel pull-back and the clamp below keep the thumb top at 0 or above; Value
            ' equal to Minimum always maps to 0.
            mvarThumbTop = CInt(Movement) - 1

            If mvarThumbTop < 0 Then
                mvarThumbTop = 0
            End If

        End Sub

        ''' <summary>
        ''' Horizontal counterpart of SetThumbTop. Example: Value 91 of 0..91, track 301 and thumb
        ''' 56 give a pixel range of 245, so mvarThumbLeft becomes 245 - 1 = 244.
        ''' </summary>
        Private Sub SetThumbLeft()

            Dim PixelRange As Integer = GetPixelRangeWidth()
            Dim RealRange As Integer = GetRealRange()
            Dim UnitValue As Single = 0

            If RealRange <> Minimum Then
                UnitValue = ((mvarValue - Minimum) / (RealRange - Minimum))
            Else
                UnitValue = 0
            End If

            Dim Movement As Single = (UnitValue) * PixelRange

            mvarThumbLeft = CInt(Movement) - 1

            If mvarThumbLeft < 0 Then
                mvarThumbLeft = 0
            End If

        End Sub

        ''' <summary>
        ''' Highest value the control allows. Example: 100 - (10 - 1) = 91, so a page of LargeChange
        ''' items starting at 91 ends at Maximum once SmallChange is counted.
        ''' </summary>
        Private Function GetRealRange() As Integer
            Return mvarMaximum - (LargeChange - SmallChange)

        End Function

        ''' <summary>
        ''' Track is the control height between the two arrows, plus 1. Example: height 245 with
        ''' 12-pixel arrows gives 245 - 24 + 1 = 222. A missing image, or any exception while
        ''' reading the sizes, yields 0.
        ''' </summary>
        Private Function GetTrackHeight() As Integer
            If UpArrowImage Is Nothing Or DownArrowImage Is Nothing Then
                Return 0
            End If
            Try
                Return Height - (UpArrowImage.Height + DownArrowImage.Height) + 1
            Catch ex As Exception
                Return 0
            End Try

        End Function

        ''' <summary>
        ''' Distance the thumb top can travel, for example 222 - 56 = 166. It goes negative when the
        ''' track is shorter than the thumb, and MoveThumbUD then ignores drags.
        ''' </summary>
        Private Function GetPixelRangeHeight() As Integer
            Return GetTrackHeight() - GetThumbHeight()
        End Function

        ''' <summary>
        ''' Horizontal counterpart of GetTrackHeight using the left and right arrow widths; for
        ''' example width 325 with 12-pixel arrows gives 302.
        ''' </summary>
        Private Function GetTrackWidth() As Integer
            If LeftArrowImage Is Nothing Or RightArrowImage Is Nothing Then
                Return 0
            End If
            Try
                Return Width - (LeftArrowImage.Width + RightArrowImage.Width) + 1
            Catch ex As Exception
                Return 0
            End Try

        End Function

        ''' <summary>
        ''' Travel available to the thumb's left edge; drags are ignored while this is 0 or less.
        ''' </summary>
        Private Function GetPixelRangeWidth() As Integer
            Return GetTrackWidth() - GetThumbWidth()
        End Function


        ''' <summary>
        ''' Paints channel, arrows, frame and thumb in layers. Nearest-neighbour interpolation keeps
        ''' the scaled arrow bitmaps pixel-sharp. RecalcArtwork runs on every paint but rebuilds a
        ''' bitmap only when its size differs from the button square.
        ''' </summary>
        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)


            e.Graphics.InterpolationMode = InterpolationMode.NearestNeighbor

            If Orientation = Orientation.Vertical Then

                Dim Sq As New Size(mvarScrollBarWidth, mvarScrollBarWidth)
                ' Each arrow is overlaid with the channel colour at alpha 120 so the buttons blend
                ' into the channel.
                Dim ArrowButtonTint As Color = Color.FromArgb(120, mvarChannelColor)
                Dim tintbrush As New SolidBrush(ArrowButtonTint)

                RecalcArtwork(Sq)

                ' In vertical mode the channel fill covers the whole control, and everything else
                ' is drawn on top of it.
                e.Graphics.FillRectangle(mvarChannelBrush, 0, 0, Width, Height)

                If Not UpArrowImage Is Nothing Then
                    Dim UpRect As New Rectangle(0, 0, Sq.Width, Sq.Height)
                    e.Graphics.DrawImage(UpArrowImage, UpRect)
                    e.Graphics.FillRectangle(tintbrush, UpRect)
                End If
                ' Frame spans the gap between the two buttons, from y = Sq.Height over Height -
                ' 2*Sq.Height pixels.
                e.Graphics.DrawRectangle(mvarFramePen, 0, Sq.Height, Sq.Width, Height - (Sq.Height * 2))

                ' The thumb is drawn before the down arrow, so the arrow covers any overlap at the
                ' bottom end.
                DrawThumbVertical(e)

                If Not DownArrowImage Is Nothing Then
                    Dim DownRect As New Rectangle(0, Height - Sq.Height, Sq.Width, Sq.Height)
                    e.Graphics.DrawImage(DownArrowImage, DownRect)
                    e.Graphics.FillRectangle(tintbrush, DownRect)
                End If
                ' The tint brush is created per paint, so it is disposed here rather than kept
                ' like the channel and thumb brushes.
                tintbrush.Dispose()

            Else
                e.Graphics.InterpolationMode = InterpolationMode.NearestNeighbor

                Dim Sq As New Size(mvarScrollBarHeight, mvarScrollBarHeight)
                Dim ArrowButtonTint As Color = Color.FromArgb(120, mvarChannelColor)
                Dim tintbrush As New SolidBrush(ArrowButtonTint)

                RecalcArtwork(Sq)

                If Not LeftArrowImage Is Nothing Then
                    Dim LeftRect As New Rectangle(New Point(0, 0), Sq)
                    e.Graphics.DrawImage(LeftArrowImage, LeftRect)
                    e.Graphics.FillRectangle(tintbrush, LeftRect)
                End If
                ' In horizontal mode the frame and an inset channel fill cover only the span
                ' between the two arrows.
                e.Graphics.DrawRectangle(mvarFramePen, Sq.Width, 0, Width - (Sq.Width * 2), Sq.Height)
                e.Graphics.FillRectangle(mvarChannelBrush, Sq.Width + 1, 1, Width - (Sq.Width * 2) - 1, Sq.Height - 1)

                DrawThumbHorizontal(e)

                If Not RightArrowImage Is Nothing Then
                    ' After RecalcArtwork with a positive Sq.Height the right arrow is Sq wide, so
                    ' this places it flush with the right edge.
                    Dim RightRect As New Rectangle(New Point(Width - RightArrowImage.Width, 0), Sq)
                    e.Graphics.DrawImage(RightArrowImage, RightRect)
                    e.Graphics.FillRectangle(tintbrush, RightRect)
                End If
                tintbrush.Dispose()
            End If

        End Sub

        ''' <summary>
        ''' Recomputes the thumb top from Value on every paint, so a dragged thumb is drawn at the
        ''' position of the value derived from it. It is inset 1 pixel on each side and offset by
        ''' the up arrow.
        ''' </summary>
        Private Sub DrawThumbVertical(ByVal e As PaintEventArgs)
            Dim ThumbHeight As Integer = GetThumbHeight()
            SetThumbTop()
            e.Graphics.FillRectangle(mvarThumbBrush, 1, mvarThumbTop + UpArrowImage.Height, UpArrowImage.Width - 2, ThumbHeight)
        End Sub

        ''' <summary>
        ''' Horizontal counterpart: recomputes mvarThumbLeft from Value and draws the thumb inset 1
        ''' pixel top and bottom, right of the left arrow.
        ''' </summary>
        Private Sub DrawThumbHorizontal(ByVal e As PaintEventArgs)
            Dim ThumbWidth As Integer = GetThumbWidth()
            SetThumbLeft()
            e.Graphics.FillRectangle(mvarThumbBrush, mvarThumbLeft + LeftArrowImage.Width, 1, ThumbWidth, LeftArrowImage.Height - 2)
        End Sub


        ''' <summary>
        ''' Routes the press to the handler for the current orientation; both read the cursor
        ''' position themselves rather than the event arguments.
        ''' </summary>
        Private Sub CustomScrollbar_MouseDown(sender As Object, e As MouseEventArgs) Handles Me.MouseDown

            If Orientation = Orientation.Vertical Then
                MouseDownVertical()
            Else
                MouseDownHorizontal()
            End If

        End Sub


        ''' <summary>
        ''' Tests the thumb first, recording the grip offset and marking it held. Then, if the range
        ''' is positive, it tests the up arrow, down arrow, channel above and channel below the
        ''' thumb in that order; the first hit performs one step and starts repeating only if Value
        ''' moved.
        ''' </summary>
        Private Sub MouseDownVertical()
            Dim mpos As Point = Me.PointToClient(Cursor.Position)
            Dim PixelRange As Integer = GetTrackHeight()
            Dim ThumbHeight As Integer = GetThumbHeight()
            Dim RealRange As Integer = GetRealRange()
            ' Absolute y of the thumb's top edge, for example 50 when mvarThumbTop is 38 and the
            ' up arrow is 12 high.
            Dim ThumbPos As Integer = mvarThumbTop + UpArrowImage.Height


            Dim RectThumb As New Rectangle(New Point(1, ThumbPos), New Size(UpArrowImage.Width, ThumbHeight))
            If RectThumb.Contains(mpos) Then
                ' Example: thumb top at 50 and a press at y 70 give a grip offset of 20.
                mvarClickPoint = mpos.Y - ThumbPos
                mvarThumbHeld = True
            End If

            ' With an empty or negative range the arrows and channel ignore presses; the thumb can
            ' still be grabbed, but MoveThumbUD will not move it.
            If RealRange > 0 Then
                Dim RectUpArrow As New Rectangle(New Point(1, 0), New Size(UpArrowImage.Width, UpArrowImage.Height))
                ' The down arrow's hit box starts one track length below the up arrow.
                Dim RectDownArrow As New Rectangle(New Point(1, UpArrowImage.Height + PixelRange), New Size(UpArrowImage.Width, UpArrowImage.Height))
                Dim RectTopChannel As New Rectangle(New Point(1, UpArrowImage.Height), New Size(UpArrowImage.Width, mvarThumbTop))
                Dim RectBottomChannel As New Rectangle(New Point(1, ThumbPos + ThumbHeight), New Size(UpArrowImage.Width, RectDownArrow.Top))

                If RectUpArrow.Contains(mpos) Then
                    'Single clicked Up Arrow
                    If Me.PerformChange(ArrowDirection.Up, ScrollEventType.SmallDecrement, SmallChange) Then
                        StartRepeatTimer(ArrowDirection.Up, ScrollEventType.SmallDecrement, SmallChange)
                    End If
                    Return
                ElseIf RectDownArrow.Contains(mpos) Then
                    If Me.PerformChange(ArrowDirection.Down, ScrollEventType.SmallIncrement, SmallChange) Then
                        StartRepeatTimer(ArrowDirection.Down, ScrollEventType.SmallIncrement, SmallChange)
                    End If
                    Return
                ElseIf RectTopChannel.Contains(mpos) Then
                    If Me.PerformChange(ArrowDirection.Up, ScrollEventType.LargeDecrement, LargeChange) Then
                        StartRepeatTimer(ArrowDirection.Up, ScrollEventType.LargeDecrement, LargeChange)
                    End If
                    Return
                ElseIf RectBottomChannel.Contains(mpos) Then
                    If Me.PerformChange(ArrowDirection.Down, ScrollEventType.LargeIncrement, LargeChange) Then
                        StartRepeatTimer(ArrowDirection.Down, ScrollEventType.LargeIncrement, LargeChange)
                    End If
                    Return
                End If
            End If
        End Sub


        ''' <summary>
        ''' Horizontal counterpart of MouseDownVertical using X; RectUpArrow, RectDownArrow,
        ''' RectTopChannel and RectBottomChannel here stand for the left arrow, right arrow, channel
        ''' left of the thumb and channel right of it.
        ''' </summary>
        Private Sub MouseDownHorizontal()
            Dim mpos As Point = Me.PointToClient(Cursor.Position)
            Dim PixelRange As Integer = GetTrackWidth()
            Dim ThumbWidth As Integer = GetThumbWidth()
            Dim RealRange As Integer = GetRealRange()
            Dim ThumbPos As Integer = mvarThumbLeft + LeftArrowImage.Width


            Dim RectThumb As New Rectangle(New Point(ThumbPos, 1), New Size(ThumbWidth, LeftArrowImage.Height))
            If RectThumb.Contains(mpos) Then
                mvarClickPoint = mpos.X - ThumbPos
                mvarThumbHeld = True
            End If

            If RealRange > 0 Then
                Dim RectUpArrow As New Rectangle(New Point(0, 1), New Size(LeftArrowImage.Width, LeftArrowImage.Height))
                Dim RectDownArrow As New Rectangle(New Point(LeftArrowImage.Width + PixelRange, 1), New Size(LeftArrowImage.Width, LeftArrowImage.Height))
                Dim RectTopChannel As New Rectangle(New Point(LeftArrowImage.Width, 1), New Size(mvarThumbLeft, LeftArrowImage.Height))
                Dim RectBottomChannel As New Rectangle(New Point(ThumbPos + ThumbWidth, 1), New Size(RectDownArrow.Left, LeftArrowImage.Height))
                If RectUpArrow.Contains(mpos) Then
                    'Single clicked Left Arrow
                    If Me.PerformChange(ArrowDirection.Left, ScrollEventType.SmallDecrement, SmallChange) Then
                        StartRepeatTimer(ArrowDirection.Left, ScrollEventType.SmallDecrement, SmallChange)
                    End If
                    Return
                ElseIf RectDownArrow.Contains(mpos) Then
                    If Me.PerformChange(ArrowDirection.Right, ScrollEventType.SmallIncrement, SmallChange) Then
                        StartRepeatTimer(ArrowDirection.Right, ScrollEventType.SmallIncrement, SmallChange)
                    End If
                    Return
                ElseIf RectTopChannel.Contains(mpos) Then
                    If Me.PerformChange(ArrowDirection.Left, ScrollEventType.LargeDecrement, LargeChange) Then
                        StartRepeatTimer(ArrowDirection.Left, ScrollEventType.LargeDecrement, LargeChange)
                    End If
                    Return
                ElseIf RectBottomChannel.Contains(mpos) Then
                    If Me.PerformChange(ArrowDirection.Right, ScrollEventType.LargeIncrement, LargeChange) Then
                        StartRepeatTimer(ArrowDirection.Right, ScrollEventType.LargeIncrement, LargeChange)
                    End If
                    Return
                End If
            End If
        End Sub

        ''' <summary>
        ''' Presses inside the control use this overload, so their repeats are marked as not
        ''' parent-started and stop when focus is lost.
        ''' </summary>
        Private Sub StartRepeatTimer(Dir As ArrowDirection, Scrolltype As ScrollEventType, ScrollAmount As Integer)
            StartRepeatTimer(Dir, Scrolltype, ScrollAmount, False)
        End Sub
        ''' <summary>
        ''' Public overload that lets other code start a repeat. It does nothing while the timer
        ''' already runs, so the first request's direction, type and amount stay in force; each
        ''' start resets the delay to FirstRepeatInterval.
        ''' </summary>
        Public Sub StartRepeatTimer(Dir As ArrowDirection, ScrollType As ScrollEventType, ScrollAmount As Integer, ManualStart As Boolean)
            If Not TimerRepeat.Enabled Then
                If ManualStart Then
                    Me.ParentStartedTimer = True
                Else
                    Me.ParentStartedTimer = False

                End If
                TimerRepeat.Interval = FirstRepeatInterval
                RepeatAmount = ScrollAmount
                RepeatDirection = Dir
                RepeatType = ScrollType
                TimerRepeat.Start()
            End If
        End Sub
        ''' <summary>
        ''' Stops a repeat however it was started.
        ''' </summary>
        Public Sub StopRepeatTimer()
            If Me.TimerRepeat.Enabled Then
                TimerRepeat.Stop()
            End If
        End Sub

        ''' <summary>
        ''' Returns True only when Value actually moved; callers use False to skip starting or to
        ''' stop the repeat timer, so repeating ends at either limit. Example: Value 88, increment
        ''' 10, limit 91: the first call sets 91 and returns True, the next returns False.
        ''' ValueChanged is raised before Scroll, after the thumb is repositioned.
        ''' </summary>
        Private Function PerformChange(Dir As ArrowDirection, ScrollType As ScrollEventType, ScrollAmount As Integer) As Boolean
            Dim prevVal As Integer = mvarValue
            ' Decrements stop at Minimum and increments stop at GetRealRange().
            If Dir = ArrowDirection.Up Or Dir = ArrowDirection.Left Then
                If (mvarValue - ScrollAmount) < Minimum Then
                    mvarValue = Minimum
                Else
                    mvarValue -= ScrollAmount
                End If
            ElseIf Dir = ArrowDirection.Down Or Dir = ArrowDirection.Right Then
                If (mvarValue + ScrollAmount) > GetRealRange() Then
                    mvarValue = GetRealRange()
                Else
                    mvarValue += ScrollAmount
                End If
            End If
            If prevVal <> mvarValue Then

                If Me.Orientation = Orientation.Vertical Then
                    SetThumbTop()
                Else
                    SetThumbLeft()
                End If
                RaiseEvent ValueChanged(Me, New EventArgs())
                RaiseEvent Scroll(Me, New System.Windows.Forms.ScrollEventArgs(ScrollType, mvarValue))
                Invalidate()
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Releasing the mouse ends any drag and any repeat, including one started with
        ''' ManualStart.
        ''' </summary>
        Private Sub CustomScrollbar_MouseUp(sender As Object, e As MouseEventArgs) Handles Me.MouseUp
            mvarThumbHeld = False
            mvarThumbDragging = False
            TimerRepeat.Stop()
        End Sub

        ''' <summary>
        ''' Turns the mouse y into a thumb top, clamps it to 0..PixelRange, and maps it back to a
        ''' value. It acts only while the thumb is held and both ranges are positive, and only when
        ''' the position changed. Example: Y 120, 12-pixel arrow and grip 20 give a top of 88.
        ''' </summary>
        Private Sub MoveThumbUD(ByVal Y As Integer)
            Dim RealRange As Integer = GetRealRange()
            Dim TrackHeight As Integer = GetTrackHeight()
            Dim ThumbHeight As Integer = GetThumbHeight()
            Dim ClickPoint As Integer = mvarClickPoint
            Dim PixelRange As Integer = GetPixelRangeHeight()
            Dim NewPos As Integer

            If mvarThumbHeld = True Then
                If RealRange > 0 Then
                    If PixelRange > 0 Then
                        NewPos = Y - (UpArrowImage.Height + ClickPoint)
                        If NewPos < 0 Then
                            NewPos = 0
                        ElseIf NewPos > PixelRange Then
                            NewPos = PixelRange
                        Else
                            NewPos = Y - (UpArrowImage.Height + ClickPoint)
                        End If

                        If NewPos <> mvarThumbTop Then
                            mvarThumbTop = NewPos
                            DebugPrint()

                            Dim UnitValue As Single
                            Dim Movement As Single

                            ' This is the inverse of SetThumbTop. Example: thumb top 82 of 164
                            ' pixels with range 0..91 gives 0.5*91 = 45.5, which the conversion to
                            ' Integer rounds to 46.
                            UnitValue = (mvarThumbTop / PixelRange)
                            Movement = Minimum + UnitValue * (RealRange - Minimum)

                            ' Writing the field bypasses the Value setter, so no clamping or
                            ' events happen here; CustomScrollbar_MouseMove raises the events.
                            mvarValue = Movement

                            ' Pumps pending window messages before the repaint is requested.
                            Application.DoEvents()
                            Invalidate()
                        End If
                    End If
                End If
            End If

        End Sub

        ''' <summary>
        ''' Horizontal counterpart of MoveThumbUD; the locals named TrackHeight and ThumbHeight hold
        ''' width values. Example: X 200, 12-pixel arrow, grip 10 give left 178; with pixel range
        ''' 245 and range 0..91 that is 66.1, stored as 66.
        ''' </summary>
        Private Sub MoveThumbLR(ByVal X As Integer)
            Dim RealRange As Integer = GetRealRange()
            Dim TrackHeight As Integer = GetTrackWidth()
            Dim ThumbHeight As Integer = GetThumbWidth()
            Dim ClickPoint As Integer = mvarClickPoint
            Dim PixelRange As Integer = GetPixelRangeWidth()
            Dim NewPos As Integer

            If mvarThumbHeld = True Then
                If RealRange > 0 Then
                    If PixelRange > 0 Then
                        NewPos = X - (LeftArrowImage.Width + ClickPoint)
                        If NewPos < 0 Then
                            NewPos = 0
                        ElseIf NewPos > PixelRange Then
                            NewPos = PixelRange
                        Else
                            NewPos = X - (LeftArrowImage.Width + ClickPoint)
                        End If

                        If NewPos <> mvarThumbLeft Then
                            mvarThumbLeft = NewPos
                            Dim UnitValue As Single
                            Dim Movement As Single

                            UnitValue = (mvarThumbLeft / PixelRange)
                            Movement = Minimum + UnitValue * (RealRange - Minimum)

                            mvarValue = Movement

                            Application.DoEvents()
                            Invalidate()
                        End If
                    End If
                End If
            End If

        End Sub

        ''' <summary>
        ''' Returns at once unless DebugOutput is set; otherwise it assembles the current thumb
        ''' geometry, range and value into one string.
        ''' </summary>
        Private Sub DebugPrint()
            If Not DebugOutput Then Return
            Dim dbg As String = "ThumbHeight = " & GetThumbHeight() & " ThumbTop = " & mvarThumbTop & " GetRealRange = " & GetRealRange() & " GetPixelRange = " & GetPixelRangeHeight()
            dbg &= " Me.height = " & Height & " Thumbheight + pixelrange = " & (GetThumbHeight() + GetPixelRangeHeight()) & " Value= " & Value
            dbg &= " Maximum = " & Maximum & " Minimum = " & Minimum
        End Sub

        ''' <summary>
        ''' While the thumb is held, every mouse move raises ValueChanged and a ThumbTrack Scroll
        ''' with the current Value, even when the move did not change it.
        ''' </summary>
        Private Sub CustomScrollbar_MouseMove(sender As Object, e As MouseEventArgs) Handles Me.MouseMove
            If mvarThumbHeld = True Then
                mvarThumbDragging = True
                If Orientation = Orientation.Vertical Then
                    MoveThumbUD(e.Y)
                Else
                    MoveThumbLR(e.X)
                End If
                RaiseEvent ValueChanged(Me, New EventArgs())
                RaiseEvent Scroll(Me, New System.Windows.Forms.ScrollEventArgs(ScrollEventType.ThumbTrack, Value))

            End If
        End Sub

        ''' <summary>
        ''' Focus loss stops only repeats started by this control; a repeat started with ManualStart
        ''' keeps running.
        ''' </summary>
        Private Sub CustomScrollbar_LostFocus(sender As Object, e As EventArgs) Handles Me.LostFocus
            mvarThumbDragging = False
            If TimerRepeat.Enabled AndAlso Not ParentStartedTimer Then
                TimerRepeat.Stop()
            End If
        End Sub

        ''' <summary>
        ''' Set by StartRepeatTimer and replayed through PerformChange on each tick.
        ''' </summary>
        Dim RepeatAmount As Integer
        Dim RepeatDirection As ArrowDirection
        Dim RepeatType As ScrollEventType

        ''' <summary>
        ''' Example with the down arrow held: one step on press, the next 120 ms later, then one
        ''' every 40 ms until Value stops moving, which stops the timer.
        ''' </summary>
        Private Sub TimerRepeat_Tick(sender As Object, e As EventArgs) Handles TimerRepeat.Tick
            If Not Me.PerformChange(RepeatDirection, RepeatType, RepeatAmount) Then
                TimerRepeat.Stop()
            Else
                TimerRepeat.Interval = SubsequentRepeatInterval
            End If
        End Sub

        Private Sub CustomScrollbar_KeyUp(sender As Object, e As KeyEventArgs) Handles MyBase.KeyUp
            RaiseEvent KeyUp(sender, e)
        End Sub

        ''' <summary>
        ''' Goes through the Value setter, so clamping, thumb repositioning and repaint happen
        ''' there; no ValueChanged or Scroll is raised.
        ''' </summary>
        Private Sub Decrement(Amount As Integer)
            Value -= Amount
            If Value < Minimum Then Value = Minimum
        End Sub

        ''' <summary>
        ''' Also goes through the Value setter, whose upper clamp is GetRealRange().
        ''' </summary>
        Private Sub Increment(Amount As Integer)
            Value += Amount
            If Value > Maximum Then Value = Maximum
        End Sub

        ''' <summary>
        ''' Rescales the current orientation's arrow bitmaps to the button square, then recomputes
        ''' the thumb position from Value so it stays proportional after the size change.
        ''' </summary>
        Private Sub CustomScrollbar_Resize(sender As Object, e As EventArgs) Handles Me.Resize

            If Me.Orientation = Orientation.Vertical Then
                RecalcArtwork(New Size(mvarScrollBarWidth, mvarScrollBarWidth))
            Else
                RecalcArtwork(New Size(mvarScrollBarHeight, mvarScrollBarHeight))
            End If
            If Me.DesignMode Then
                Invalidate()
            End If

            If Me.Orientation = Orientation.Vertical Then
                SetThumbTop()
            Else
                SetThumbLeft()
            End If
            Invalidate()
        End Sub

        ''' <summary>
        ''' Setting Width through this class also sets ScrollbarWidth, so the arrow buttons follow.
        ''' Shadows is not an override: code that sets Width through a Control reference reaches
        ''' only the base property.
        ''' </summary>
        Public Shadows Property Width As Integer
            Get
                Return MyBase.Width
            End Get
            Set(value As Integer)
                MyBase.Width = value
                ScrollbarWidth = value
            End Set
        End Property
        ''' <summary>
        ''' Setting Height through this class also sets ScrollbarHeight; as with Width, a Control
        ''' reference reaches only the base property.
        ''' </summary>
        Public Shadows Property Height As Integer
            Get
                Return MyBase.Height
            End Get
            Set(value As Integer)
                MyBase.Height = value
                ScrollbarHeight = value
            End Set
        End Property

        ''' <summary>
        ''' Rebuilds only the current orientation's arrow pair, and only for a positive square of a
        ''' different size; a zero-size Bitmap would throw. Each old image is disposed before its
        ''' scaled replacement, made from the original resource, is assigned.
        ''' </summary>
        Private Sub RecalcArtwork(Sq As Size)
            If Me.Orientation = Orientation.Vertical Then
                If Sq.Width > 0 Then
                    If UpArrowImage.Size <> Sq Then
                        UpArrowImage.Dispose()
                        UpArrowImage = New Bitmap(My.Resources.uparrow, Sq)
                    End If
                    If DownArrowImage.Size <> Sq Then
                        DownArrowImage.Dispose()
                        DownArrowImage = New Bitmap(My.Resources.downarrow, Sq)
                    End If
                End If
            End If
            If Me.Orientation = Orientation.Horizontal Then
                If Sq.Height > 0 Then
                    If LeftArrowImage.Size <> Sq Then
                        LeftArrowImage.Dispose()
                        LeftArrowImage = New Bitmap(My.Resources.leftarrow, Sq)
                    End If
                    If RightArrowImage.Size <> Sq Then
                        RightArrowImage.Dispose()
                        RightArrowImage = New Bitmap(My.Resources.rightarrow, Sq)
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Matches on KeyValue, the key code without modifiers, so Shift+PageDown also qualifies,
        ''' while KeyData passed on keeps the modifiers.
        ''' </summary>
        Private Sub SJScrollbar_PreviewKeyDown(sender As Object, e As PreviewKeyDownEventArgs) Handles Me.PreviewKeyDown
            Select Case e.KeyValue
                Case Keys.PageUp, Keys.PageDown, Keys.End, Keys.Home, Keys.Up, Keys.Down, Keys.Right, Keys.Left
                    RaiseEvent KeyDownCustom(e.KeyData)
            End Select
        End Sub

        Private Sub SJScrollbar_Load(sender As Object, e As EventArgs) Handles Me.Load

        End Sub

        ''' <summary>
        ''' In the designer, grows the control to its MinimumSize along the scroll axis before
        ''' requesting another repaint.
        ''' </summary>
        Private Sub SJScrollbar_Paint(sender As Object, e As PaintEventArgs) Handles Me.Paint

            If Me.DesignMode Then
                Select Case Orientation
                    Case Orientation.Horizontal
                        If Width < MinimumSize.Width Then Width = MinimumSize.Width
                        Exit Select
                    Case Orientation.Vertical
                        If Height < MinimumSize.Height Then Height = MinimumSize.Height
                        Exit Select
                End Select
                Invalidate()
            End If

        End Sub

        Private Sub SJScrollbar_Invalidated(sender As Object, e As System.Windows.Forms.InvalidateEventArgs) Handles MyClass.Invalidated
        End Sub

    End Class

End Namespace
