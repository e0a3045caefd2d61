' A vertical, bitmap-skinned scrollbar keeps an integer Value and a pixel thumb offset
' (mvarThumbTop) in step. SetThumbTop derives the offset from Value, and MoveThumb derives Value
' back from the offset while the thumb is dragged. A mouse press is hit-tested against the arrows,
' the thumb and the channel. Arrow and channel presses go through PerformChange, which clamps the
' step, raises ValueChanged then Scroll, and lets a WinForms timer repeat it until the step no
' longer moves the value or the button is released. Painting stacks the arrows, the channel, a
' five-slice thumb and finally a translucent tint, and the navigation keys are passed to the
' parent as events.
Imports System.ComponentModel
Imports LibLorbeto
Imports LibLorbeto.cColours.modColours

Namespace CustomControls
<Designer(GetType(ScrollbarControlDesignerV))>
Public Class SJScrollbarV

    ''' <summary>
    ''' DebugPrint builds its text only when this is True.
    ''' </summary>
    Dim DebugOutput As Boolean = False
    ''' <summary>
    ''' Re-raised from the base KeyUp handler with the original sender and arguments.
    ''' </summary>
    Public Event KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
    ''' <summary>
    ''' Raised from PreviewKeyDown for Up, Down, PageUp, PageDown, Home and End, carrying the full
    ''' KeyData, modifiers included; the control does not move its own Value for these keys.
    ''' </summary>
    Public Event KeyDownCustom(Keycode As Keys)
    ''' <summary>
    ''' True when StartRepeatTimer was called with ManualStart True; LostFocus then leaves the
    ''' repeat timer running instead of stopping it.
    ''' </summary>
    Dim ParentStartedTimer As Boolean = False

    ''' <summary>
    ''' Timer intervals in milliseconds: the first repeat comes after 120, every later one after 40.
    ''' </summary>
    Const FirstRepeatInterval = 120
    Const SubsequentRepeatInterval = 40
    ''' <summary>
    ''' Applied after the cap to the track length, so a track shorter than 56 pixels still gets a
    ''' 56-pixel thumb.
    ''' </summary>
    Const MinThumbHeight = 56

    Dim DefaultChannelColor As Color = SystemColors.ControlLight
    ''' <summary>
    ''' Despite its name, this brush is filled last in OnPaint over the whole clip rectangle as a
    ''' translucent tint; SetupBrushTint replaces it whenever the channel colour changes.
    ''' </summary>
    Dim ThumbBrush As New SolidBrush(Color.Empty)


    ''' <summary>
    ''' Only the Vertical branches exist in painting, hit-testing and GetPixelRangeHeight, so any
    ''' other value draws nothing and gives a zero pixel range.
    ''' </summary>
    Private mvarOrientation As System.Windows.Forms.Orientation = Windows.Forms.Orientation.Vertical

    Public Property Orientation() As System.Windows.Forms.Orientation


        Get

            Return mvarOrientation

        End Get

        Set(ByVal Value As System.Windows.Forms.Orientation)

            mvarOrientation = Value

        End Set

    End Property


    Protected mvarChannelColor As Color = Nothing


    ''' <summary>
    ''' The arrow heights bound the track, and the up arrow's width sets the control width in the
    ''' constructor and in AutoSize; the constructor loads all images from resources.
    ''' </summary>
    Protected mvarUpArrowImage As Image = Nothing

    Protected mvarDownArrowImage As Image = Nothing

    Protected mvarThumbArrowImage As Image = Nothing

    Protected mvarThumbTopImage As Image = Nothing
    Protected mvarThumbTopSpanImage As Image = Nothing

    Protected mvarThumbBottomImage As Image = Nothing
    Protected mvarThumbBottomSpanImage As Image = Nothing

    Protected mvarThumbMiddleImageUD As Image = Nothing

    Protected mvarLargeChange As Integer = 10
    Protected mvarSmallChange As Integer = 1
    Protected mvarMinimum As Integer = 0
    Protected mvarMaximum As Integer = 100
    Dim UserMin As Integer = mvarMinimum
    Dim UserMax As Integer = mvarMaximum
    ''' <summary>
    ''' Kept between Minimum and GetRealRange by the Value setter and PerformChange; MoveThumb
    ''' writes it directly from the thumb position while dragging.
    ''' </summary>
    Protected mvarValue As Integer = 0
    ''' <summary>
    ''' Pixel offset from the thumb top to the point where it was pressed, so a drag keeps that same
    ''' spot of the thumb under the cursor.
    ''' </summary>
    Dim mvarClickPoint As Integer


    ''' <summary>
    ''' Thumb top relative to the top of the track; add UpArrowImage.Height to get the client Y
    ''' coordinate.
    ''' </summary>
    Protected mvarThumbTop As Integer = 0
    Protected mvarAutoSize As Boolean = False
    ''' <summary>
    ''' Set by a press inside the thumb and cleared on mouse up; MouseMove drags only while it is
    ''' True.
    ''' </summary>
    Dim mvarThumbDown As Boolean = False
    Dim mvarThumbDragging As Boolean = False
    Public Event Scroll As EventHandler
    Public Event ValueChanged As EventHandler

    WithEvents TimerRepeat As New System.Windows.Forms.Timer
    ''' <summary>
    ''' Step size and direction that every timer tick repeats through PerformChange.
    ''' </summary>
    Dim RepeatAmount As Integer
    Dim RepeatDirection As System.Windows.Forms.ArrowDirection

    ''' <summary>
    ''' The thumb height is LargeChange as a fraction of Maximum, times the track length, capped at
    ''' the track and then raised to at least MinThumbHeight. For example LargeChange 50, Maximum
    ''' 100 and a 240-pixel track give 120, while LargeChange 10 gives 24, which is raised to 56.
    ''' </summary>
    Private Function GetThumbHeight() As Integer

        ' Guards the division below; with Maximum 0 the quotient would be infinite and CInt would
        ' throw.
        If mvarMaximum = 0 Then Return 0

        'Calculate the size of the thumb.

        'Calculate the thumb height in pixels.
        'Proportional to the ratio between the 
        'LargeChange value and the maximum value.
        'Forms a ratio between LargeChange and Maximum.

        'Get the track length in pixels.
        Dim TrackLength As Integer = GetTrackHeight()


        ' The / operator divides in floating point, and CInt rounds the pixel result to the
        ' nearest whole number.
        Dim ThumbHeight As Integer = CInt(LargeChange / mvarMaximum * TrackLength)

        'Keep the thumb smaller than the track.
        If ThumbHeight > TrackLength Then ThumbHeight = TrackLength

        'Bound the thumb height to MinThumbHeight or more.
        If (ThumbHeight < MinThumbHeight) Then ThumbHeight = MinThumbHeight

        Return ThumbHeight


    End Function

    ''' <summary>
    ''' Same effect as setting ChannelColor: stores the colour, rebuilds the tint brush and
    ''' repaints.
    ''' </summary>
    Public Sub SetBarBG(NewBG As Color)

        mvarChannelColor = NewBG
        SetupBrushTint()
        Me.Invalidate()

    End Sub

    ''' <summary>
    ''' Builds the tint from the channel colour with alpha &amp;HB4 (180 of 255), so the tint is
    ''' partly see-through.
    ''' </summary>
    Private Sub SetupBrushTint()

        Dim BArgb As Color = Color.FromArgb(&HB4, mvarChannelColor)
        ' The old brush is disposed before it is replaced, so repeated colour changes do not pile
        ' up GDI brushes.
        ThumbBrush.Dispose()
        ThumbBrush = New SolidBrush(BArgb)

    End Sub

    ''' <summary>
    ''' The skin images must be set before the width and minimum size below, since both read the
    ''' arrow images, and GetThumbHeight needs them for the track length.
    ''' </summary>
    Public Sub New()



        ' Required for Windows Form Designer support
        InitializeComponent()

        'Set control styles.
        SetStyle(ControlStyles.ResizeRedraw, True)
        ' Double buffering with all painting done in WM_PAINT avoids flicker from the layered
        ' fills in OnPaint.
        SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        SetStyle(ControlStyles.DoubleBuffer, True)

        mvarChannelColor = DefaultChannelColor
        SetupBrushTint()


        UpArrowImage = My.Resources.uparrow
        DownArrowImage = My.Resources.downarrow
        ThumbBottomImage = My.Resources.thumbbottom
        ThumbBottomSpanImage = My.Resources.thumbspanbottom
        ThumbTopImage = My.Resources.thumbtop
        ThumbTopSpanImage = My.Resources.thumbspantop
        ThumbMiddleImageUD = My.Resources.thumbmiddle

        Me.Width = UpArrowImage.Width
        ' The minimum height leaves room for both arrows plus the thumb, which is never below 56
        ' pixels here because Maximum is 100.
        MinimumSize = New Size(UpArrowImage.Width, UpArrowImage.Height + DownArrowImage.Height + GetThumbHeight)

        TimerRepeat.Interval = FirstRepeatInterval

    End Sub

    ''' <summary>
    ''' LargeChange sizes the thumb and also lowers the top reachable value through GetRealRange;
    ''' this setter only repaints, so Value and the thumb top are re-derived on the next Value set,
    ''' step or resize.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Always), Browsable(True), DefaultValue(False), Category("Behavior"), Description("LargeChange")>
    Public Property LargeChange() As Integer

        Get

            Return mvarLargeChange

        End Get

        Set(ByVal value As Integer)

            mvarLargeChange = value
            Invalidate()

        End Set

    End Property

    ''' <summary>
    ''' SmallChange is the arrow step, and it also enters GetRealRange.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Always), Browsable(True), DefaultValue(False), Category("Behavior"), Description("SmallChange")>
    Public Property SmallChange() As Integer

        Get

            Return mvarSmallChange

        End Get

        Set(ByVal value As Integer)

            mvarSmallChange = value
            Invalidate()

        End Set

    End Property

    <EditorBrowsable(EditorBrowsableState.Always), Browsable(True), DefaultValue(False), Category("Behavior"), Description("Minimum")>
    Public Property Minimum() As Integer

        Get

            Return mvarMinimum

        End Get

        Set(ByVal value As Integer)

            mvarMinimum = value

            UserMin = value

            Invalidate()

        End Set

    End Property

    <EditorBrowsable(EditorBrowsableState.Always), Browsable(True), DefaultValue(False), Category("Behavior"), Description("Maximum")>
    Public Property Maximum() As Integer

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
    ''' The setter clamps to Minimum and GetRealRange rather than Maximum, and raises no event. With
    ''' Maximum 100, LargeChange 10 and SmallChange 1 the top is 91, so setting 95 stores 91.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Always), Browsable(True), DefaultValue(False), Category("Behavior"), Description("Value")>
    Public Property Value() As Integer

        Get

            Return mvarValue

        End Get

        Set(ByVal value As Integer)

            'Keep within bounds.
            If value < Minimum Then
                value = Minimum
            ElseIf value > GetRealRange() Then
                value = GetRealRange()
            End If

            mvarValue = value

            ' The thumb offset is recomputed from the stored value before the repaint, so the
            ' thumb is drawn in its new place.
            SetThumbTop()

            Invalidate()

        End Set

    End Property

    <EditorBrowsable(EditorBrowsableState.Always), Browsable(True), DefaultValue(False), Category("Skin"), Description("Channel Color")>
    Public Property ChannelColor() As Color

        Get

            Return mvarChannelColor

        End Get

        Set(ByVal value As Color)

            ' Like SetBarBG, this rebuilds the tint brush and repaints.
            mvarChannelColor = value
            SetupBrushTint()
            Me.Invalidate()

        End Set

    End Property

    ''' <summary>
    ''' The image setters neither resize nor repaint; the new image shows on the next paint.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Always), Browsable(True), DefaultValue(False), Category("Skin"), Description("Up Arrow Graphic")>
    Public Property UpArrowImage() As Image

        Get

            Return mvarUpArrowImage

        End Get

        Set(ByVal value As Image)

            mvarUpArrowImage = value

        End Set

    End Property

    <EditorBrowsable(EditorBrowsableState.Always), Browsable(True), DefaultValue(False), Category("Skin"), Description("Up Arrow Graphic")>
    Public Property DownArrowImage() As Image

        Get

            Return mvarDownArrowImage

        End Get

        Set(ByVal value As Image)

            mvarDownArrowImage = value

        End Set

    End Property

    <EditorBrowsable(EditorBrowsableState.Always), Browsable(True), DefaultValue(False), Category("Skin"), Description("Up Arrow Graphic")>
    Public Property ThumbTopImage() As Image

        Get

            Return mvarThumbTopImage

        End Get

        Set(ByVal value As Image)

            mvarThumbTopImage = value

        End Set

    End Property

    <EditorBrowsable(EditorBrowsableState.Always), Browsable(True), DefaultValue(False), Category("Skin"), Description("Up Arrow Graphic")>
    Public Property ThumbTopSpanImage() As Image

        Get

            Return mvarThumbTopSpanImage

        End Get

        Set(ByVal value As Image)

            mvarThumbTopSpanImage = value

        End Set

    End Property

    <EditorBrowsable(EditorBrowsableState.Always), Browsable(True), DefaultValue(False), Category("Skin"), Description("Up Arrow Graphic")>
    Public Property ThumbBottomImage() As Image

        Get

            Return mvarThumbBottomImage

        End Get

        Set(ByVal value As Image)

            mvarThumbBottomImage = value

        End Set

    End Property

    <EditorBrowsable(EditorBrowsableState.Always), Browsable(True), DefaultValue(False), Category("Skin"), Description("Up Arrow Graphic")>
    Public Property ThumbBottomSpanImage() As Image

        Get

            Return mvarThumbBottomSpanImage

        End Get

        Set(ByVal value As Image)

            mvarThumbBottomSpanImage = value

        End Set

    End Property

    ''' <summary>
    ''' The middle slice's width is also the width of the thumb's hit rectangle in
    ''' MouseDownVertical.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Always), Browsable(True), DefaultValue(False), Category("Skin"), Description("Up Arrow Graphic")>
    Public Property ThumbMiddleImageUD() As Image

        Get

            Return mvarThumbMiddleImageUD

        End Get

        Set(ByVal value As Image)

            mvarThumbMiddleImageUD = value

        End Set

    End Property

    ''' <summary>
    ''' Maps Value to a thumb offset: the fraction of the way from Minimum to GetRealRange, times
    ''' the pixel travel (track height minus thumb height), then clamped so the thumb stays inside
    ''' the track.
    ''' </summary>
    Private Sub SetThumbTop()

        'Calculates the proper position for the thumb.

        Dim PixelRange As Integer = GetPixelRangeHeight()
        Dim RealRange As Integer = GetRealRange()

        Dim ThumbPosition As Single
        Dim ThumbPercent As Single

        If RealRange <> Minimum Then
            ' The ratio is taken from Minimum. For example, value 45 of 0..91 over a 144-pixel
            ' travel puts the thumb top at about 71.
            ThumbPercent = CSng(mvarValue - Minimum) / CSng(RealRange - Minimum)
        Else
            ' When the top reachable value equals Minimum there is no range to divide by, so the
            ' thumb sits at the top.
            ThumbPercent = 0.0
        End If

        ThumbPosition = ThumbPercent * PixelRange

        Dim ThumbSize As Integer = GetThumbHeight()
        Dim TrackHeight As Integer = GetTrackHeight()

        'Make sure the thumb doesn't go past the end of the track.
        If ThumbPosition + ThumbSize > TrackHeight Then
            ThumbPosition = TrackHeight - ThumbSize
            ' A thumb taller than the track is pinned at offset 0 rather than pushed above the
            ' track.
            If ThumbPosition < 0 Then ThumbPosition = 0.0
        End If


        mvarThumbTop = CInt(ThumbPosition)

    End Sub

    ''' <summary>
    ''' The top reachable value: Maximum minus LargeChange plus SmallChange. Maximum 100,
    ''' LargeChange 10 and SmallChange 1 give 91.
    ''' </summary>
    Private Function GetRealRange() As Integer

        Return mvarMaximum - (LargeChange - SmallChange)

    End Function

    ''' <summary>
    ''' Track height is the control height minus both arrow heights, plus one; a 300-pixel control
    ''' with 17-pixel arrows gives 267. It returns 0 without an up arrow, and the Catch also returns
    ''' 0 if the down arrow is Nothing.
    ''' </summary>
    Private Function GetTrackHeight() As Integer
        'Find a control's track height.

        'Use the top and bottom arrows.

        If UpArrowImage Is Nothing Then Return 0

        Try

            Return Me.Height - (UpArrowImage.Height + DownArrowImage.Height) + 1

        Catch ex As Exception

            Return 0

        End Try

    End Function

    ''' <summary>
    ''' Distance in pixels the thumb top can travel: track height minus thumb height.
    ''' </summary>
    Private Function GetPixelRangeHeight() As Integer
        'Finds the size in pixels of the trackbar range.

        Dim TrackBarHeight As Integer

        '--- Vertical bar ---

        If Orientation = Windows.Forms.Orientation.Vertical Then

            TrackBarHeight = GetTrackHeight() - GetThumbHeight()

        End If


        Return TrackBarHeight

    End Function


    ''' <summary>
    ''' Layers are painted in order: up arrow, channel with darkened one-pixel edge lines, thumb,
    ''' down arrow, then the tint over everything.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)

        ' Nearest-neighbour sampling keeps the stretched bitmap slices sharp instead of blurred.
        e.Graphics.InterpolationMode = Drawing2D.InterpolationMode.NearestNeighbor

        If Orientation = Windows.Forms.Orientation.Vertical Then

            If UpArrowImage Is Nothing = False Then

                e.Graphics.DrawImage(UpArrowImage, New Rectangle(New Point(0, 0), New Size(Me.Width, UpArrowImage.Height)))

            End If

            ' Darken comes from the imported colour module; both brushes are created and disposed
            ' on each paint.
            Dim ChanBrush As Brush = New SolidBrush(mvarChannelColor)
            Dim LineBrush As Brush = New SolidBrush(Darken(mvarChannelColor, 20))

            ' The edge lines and the channel start just below the up arrow; the thumb and the down
            ' arrow are drawn after them, so they sit on top.
            e.Graphics.FillRectangle(LineBrush, New Rectangle(0, UpArrowImage.Height, 1, Me.Height - DownArrowImage.Height))
            e.Graphics.FillRectangle(LineBrush, New Rectangle(Me.Width - 1, UpArrowImage.Height, 1, Me.Height - DownArrowImage.Height))
            e.Graphics.FillRectangle(ChanBrush, New Rectangle(1, UpArrowImage.Height, Me.Width - 2, Me.Height - (DownArrowImage.Height)))
            ChanBrush.Dispose()
            LineBrush.Dispose()


            DrawThumb(e)

            If DownArrowImage Is Nothing = False Then

                e.Graphics.DrawImage(DownArrowImage, New Rectangle(New Point(0, Me.Height - DownArrowImage.Height), New Size(Me.Width, DownArrowImage.Height)))

            End If

            ' The tint is filled last, so it covers the arrows, channel and thumb alike. It spans
            ' the clip rectangle.
            e.Graphics.FillRectangle(ThumbBrush, e.ClipRectangle)
        End If

    End Sub

    ''' <summary>
    ''' Turning AutoSize on for a vertical bar snaps the width to the up arrow image's width.
    ''' </summary>
    Public Overrides Property AutoSize() As Boolean

        Get

            Return MyBase.AutoSize

        End Get

        Set(ByVal value As Boolean)

            MyBase.AutoSize = value

            If MyBase.AutoSize = True AndAlso Orientation = Windows.Forms.Orientation.Vertical Then

                Me.Width = mvarUpArrowImage.Width

            End If

        End Set

    End Property

    Private Sub DrawThumb(e As System.Windows.Forms.PaintEventArgs)

        '--- Vertical scroll bar ---

        If Orientation = Windows.Forms.Orientation.Vertical Then

            DrawThumbVertical(e)

        End If

    End Sub

    ''' <summary>
    ''' The thumb is stacked from five slices: top cap, top span, middle, bottom span and bottom
    ''' cap. The two spans share the height left over after the caps and the middle. For example a
    ''' 56-pixel thumb with a 20-pixel middle and 8-pixel caps gives ExtraPX of 10.
    ''' </summary>
    Private Sub DrawThumbVertical(e As System.Windows.Forms.PaintEventArgs)

        Dim ExtraPX As Integer = CInt((GetThumbHeight() - ((mvarThumbMiddleImageUD.Height + mvarThumbTopImage.Height + mvarThumbBottomImage.Height))) / 2)
        ' Client Y where the thumb starts: the track begins below the up arrow.
        Dim draw As Integer = mvarThumbTop + UpArrowImage.Height

        e.Graphics.DrawImage(mvarThumbTopImage, 1, draw, Me.Width - 2, mvarThumbTopImage.Height)
        draw += mvarThumbTopImage.Height
        ' Each span is drawn taller (ExtraPX plus the up arrow height) than the ExtraPX the cursor
        ' advances by, so it runs under the next slice, which is painted over it.
        e.Graphics.DrawImage(mvarThumbTopSpanImage, 1, draw, Me.Width - 2, ExtraPX + UpArrowImage.Height)
        draw += ExtraPX
        e.Graphics.DrawImage(mvarThumbMiddleImageUD, 1, draw, Me.Width - 2, mvarThumbMiddleImageUD.Height)
        draw += mvarThumbMiddleImageUD.Height
        e.Graphics.DrawImage(mvarThumbBottomSpanImage, 1, draw, Me.Width - 2, ExtraPX + UpArrowImage.Height)
        draw += ExtraPX
        e.Graphics.DrawImage(mvarThumbBottomImage, 1, draw, Me.Width - 2, mvarThumbBottomImage.Height)

    End Sub

    Private Sub CustomScrollbar_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown

        'Determine whether the mouse was clicked on an arrow, the thumb or the bar.

        If Orientation = Windows.Forms.Orientation.Vertical Then MouseDownVertical()

    End Sub

    ''' <summary>
    ''' Reads the cursor position directly instead of using the event arguments. The thumb test runs
    ''' first and only arms dragging; the arrow and channel tests below run independently of it.
    ''' </summary>
    Private Sub MouseDownVertical()

        Dim mousepos As Point = Me.PointToClient(Windows.Forms.Cursor.Position)

        Dim TrackHeight As Integer = GetTrackHeight()
        Dim ThumbHeight As Integer = GetThumbHeight()
        Dim RealRange As Integer = GetRealRange()

        Dim Thumbtop As Integer = mvarThumbTop + (UpArrowImage.Height)


        ' The thumb's hit width comes from the middle slice image, and its height from
        ' GetThumbHeight.
        Dim rThumb As New Rectangle(New Point(1, Thumbtop), New Size(ThumbMiddleImageUD.Width, ThumbHeight))


        If rThumb.Contains(mousepos) = True Then


            'Clicked on thumb - allow dragging.

            'Remember the point where the thumb was clicked

            mvarClickPoint = mousepos.Y - Thumbtop
            mvarThumbDown = True


        End If


        ' With no usable range, presses on the arrows and channel do nothing.
        If RealRange > 0 Then

            'Check the boxes

            Dim RectUp As New Rectangle(New Point(1, 0), New Size(UpArrowImage.Width, UpArrowImage.Height))
            ' The down box sits right after the track and is sized from the up arrow image.
            Dim rectDown As New Rectangle(New Point(1, UpArrowImage.Height + TrackHeight), New Size(UpArrowImage.Width, UpArrowImage.Height))
            Dim rectBefore1 As New Rectangle(New Point(1, UpArrowImage.Height), New Size(UpArrowImage.Width, mvarThumbTop))
            ' This box's height (rectDown.Top) reaches past the down arrow, so the down arrow must
            ' be tested before it in the chain below.
            Dim rectAfter1 As New Rectangle(New Point(1, Thumbtop + ThumbHeight), New Size(UpArrowImage.Width, rectDown.Top))


            ' The repeat timer starts only if the first step actually moved the value, so holding
            ' at an end starts nothing.
            If RectUp.Contains(mousepos) Then

                'Up arrow.

                If PerformChange(System.Windows.Forms.ArrowDirection.Up, SmallChange) Then StartRepeatTimer(System.Windows.Forms.ArrowDirection.Up, SmallChange)

            ElseIf rectDown.Contains(mousepos) Then

                'Down arrow.

                If PerformChange(System.Windows.Forms.ArrowDirection.Down, SmallChange) Then StartRepeatTimer(System.Windows.Forms.ArrowDirection.Down, SmallChange)


            ElseIf rectBefore1.Contains(mousepos) Then

                'Clicked on the bar before the thumb.

                If PerformChange(System.Windows.Forms.ArrowDirection.Up, LargeChange) Then StartRepeatTimer(System.Windows.Forms.ArrowDirection.Up, LargeChange)

            ElseIf rectAfter1.Contains(mousepos) Then

                ' Clicked on the bar after the thumb.

                If PerformChange(System.Windows.Forms.ArrowDirection.Down, LargeChange) Then StartRepeatTimer(System.Windows.Forms.ArrowDirection.Down, LargeChange)

            End If

        End If

    End Sub

    ''' <summary>
    ''' Mouse-started repeats pass ManualStart False, so losing focus stops them.
    ''' </summary>
    Private Sub StartRepeatTimer(Dir As System.Windows.Forms.ArrowDirection, ScrollAmount As Integer)

        StartRepeatTimer(Dir, ScrollAmount, False)

    End Sub

    ''' <summary>
    ''' Does nothing if the timer is already running, so the first caller's direction and amount
    ''' stay in force. ManualStart True marks a parent-started repeat that survives LostFocus; mouse
    ''' up still stops it.
    ''' </summary>
    Public Sub StartRepeatTimer(Dir As System.Windows.Forms.ArrowDirection, ScrollAmount As Integer, ManualStart As Boolean)


        'Sets up a timer to generate a Change event repeatedly 
        'when the user presses and hold the mouse button down
        'over an arrow.

        If TimerRepeat.Enabled = False Then

            If ManualStart = True Then
                ParentStartedTimer = True
            Else
                ParentStartedTimer = False
            End If

            TimerRepeat.Interval = FirstRepeatInterval

            RepeatAmount = ScrollAmount
            RepeatDirection = Dir

            TimerRepeat.Start()

        End If

    End Sub

    Public Sub StopRepeatTimer()

        If TimerRepeat.Enabled = True Then

            TimerRepeat.Stop()

        End If

    End Sub

    ''' <summary>
    ''' Returns True only when the value moved. In that case it re-places the thumb, raises
    ''' ValueChanged then Scroll, and repaints. For example value 88 stepping Down by 10 with a top
    ''' of 91 becomes 91, and the next step returns False.
    ''' </summary>
    Private Function PerformChange(Dir As System.Windows.Forms.ArrowDirection, ScrollAmount As Integer) As Boolean

        Dim PrevValue As Integer = mvarValue

        If Dir = System.Windows.Forms.ArrowDirection.Up Then
            ' Up clamps at Minimum. Down clamps at GetRealRange.
            If mvarValue - ScrollAmount < Minimum Then
                mvarValue = Minimum
            Else
                mvarValue -= ScrollAmount
            End If
        ElseIf Dir = System.Windows.Forms.ArrowDirection.Down Then
            If mvarValue + ScrollAmount > GetRealRange() Then
                mvarValue = GetRealRange()
            Else
                mvarValue += ScrollAmount
            End If
        End If

        If PrevValue <> mvarValue Then

            SetThumbTop()
            DebugPrint()
            RaiseEvent ValueChanged(Me, New EventArgs)
            RaiseEvent Scroll(Me, New EventArgs)
            Me.Invalidate()
            Return True

        Else

            Return False

        End If

    End Function

    ''' <summary>
    ''' Stops any repeat, whoever started it, and ends the drag.
    ''' </summary>
    Private Sub CustomScrollbar_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp

        mvarThumbDown = False
        mvarThumbDragging = False
        TimerRepeat.Stop()

    End Sub

    ''' <summary>
    ''' Converts the cursor Y into a thumb offset by removing the up arrow height and the press
    ''' offset, clamps it to 0 through PixelRange, and turns the fraction of travel into a value
    ''' between Minimum and GetRealRange.
    ''' </summary>
    Private Sub MoveThumb(y As Integer)

        'A mouse button is down and the position stored there has changed,
        'so we need to update the position stored.
        'Calculate the new thumb position based on where the thumb
        'is being dragged.

        'Set the new top of the thumb relative to the
        ' top of the track.
        Dim RealRange As Integer = GetRealRange()
        Dim TrackHeight As Integer = GetTrackHeight()
        Dim ThumbHeight As Integer = GetThumbHeight()
        Dim ClickPointY As Integer = mvarClickPoint

        Dim PixelRange As Integer = GetPixelRangeHeight()
        ' Dragging needs both a value range and a pixel range; otherwise the thumb stays put.
        If mvarThumbDown = True AndAlso RealRange > 0 AndAlso PixelRange > 0 Then

            Dim NewPos As Integer

            NewPos = y - (UpArrowImage.Height + ClickPointY)

            If NewPos < 0 Then
                NewPos = 0
            ElseIf NewPos > PixelRange Then
                NewPos = PixelRange
            Else
                NewPos = y - (UpArrowImage.Height + ClickPointY)
            End If

            If NewPos <> mvarThumbTop Then

                mvarThumbTop = NewPos

                DebugPrint()

                ' For example, top 72 of a 144-pixel travel with a range of 0..91 gives 45.5. CInt
                ' rounds that half to the even number, 46.
                Dim Pct As Single = CSng(mvarThumbTop) / CSng(PixelRange)
                Dim NewValue As Single = Minimum + Pct * (RealRange - Minimum)

                mvarValue = CInt(NewValue)
                ' DoEvents pumps pending messages, so other input, including further mouse moves,
                ' can be handled before this call returns.
                Application.DoEvents()

                Me.Invalidate()

            End If

        End If

    End Sub

    Private Sub DebugPrint()

        If DebugOutput Then

            Dim DebugString As String = "ThumbHeight = " & GetThumbHeight() & " ThumbTop = " & mvarThumbTop & " GetRealRange = " & GetRealRange() &
                " GetPixelRange = " & GetPixelRangeHeight()

            DebugString &= " Me.height = " & Me.Height & " Thumbheight + pixelrange = " & GetThumbHeight() + GetPixelRangeHeight() & " Value= " & Value
            DebugString &= " Maximum = " & Maximum & " Minimum = " & Minimum

        End If

    End Sub

    ''' <summary>
    ''' While the thumb is held, every move raises ValueChanged and Scroll, even when MoveThumb left
    ''' the value unchanged.
    ''' </summary>
    Private Sub CustomScrollbar_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove

        If mvarThumbDown = True Then

            mvarThumbDragging = True
            MoveThumb(e.Y)

            RaiseEvent ValueChanged(Me, New EventArgs)
            RaiseEvent Scroll(Me, New EventArgs)


        End If

    End Sub

    ''' <summary>
    ''' A repeat started by the parent (ParentStartedTimer) keeps running when focus is lost; a
    ''' mouse-started one is stopped.
    ''' </summary>
    Private Sub CustomScrollbar_LostFocus(sender As Object, e As EventArgs) Handles Me.LostFocus
        mvarThumbDragging = False

        If TimerRepeat.Enabled = True Then
            If Me.ParentStartedTimer = True Then
            Else
                TimerRepeat.Stop()
            End If
        End If

    End Sub

    ''' <summary>
    ''' The first tick comes after 120 ms, and every later one after 40 ms. The repeat ends once a
    ''' step no longer changes the value, which happens at either end of the range.
    ''' </summary>
    Private Sub TimerRepeat_Tick(sender As Object, e As EventArgs) Handles TimerRepeat.Tick

        If PerformChange(RepeatDirection, RepeatAmount) = False Then
            TimerRepeat.Stop()
            Return
        End If

        TimerRepeat.Interval = SubsequentRepeatInterval

    End Sub

    Private Sub CustomScrollbar_Load(sender As Object, e As EventArgs) Handles Me.Load

    End Sub

    Private Sub CustomScrollbar_KeyUp(sender As Object, e As KeyEventArgs) Handles MyBase.KeyUp

        RaiseEvent KeyUp(sender, e)

    End Sub

    ''' <summary>
    ''' Both helpers go through the Value setter, which already clamps to Minimum and GetRealRange
    ''' before the extra bound check runs.
    ''' </summary>
    Private Sub Decrement(Amount As Integer)

        Me.Value -= Amount
        If Me.Value < Me.Minimum Then Me.Value = Me.Minimum

    End Sub

    Private Sub Increment(Amount As Integer)

        Me.Value += Amount
        If Me.Value > Me.Maximum Then Me.Value = Me.Maximum

    End Sub


    ''' <summary>
    ''' The track length depends on the height, so the thumb offset is recomputed from Value on
    ''' every resize.
    ''' </summary>
    Private Sub CustomScrollbar_Resize(sender As Object, e As EventArgs) Handles Me.Resize

        SetThumbTop()
        Me.Invalidate()

    End Sub


    Private Sub SJScrollbarV_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

    End Sub

    ''' <summary>
    ''' Matches on KeyValue, the key code without modifiers, so Shift+Up also matches. Left and
    ''' Right are swallowed, the navigation keys are forwarded through KeyDownCustom, and everything
    ''' else is ignored.
    ''' </summary>
    Private Sub SJScrollbarV_PreviewKeyDown(sender As Object, e As PreviewKeyDownEventArgs) Handles Me.PreviewKeyDown

        Select Case e.KeyValue
            Case Keys.Left, Keys.Right
            Case Keys.Up, Keys.Down, Keys.PageDown, Keys.PageUp, Keys.Home, Keys.End
                RaiseEvent KeyDownCustom(e.KeyData)
            Case Else
                Return
        End Select

    End Sub

    ''' <summary>
    ''' Each wheel event moves one LargeChange whatever the size of Delta; a Delta of 0 counts as
    ''' Down.
    ''' </summary>
    Private Sub SJScrollbarV_MouseWheel(sender As Object, e As MouseEventArgs) Handles Me.MouseWheel
        Try


            ' Rolling the wheel away from the user lowers the value. The change goes through
            ' PerformChange, so it is clamped and raises ValueChanged and Scroll, as a press on
            ' the channel does.
            If e.Delta > 0 Then
                PerformChange(System.Windows.Forms.ArrowDirection.Up, Me.LargeChange)
            Else
                PerformChange(System.Windows.Forms.ArrowDirection.Down, Me.LargeChange)
            End If

        Catch ex As Exception
            ' Exceptions are logged with the current method instead of being passed on to the
            ' caller.
            LibLorbeto.Globals.modGlobals.cLog.AddAction(ex, System.Reflection.MethodBase.GetCurrentMethod())
        End Try


    End Sub
End Class
End Namespace
