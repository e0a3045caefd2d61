' Draws a scrollable multi-column list by hand. Rows held in GridRows are measured into per-column
' widths, rendered off screen, and copied onto the PicDisplay surface, with the ScrollV and
' ScrollH bars choosing the visible part. MeasureColumns fills ColWidths and GridWidthRequired,
' DrawHeader paints HeaderBitmap, DrawBodyInternal paints only the rows from TopRowIndex that fit
' into GridBitmap through DrawRow, and PaintGrid composes both bitmaps with the horizontal shift
' CanvasXLoc. Mouse and keyboard handlers change the Row.Selected flags, the focused index and the
' gesture state in DoingWhat, then call RedrawBody, RedrawNoSort or DrawGrid; the last two measure
' before drawing, while RedrawBody redraws rows with the current widths. Positions rely on each
' row's Index matching its place in GridRows, which RedrawBody restores on every pass, and a
' SuppressUpdate/ResumeUpdate counter pauses scrollbar recalculation during bulk changes.
Imports System.Drawing.Drawing2D
Imports LibLorbeto.Globals.modGlobals
Imports System.ComponentModel

Namespace CustomControls
    Partial Public Class SJList
        Implements IEnumerable(Of clsRow)

        ''' <summary>
        ''' Raised when a Ctrl-click toggles a row, on a plain left release when the focused index
        ''' differs from the last one reported, and after the arrow, Home or End keys move the
        ''' focus.
        ''' </summary>
        Public Event SelectedIndexChanged(sender As Object, e As EventArgs)
        ''' <summary>
        ''' These Shadows events hide the inherited Control events of the same names. The PicDisplay
        ''' handlers raise them, so subscribers hear about drags over the drawing surface rather
        ''' than over the outer control. DragDrop passes Me as sender, while DragEnter and DragOver
        ''' pass PicDisplay.
        ''' </summary>
        Public Shadows Event DragDrop(sender As Object, e As System.Windows.Forms.DragEventArgs)
        Public Shadows Event DragEnter(sender As Object, e As System.Windows.Forms.DragEventArgs)
        Public Shadows Event DragOver(sender As Object, e As System.Windows.Forms.DragEventArgs)
        Public Shadows Event DragLeave(sender As Object, e As System.Windows.Forms.DragEventArgs)

        ''' <summary>
        ''' Pixel height of one text line. RowHeight adds RowPadding to it, so every row position,
        ''' hit test and visible-row count follows this value. The Font setter keeps it in step with
        ''' the assigned font.
        ''' </summary>
        Private FontHeight As Single = MyBase.Font.Height

        ''' <summary>
        ''' Raised from MouseMove just before DoDragDrop starts, with a DataObject that carries this
        ''' control itself.
        ''' </summary>
        Public Event ItemDrag(sender As Object, e As System.Windows.Forms.DragEventArgs)
        Public Shadows Event MouseClick(sender As Object, e As MouseEventArgs)
        Public Shadows Event MouseDoubleclick(sender As Object, e As MouseEventArgs)
        Public Shadows Event Doubleclick(sender As Object, e As EventArgs)
        Public Shadows Event GotFocus(sender As Object, e As EventArgs)
        Public Shadows Event Leave(sender As Object, e As EventArgs)

        ''' <summary>
        ''' Draws and clears the drop-target highlight over PicDisplay while something is dragged
        ''' across the list.
        ''' </summary>
        Private cDragHL As New clsDragHL
        Private DefaultRowPadding As Integer = 0
        ''' <summary>
        ''' Extra pixels added to each row's height; half of it is also used as the vertical text
        ''' offset in DrawRow and DrawHeader.
        ''' </summary>
        Private mvarRowPadding As Integer = DefaultRowPadding
        ''' <summary>
        ''' Built from the base font's name and size only, so any bold or italic style is not
        ''' carried over.
        ''' </summary>
        Private mvarFont As Font = New Font(MyBase.Font.Name, MyBase.Font.Size)

        ''' <summary>
        ''' Public row store read by every drawing, hit-test and selection member. Code that edits
        ''' it directly must then call RedrawBody or DrawGrid to show the change.
        ''' </summary>
        Public GridRows As New clsGridRows
        Private mvarScrollbars As ShowScroll = ShowScroll.Auto
        ''' <summary>
        ''' Current mouse gesture. It is reset to None on each press, advanced by MouseDown and
        ''' MouseMove, and reset again in MouseUp and after a drop.
        ''' </summary>
        Private DoingWhat As MouseTask
        Private ctxHeader As ContextMenuStrip  'objects to hold the context menu
        ''' <summary>
        ''' Sum of every column width plus padding, raised to at least the display width by
        ''' MeasureColumns; both the header and body bitmaps are sized from it.
        ''' </summary>
        Private GridWidthRequired As Integer  'Remember the width needed by grid (for horizontal scroll)
        Public Title As String
        ''' <summary>
        ''' Width reserved for a cell icon. The Font setter sets it to the font height minus 2, so a
        ''' 16 pixel font gives the default of 14.
        ''' </summary>
        Private _ListIconWidth As Integer = 14
        Private mvarFocused As Boolean = False
        ''' <summary>
        ''' Nesting depth of SuppressUpdate calls. While it is not zero, UpdateScrollbarMax and the
        ''' horizontal scroll handler do nothing; RedrawBody zeroes it.
        ''' </summary>
        Private SuppressCount As Integer = 0

        ''' <summary>
        ''' The highlight colours are only read when DrawRow runs, so changes through the public
        ''' properties show on the next redraw. The unfocused pair is used while the control itself
        ''' does not have focus.
        ''' </summary>
        Private mvarHLBG As Color = SystemColors.Highlight
        Private mvarHLFG As Color = SystemColors.HighlightText
        Private mvarHLUnfocusedBG As Color = SystemColors.InactiveCaption
        Private mvarHLUnfocusedFG As Color = SystemColors.InactiveCaptionText
        ''' <summary>
        ''' Colour of the dotted frame that DrawRow draws around the focused row.
        ''' </summary>
        Private mvarFocusFrameColor As Color = SystemColors.GrayText

        ''' <summary>
        ''' Raised by ResizeBody in borderless mode with the height and width needed to show the
        ''' rows under the header.
        ''' </summary>
        Public Event FrameFit(Height As Integer, Width As Integer)
        Private mvarAllowFormMoving As Boolean = False
        ''' <summary>
        ''' Where the left button went down. MouseMove waits until the pointer is more than 3 pixels
        ''' from here on either axis before it starts a drag or a rubber-band selection.
        ''' </summary>
        Private DragFromPoint As Point = Point.Empty
        ''' <summary>
        ''' Set when a press lands on empty space or on a row that is already selected. The next
        ''' plain left release then clears the other selections, so pressing on a selection keeps it
        ''' intact in case a drag follows.
        ''' </summary>
        Private DeselectIfNotDragging As Boolean = False

        Public Event StartFormMove()

        ''' <summary>
        ''' Y at which PaintGrid last placed GridBitmap on the display: 0 without a header,
        ''' otherwise the header height plus 1. RowIndexAt subtracts it when turning a mouse Y into
        ''' a row.
        ''' </summary>
        Private BitmapY As Integer = 0   'track current location of canvas
        ''' <summary>
        ''' Position in GridRows of the focused row, or -1 for none. The setters do not range-check
        ''' it, so readers such as FocusedRow test the bounds first.
        ''' </summary>
        Private mvarFocusedIndex As Integer = -1
        ''' <summary>
        ''' Last focused index reported through SelectedIndexChanged on mouse release, so releasing
        ''' again on the same row raises nothing.
        ''' </summary>
        Private mvarPreviouslyFocused As Integer = -1
        Private DragDropIndex As Integer = -1
        Private DragDropPrevX As Integer = 0
        Private DragDropPrevY As Integer = 0
        ''' <summary>
        ''' Zero or negative. PaintGrid stores the horizontal shift here, and ColIndexAt,
        ''' MouseOnSplitter and GetSplitterLoc start from it so that header hit tests follow the
        ''' scroll.
        ''' </summary>
        Private mvarCanvasXLoc As Integer = 0 'value of the x in the canvas, for scrolling
        Private mvarFullRowSelect As Boolean = True
        ''' <summary>
        ''' Column whose right edge is being dragged during a splitter move, or -1 otherwise.
        ''' </summary>
        Private CurrentSplitter As Integer = -1
        Private mvarAutoColumnWidths As Boolean = True
        ''' <summary>
        ''' Anchor for Shift-click range selection. A plain left release sets it to the row under
        ''' the pointer; a press on empty space resets it to -1, which disables range selection
        ''' until the next plain click.
        ''' </summary>
        Private TempFirstSelected As Integer = -1
        Private mvarAllowMultiSelect As Boolean = False
        Private mvarAllowSelectableRows As Boolean = True
        ''' <summary>
        ''' Index of the row drawn in the first slot of GridBitmap. CalcTopRowIndex derives it from
        ''' ScrollV.Value, and DrawBodyInternal clamps it again before drawing.
        ''' </summary>
        Private TopRowIndex As Integer = 0
        ''' <summary>
        ''' Number of whole rows that fit under the header, as set by CalcVisibleRows.
        ''' </summary>
        Private VisibleRows As Integer = 0
        ''' <summary>
        ''' Placeholder size until ResizeHeader sizes it. HeaderHeight reads this bitmap's height,
        ''' so header geometry is only right after the first DrawHeader.
        ''' </summary>
        Private HeaderBitmap As New Bitmap(50, 50)
        ''' <summary>
        ''' Off-screen canvas holding only the visible rows. ResizeBody gives it the display height
        ''' minus the header, and the width GridWidthRequired.
        ''' </summary>
        Private GridBitmap As New Bitmap(50, 50)
        ''' <summary>
        ''' Horizontal gap given to each column. DrawRow and DrawHeader put half of it before the
        ''' text and half after the column width, while the hit tests and GridWidthRequired add the
        ''' full amount per column.
        ''' </summary>
        Private mvarWidthPadding As Integer = 12
        ''' <summary>
        ''' Turned on by either SetHeader overload. While it is False, the header takes no height
        ''' and is not drawn.
        ''' </summary>
        Private UseHeaderRow As Boolean = False
        Private mvarHeaderRow As New clsRow
        ''' <summary>
        ''' When set, the body and header backgrounds come back as Magenta and text is drawn without
        ''' anti-aliasing. MakeTransparent and MakeOpaque change it.
        ''' </summary>
        Private mvarTransparent As Boolean
        ''' <summary>
        ''' One entry per column, of which only Width is used. MeasureColumns adds and widens
        ''' entries; SetHeader with strings, ClearAll and the Autosize menu empty it.
        ''' </summary>
        Private ColWidths As New List(Of SizeF)
        Private mvarHeaderFGBrush As New SolidBrush(clr_DefaultHeaderFG)
        Private mvarHeaderBGBrush As New SolidBrush(clr_DefaultHeaderBG)
        Private mvarGridFGBrush As New SolidBrush(clr_GridFG)
        Private mvarGridBGBrush As New SolidBrush(clr_GridBG)
        Private mvarBodyFG As Color = SystemColors.WindowText
        Private mvarBodyBG As Color = SystemColors.Window
        Private mvarHeaderBG As Color = SystemColors.Control
        Private mvarHeaderFG As Color = SystemColors.ControlText
        Private BorderLess As Boolean = False
        ''' <summary>
        ''' Sort direction and column are set by SetupSort or by a header click. Sort does nothing
        ''' until SetupSort has turned KeepSorted on.
        ''' </summary>
        Private CurrentSort As SortOrder = SortOrder.None
        Private CurrentSortCol As Integer = 0
        Private KeepSorted As Boolean = False
        Private mvarAllowUserSorting As Boolean = False
        ''' <summary>
        ''' Focused index saved by StoreFocused; RestoreFocused and DrawGrid(True) bring it back.
        ''' </summary>
        Private FocusedRowIndexBackup As Integer = -1
        Private TopRowIndexBackup As Integer

        ''' <summary>
        ''' The gesture states held in DoingWhat. StartedDrag waits for one more move before
        ''' DoDragDrop, InDrag lets DragOver highlight and auto-scroll, Splittermove resizes a
        ''' column, HighlightRect is the rubber band, and Multiselect marks a Shift-click range.
        ''' </summary>
        Private Enum MouseTask
            None = 0
            StartedDrag = 1
            InDrag = 2
            DragSelect = 3
            Splittermove = 4
            HighlightRect = 5
            Multiselect = 6
        End Enum

        Private Enum ScrollDirection
            Up = 1
            Down = 2
            None = 0
        End Enum

        ''' <summary>
        ''' Auto decides each bar separately in SetScrollBarVisibility. Vertical and Horizontal only
        ''' switch their own bar on and leave the other bar as it was.
        ''' </summary>
        Public Enum ShowScroll
            None = 0
            Horizontal = 1
            Vertical = 2
            Both = 3
            Auto = 4
        End Enum

        'Scrollbar selection
        <System.ComponentModel.EditorBrowsableAttribute(ComponentModel.EditorBrowsableState.Always),
         System.ComponentModel.BrowsableAttribute(True),
         System.ComponentModel.DefaultValue(ShowScroll.Auto),
         System.ComponentModel.CategoryAttribute("Behavior"),
         System.ComponentModel.DescriptionAttribute("Scrollbar Visibility"),
         System.ComponentModel.RefreshPropertiesAttribute(System.ComponentModel.RefreshProperties.Repaint)>
        Public Property Scrollbars As ShowScroll
            Get
                ' At run time the new value takes effect at the next SetScrollBarVisibility call,
                ' which ResizeBody, DrawBodyInternal and every Paint make; only the designer view
                ' is repainted straight away.
                Return mvarScrollbars
            End Get
            Set(value As ShowScroll)
                mvarScrollbars = value
                If Me.DesignMode Then
                    RepositionControls()
                    Me.Invalidate()
                End If
            End Set
        End Property

        'Scrollbar vertical width selection
        <System.ComponentModel.EditorBrowsableAttribute(ComponentModel.EditorBrowsableState.Always),
         System.ComponentModel.BrowsableAttribute(True),
         System.ComponentModel.DefaultValue(12),
         System.ComponentModel.CategoryAttribute("Layout"),
         System.ComponentModel.DescriptionAttribute("Scrollbar (Vertical) Width"),
         System.ComponentModel.RefreshPropertiesAttribute(System.ComponentModel.RefreshProperties.Repaint)>
        Public Property ScrollbarWidth As Integer
            Get
                ' Stored on ScrollV itself. The setter also sets the bar's Width and relays out,
                ' because RepositionControls takes the display width from this value.
                Return ScrollV.ScrollbarWidth
            End Get
            Set(value As Integer)
                ScrollV.ScrollbarWidth = value
                ScrollV.Width = value
                RepositionControls()
                If Me.DesignMode Then Me.Invalidate()
            End Set
        End Property

        'Scrollbar horizontal height selection
        <System.ComponentModel.EditorBrowsableAttribute(ComponentModel.EditorBrowsableState.Always),
         System.ComponentModel.BrowsableAttribute(True),
         System.ComponentModel.DefaultValue(12),
         System.ComponentModel.CategoryAttribute("Layout"),
         System.ComponentModel.DescriptionAttribute("Scrollbar (Horizontal) Height"),
         System.ComponentModel.RefreshPropertiesAttribute(System.ComponentModel.RefreshProperties.Repaint)>
        Public Property ScrollbarHeight As Integer
            Get
                ' Stored on ScrollH. The setter resizes the bar and relays out, so PicDisplay
                ' shrinks or grows by the new height.
                Return ScrollH.ScrollbarHeight
            End Get
            Set(value As Integer)
                ScrollH.ScrollbarHeight = value
                ScrollH.Height = value
                RepositionControls()
                If Me.DesignMode Then Me.Invalidate()
            End Set
        End Property

        Public Property IconResource As System.Resources.ResourceManager
            Get
                ' Kept in modLocal rather than on this instance, so the value is not held per
                ' list.
                Return modLocal.IconResource
            End Get
            Set(value As System.Resources.ResourceManager)
                modLocal.IconResource = value
            End Set
        End Property

        Public Property RowPadding As Integer
            Get
                Return mvarRowPadding
            End Get
            Set(NewRowPadding As Integer)
                ' Clamped to the range -1 to 4, so 7 becomes 4 and -3 becomes -1. Nothing is
                ' redrawn here; the next draw picks up the new row height.
                If NewRowPadding < -1 Then
                    mvarRowPadding = -1
                ElseIf NewRowPadding > 4 Then
                    mvarRowPadding = 4
                Else
                    mvarRowPadding = NewRowPadding
                End If
            End Set
        End Property

        Private Property ListIconWidth As Integer
            Get
                Return _ListIconWidth
            End Get
            Set(value As Integer)
                _ListIconWidth = value
            End Set
        End Property

        Public Overrides Property AllowDrop As Boolean
            Get
                Return MyBase.AllowDrop
            End Get
            Set(value As Boolean)
                ' Passed on to PicDisplay as well, because the drag events this control re-raises
                ' come from that surface.
                PicDisplay.AllowDrop = value
                MyBase.AllowDrop = value
            End Set
        End Property

        Public Overloads Property AllowFormMoving() As Boolean
            Get
                ' When set, a left press raises StartFormMove in two cases: on the body of a list
                ' whose rows cannot be selected, and on a header click that neither starts a
                ' resize nor sorts.
                Return mvarAllowFormMoving
            End Get
            Set(Value As Boolean)
                mvarAllowFormMoving = Value
            End Set
        End Property

        ''' <summary>
        ''' Gets the focused index
        ''' </summary>
        Public ReadOnly Property FocusedIndex() As Integer
            Get
                Return mvarFocusedIndex
            End Get
        End Property

        Public Property FocusedRow() As clsRow
            Get
                ' The getter checks bounds. The setter takes the row's own Index as its position,
                ' which is right only while UpdateRowIndices keeps Index in step with GridRows.
                If mvarFocusedIndex >= 0 And mvarFocusedIndex < GridRows.Count Then
                    Return GridRows.ByIndex(mvarFocusedIndex)
                Else
                    Return Nothing
                End If
            End Get
            Set(value As clsRow)
                If value IsNot Nothing Then
                    mvarFocusedIndex = value.Index
                Else
                    mvarFocusedIndex = -1
                End If
            End Set
        End Property

        Public Property FocusedItem() As clsRow
            Get
                ' Same behaviour as FocusedRow, under another name.
                Return FocusedRow
            End Get
            Set(ByVal value As clsRow)
                If value IsNot Nothing Then
                    mvarFocusedIndex = value.Index
                Else
                    mvarFocusedIndex = -1
                End If
            End Set
        End Property

        Public ReadOnly Property Columns As clsRow
            Get
                Return Header
            End Get
        End Property

        Private Property CanvasXLoc As Integer
            Get
                Return mvarCanvasXLoc
            End Get
            Set(value As Integer)
                mvarCanvasXLoc = value
            End Set
        End Property

        ''' <summary>
        ''' Gets/Sets whether to highlight only the focused column, or the full row
        ''' </summary>
        Public Property FullRowSelect As Boolean
            Get
                Return mvarFullRowSelect
            End Get
            Set(value As Boolean)
                mvarFullRowSelect = value
            End Set
        End Property

        Public Property AutoColumnWidths As Boolean
            Get
                Return mvarAutoColumnWidths
            End Get
            Set(Value As Boolean)
                mvarAutoColumnWidths = Value
            End Set
        End Property

        Public Property AllowMultiSelect As Boolean
            Get
                Return mvarAllowMultiSelect
            End Get
            Set(Value As Boolean)
                mvarAllowMultiSelect = Value
            End Set
        End Property

        Public Property AllowSelectableRows() As Boolean
            Get
                Return mvarAllowSelectableRows
            End Get
            Set(Value As Boolean)
                mvarAllowSelectableRows = Value
            End Set
        End Property

        Public Sub SuppressUpdate()
            ' Each call must be paired with a ResumeUpdate; every level is also forwarded to
            ' GridRows' own counter.
            SuppressCount += 1
            GridRows.SuppressUpdate()
        End Sub

        Public Sub ResumeUpdate()
            SuppressCount -= 1
            GridRows.ResumeUpdate()
        End Sub

        Private Sub ClearSuppressCount()
            ' Zeroes both counters at once, whatever the nesting depth. RedrawBody calls it, so a
            ' redraw ends any suppression still open.
            SuppressCount = 0
            GridRows.ClearSuppressCount()
        End Sub

        Private Function Suppressed() As Boolean
            Dim ReturnVal As Boolean
            ' Any non-zero count counts as suppressed, including a negative one.
            Select Case SuppressCount
                Case Is = 0
                    ReturnVal = False
                Case Else
                    ReturnVal = True
            End Select
            Return ReturnVal
        End Function

        ''' <summary>
        ''' Get the value of the color to use for the selected row background when the window has focus
        ''' </summary>
        Private ReadOnly Property SelectedRowBG As Color
            Get
                Return mvarHLBG
            End Get
        End Property

        ''' <summary>
        ''' Gets the color to use for the unfocused row highlight background
        ''' </summary>
        Private ReadOnly Property SelectedRowInactiveBG As Color
            Get
                Return mvarHLUnfocusedBG
            End Get
        End Property

        Private ReadOnly Property SelectedRowFG As Color
            Get
                Return mvarHLFG
            End Get
        End Property

        Private ReadOnly Property SelectedRowInactiveFG As Color
            Get
                Return mvarHLUnfocusedFG
            End Get
        End Property

        ''' <summary>
        ''' Get/Set the value of the color to use for the selected row background
        ''' </summary>
        Public Property HighlightBG As Color
            Get
                Return mvarHLBG
            End Get
            Set(value As Color)
                mvarHLBG = value
            End Set
        End Property

        Public Property HighlightFG As Color
            Get
                Return mvarHLFG
            End Get
            Set(value As Color)
                mvarHLFG = value
            End Set
        End Property

        Public Property ListHeaderBG As Color
            Get
                Return mvarHeaderBG
            End Get
            Set(value As Color)
                mvarHeaderBG = value
                mvarHeaderBGBrush = New SolidBrush(value)
            End Set
        End Property

        Public Property ListHeaderFG As Color
            Get
                Return mvarHeaderFG
            End Get
            Set(value As Color)
                mvarHeaderFG = value
                mvarHeaderFGBrush = New SolidBrush(value)
            End Set
        End Property

        Public Property UnfocusedRowBG As Color
            Get
                Return mvarHLUnfocusedBG
            End Get
            Set(value As Color)
                mvarHLUnfocusedBG = value
            End Set
        End Property

        Public Property UnfocusedRowFG As Color
            Get
                Return mvarHLUnfocusedFG
            End Get
            Set(value As Color)
                mvarHLUnfocusedFG = value
            End Set
        End Property

        Public Property FocusFrameColor As Color
            Get
                Return mvarFocusFrameColor
            End Get
            Set(value As Color)
                mvarFocusFrameColor = value
            End Set
        End Property

        Private Sub ListControl_Load(sender As Object, e As System.EventArgs) Handles Me.Load
            ' Runs once when the control loads. It fixes both bars at 12 pixels, builds the header
            ' context menu with its single Autosize item, and adopts the parent's font, so the
            ' control needs a parent by then.
            ScrollV.Width = 12
            ScrollH.Height = 12
            ctxHeader = New ContextMenuStrip      'create a new context menu
            Dim t1 As New ToolStripMenuItem("Autosize")

            ctxHeader.Items.Add(t1)
            AddHandler t1.Click, AddressOf Autosize_Click
            ' Leaving the Autosize item hides the menu at once.
            AddHandler t1.MouseLeave, AddressOf Autosize_Mouseleave
            ' Goes through this class's Font setter, so FontHeight and ListIconWidth follow the
            ' parent font.
            Me.Font = Me.Parent.Font
            Me.AccessibleRole = AccessibleRole.List
        End Sub

        Public Function TopItem() As clsRow
            ' Returns Nothing when TopRowIndex is outside the rows, for instance on an empty list.
            If TopRowIndex >= 0 And TopRowIndex < GridRows.Count Then
                Return GridRows.Item(TopRowIndex)
            Else
                Return Nothing
            End If
        End Function

        Private Function RowHeight() As Integer
            ' Line height plus padding; for example, a 15 pixel font with padding 2 gives 17.
            ' Every row Y and every hit test is a multiple of this.
            Dim ReturnVal As Integer = FontHeight + RowPadding
            Return ReturnVal
        End Function

        ''' <summary>
        ''' Gets a collection of clsRow objects that are selected in the list
        ''' </summary>
        Public ReadOnly Property SelectedRows() As clsGridRows
            Get
                ' Scans every row and returns a fresh collection on each read, so repeated reads
                ' within one method rebuild it each time.
                Dim ReturnVal As New clsGridRows
                Dim R As clsRow
                For i As Integer = 0 To GridRows.Count - 1
                    R = GridRows.Item(i)
                    If R.Selected = True Then
                        ReturnVal.Add(R)
                    End If
                Next
                Return ReturnVal
            End Get
        End Property

        Public ReadOnly Property SelectedItems As clsGridRows
            Get
                Return SelectedRows
            End Get
        End Property

        Public Function SelectedKeys() As String()
            Try
                ' With nothing selected, the array is declared with an upper bound of -1, which
                ' gives a zero-length array. Any exception returns Nothing instead.
                Dim ReturnVal(SelectedRows.Count - 1) As String
                If SelectedRows.Count >= 1 Then
                    For i As Integer = 0 To SelectedRows.Count - 1
                        ReturnVal(i) = SelectedRows.Item(i).Key
                    Next
                End If
                Return ReturnVal
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        Public Function SelectedTags() As String()
            ' Same as SelectedKeys, but reads each row's Tag and lets exceptions propagate.
            Dim ReturnVal(SelectedRows.Count - 1) As String
            If SelectedRows.Count >= 1 Then
                For i As Integer = 0 To SelectedRows.Count - 1
                    ReturnVal(i) = SelectedRows.Item(i).Tag
                Next
            End If
            Return ReturnVal
        End Function

        Private Property BodyFG As Color
            Get
                Return mvarBodyFG
            End Get
            Set(Value As Color)
                mvarBodyFG = Value   'Assign the assigned FG color to the underlying property
                mvarGridFGBrush = New SolidBrush(mvarBodyFG)
            End Set
        End Property

        Private Property HeaderBGBrush As SolidBrush
            Get
                ' In transparent mode, a new Magenta brush is built on each read instead of
                ' returning the stored one.
                If mvarTransparent Then
                    Return New SolidBrush(Color.Magenta)
                Else
                    Return mvarHeaderBGBrush
                End If
            End Get
            Set(Value As SolidBrush)
                mvarHeaderBGBrush = Value
            End Set
        End Property

        Public Overloads Property Font() As Font
            Get
                ' Replaces the base Font through Overloads; the stored copy keeps only the name
                ' and size.
                Return mvarFont
            End Get
            Set(value As Font)
                mvarFont = New Font(value.Name, value.Size)
                ' Icon width tracks the assigned font, so a font 16 pixels high gives 14. Nothing
                ' is redrawn here.
                ListIconWidth = value.Height - 2
                FontHeight = mvarFont.Height
            End Set
        End Property

        Private Property GridBGBrush As SolidBrush
            Get
                ' Like HeaderBGBrush, this returns a fresh Magenta brush while transparent.
                If mvarTransparent Then
                    Return New SolidBrush(Color.Magenta)
                Else
                    Return mvarGridBGBrush
                End If
            End Get
            Set(Value As SolidBrush)
                mvarGridBGBrush = Value
            End Set
        End Property

        Private Property BodyBG As Color
            Get
                ' Reads as Magenta while transparent, whatever colour is stored. The setter also
                ' rebuilds the grid background brush.
                If mvarTransparent Then
                    Return Color.Magenta
                Else
                    Return mvarBodyBG
                End If
            End Get
            Set(Value As Color)
                mvarBodyBG = Value
                GridBGBrush = New SolidBrush(mvarBodyBG)
            End Set
        End Property

        Public Property AllowUserSorting As Boolean
            Get
                Return mvarAllowUserSorting
            End Get
            Set(value As Boolean)
                mvarAllowUserSorting = value
            End Set
        End Property

        Public Overrides Property BackColor As Color
            Get
                ' The getter returns the stored colour even in transparent mode, while the setter
                ' goes through BodyBG. DrawRow falls back to this value for rows that have no
                ' background of their own.
                Return mvarBodyBG
            End Get
            Set(value As Color)
                BodyBG = value
            End Set
        End Property

        Public Overrides Property ForeColor As Color
            Get
                Return mvarBodyFG
            End Get
            Set(Value As Color)
                BodyFG = Value
            End Set
        End Property

        Public ReadOnly Property Header As clsRow
            Get
                ' The header row object; after SetHeader(clsRow), it is the caller's own instance.
                Return mvarHeaderRow
            End Get
        End Property

        Public ReadOnly Property ColCount As Integer
            Get
                ' Counts header cells only. ColWidths can hold more entries when body rows have
                ' extra cells.
                Return mvarHeaderRow.Cells.Count
            End Get
        End Property

        Default Public Property ColWidth(Index As Integer) As Integer
            Get
                ' Returns 0 for an index past the measured columns.
                If Index < ColWidths.Count Then
                    Return CInt(ColWidths(Index).Width)
                Else
                    Return 0
                End If
            End Get

            Set(ByVal NewVal As Integer)
                If Index >= 0 And Index < ColWidths.Count Then
                    ' SizeF is a structure, so the list hands back a copy; the width is changed on
                    ' that copy and written back. With AutoColumnWidths on, the next
                    ' MeasureColumns may widen it again.
                    Dim Temp As SizeF = ColWidths.Item(Index)
                    Temp.Width = NewVal
                    ColWidths.Item(Index) = Temp
                End If
            End Set
        End Property

        Public Function Count() As Integer
            Return GridRows.Count
        End Function

        Public Sub ChangeWidthPadding(ByVal NewPadding As Integer)
            ' Takes effect on the next measure and draw; nothing is redrawn here.
            mvarWidthPadding = NewPadding
        End Sub

        Public Sub MakeTransparent()
            ' BackColor is assigned before the flag is set, so the stored background becomes
            ' Magenta through the BodyBG setter.
            BackColor = Color.Magenta
            mvarTransparent = True
        End Sub

        Public Sub MakeOpaque(ByVal BGColor As Color)
            ' Stores the given colour as the body background and switches transparent mode off.
            BackColor = BGColor
            mvarTransparent = False
        End Sub

        Public ReadOnly Property Items(Key As String) As clsRow
            Get
                ' Any failure in the lookup, such as an unknown key, returns Nothing.
                Try
                    Return GridRows.Item(Key)
                Catch ex As Exception
                    Return Nothing
                End Try
            End Get
        End Property

        Public ReadOnly Property Items(Index As Integer) As clsRow
            Get
                Try
                    ' Writes the position back into the row's Index if they differ. On failure, a
                    ' new empty row is returned instead of Nothing, so callers cannot test the
                    ' result for Nothing.
                    Dim ReturnVal As clsRow = GridRows.Item(Index)
                    If ReturnVal.Index <> Index Then ReturnVal.Index = Index
                    Return ReturnVal
                Catch ex As Exception
                    Return New clsRow
                End Try
            End Get
        End Property

        Public Sub BeginUpdate()
        End Sub

        Public Sub EndUpdate()
        End Sub

        Public ReadOnly Property Items As clsGridRows
            Get
                Return GridRows
            End Get
        End Property

        Public Sub HideBorder()
            ' Borderless mode makes ResizeBody raise FrameFit. Both scrollbars are switched off,
            ' although RepositionControls still reserves space for them.
            BorderLess = True
            Scrollbars = ShowScroll.None
        End Sub

        Public Sub ShowBorder()
            BorderLess = False
        End Sub

        Public Sub New()
            ' This call is required by the designer.
            InitializeComponent()
            ' Add any initialization here.
        End Sub

        ''' <summary>
        ''' Set the header of the list to a string array
        ''' </summary>
        Public Sub SetHeader(ByVal HeaderRow As String())
            ' Replaces the header cells and empties ColWidths, giving each column a 50 pixel
            ' placeholder. MeasureColumns then widens it in auto mode, or replaces it with the
            ' cell's FixedWidth in fixed mode.
            UseHeaderRow = True
            Try
                'clear out the collection first
                mvarHeaderRow.Cells.Clear()
                ColWidths.Clear()

                Dim TempCell As clsCell
                For Each Item As String In HeaderRow
                    TempCell = New clsCell()
                    TempCell.Text = Item
                    mvarHeaderRow.Cells.Add(TempCell)
                    ColWidths.Add(New SizeF(50, 10))
                Next
            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' Set the header of the list to a clsRow
        ''' </summary>
        Public Sub SetHeader(HeaderRow As clsRow)
            ' Takes the caller's row object itself and leaves ColWidths as they are, so widths
            ' from an earlier header stay until the next measure adjusts them.
            UseHeaderRow = True
            mvarHeaderRow = HeaderRow
        End Sub

        Public Sub RecalcHeader()
            ' Both methods only measure; nothing is drawn until DrawGrid or RedrawBody runs.
            MeasureColumns()
        End Sub

        Public Sub RecalcColumnWidths()
            MeasureColumns()
        End Sub

        ''' <summary>
        ''' Get the header bitmap sized to the maximum width of rows, 
        ''' and the dimensions of the rows to the grid bitmap
        ''' </summary>
        Private Sub MeasureColumns()
            ' Builds ColWidths and GridWidthRequired in three passes: header cells, then every
            ' body row, then the total. In auto mode widths only ever grow, so a column shrinks
            ' only after ColWidths is emptied; in fixed mode the header cells' FixedWidth wins. A
            ' failure in any pass is rethrown to the caller.
            Dim NewSize As SizeF

            'Set new Size for the header
            Dim G As Graphics = Graphics.FromImage(GridBitmap)

            Dim Total As Single
            Dim ColCount As Integer = 0
            Try

                'Measure columns
                If UseHeaderRow = True Then
                    'measure the widths of each item in the header row
                    Dim HeaderCol As clsCell
                    For i As Integer = 0 To Header.Count - 1
                        HeaderCol = Header.Cells.Item(i)
                        NewSize = G.MeasureString(HeaderCol.Text, Font)

                        ' ColCount equals the column number, so a column that has no width entry
                        ' yet is appended.
                        If ColCount >= ColWidths.Count Then
                            ' Fixed mode, or an empty header text, takes the header cell's
                            ' FixedWidth instead of the measured text width.
                            If Not AutoColumnWidths Then
                                NewSize.Width = HeaderCol.FixedWidth
                            Else
                                If HeaderCol.Text.Length = 0 Then
                                    NewSize.Width = HeaderCol.FixedWidth
                                End If
                            End If
                            ColWidths.Add(NewSize)
                        Else
                            ' In auto mode, the header's text width is recorded in FixedWidth and
                            ' the column is only ever widened.
                            If AutoColumnWidths Then
                                HeaderCol.FixedWidth = NewSize.Width   'Save the width incase the column is resized
                                If NewSize.Width > ColWidths(ColCount).Width Then
                                    ColWidths(ColCount) = NewSize 'assign the new width to the width list
                                End If
                            Else
                                ' In fixed mode, a positive FixedWidth overrides the current
                                ' width. A zero FixedWidth is first filled from the measured text,
                                ' and the width stays as it was.
                                If HeaderCol.FixedWidth > 0 Then
                                    NewSize.Width = HeaderCol.FixedWidth
                                    ColWidths(ColCount) = NewSize
                                Else
                                    HeaderCol.FixedWidth = NewSize.Width 'Save the width incase the column is resized
                                End If
                            End If
                        End If
                        ColCount += 1
                    Next
                End If
            Catch ex As Exception
                Throw ex
            End Try
            Try
                'Now do the body size
                'detect a change in row width and update columns accordingly.
                Dim TR As clsRow 'row
                Dim TC As clsCell 'cell
                ' Body pass: each cell of each row is measured against the same column list, so
                ' rows with more cells than the header add columns of their own.
                For i As Integer = 0 To GridRows.Count - 1
                    TR = GridRows.Item(i)
                    ColCount = 0
                    For j As Integer = 0 To TR.Cells.Count - 1
                        TC = TR.Cells.Item(j)
                        If TC IsNot Nothing Then
                            NewSize = G.MeasureString(TC.Text, Font)

                            'Allow room for listview icons
                            If TC.HasIcon Then NewSize.Width += ListIconWidth

                            ' A new column takes the cell's FixedWidth in fixed mode, and the
                            ' measured width otherwise.
                            If ColCount >= ColWidths.Count Then
                                If Not AutoColumnWidths Then
                                    NewSize.Width = TC.FixedWidth
                                End If
                                ColWidths.Add(NewSize)
                            Else
                                If AutoColumnWidths Then
                                    If NewSize.Width > ColWidths(ColCount).Width Then ColWidths(ColCount) = NewSize 'assign the new width to the width list
                                Else 'Use fixed column widths and get the exceptions here
                                    ' With a header present and fixed widths, body cells never
                                    ' change a width. Without a header, each cell's FixedWidth is
                                    ' written in, so the last row's value for a column wins.
                                    If Not UseHeaderRow Then
                                        NewSize.Width = TC.FixedWidth
                                        ColWidths(ColCount) = NewSize
                                    End If
                                End If
                            End If
                        End If
                        ColCount += 1
                    Next
                Next
            Catch ex As Exception
                Throw ex
            End Try
            Try
                'Calculate total width for sanity check
                For i As Integer = 0 To ColWidths.Count - 1
                    ' Example: widths 40 and 60 with padding 12 give 52 + 72 = 124; if PicDisplay
                    ' is 300 wide, the required width becomes 300.
                    Total += ColWidths(i).Width + mvarWidthPadding
                Next
                ' Keeping the total at least the display width means the bitmaps always cover the
                ' visible area.
                If Total < PicDisplay.ClientSize.Width Then Total = PicDisplay.ClientSize.Width
                GridWidthRequired = Total
                G.Dispose()
            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        Public Function AddRowAfter(Row As clsRow, AfterRow As clsRow) As Boolean
            ' Inserts after AfterRow under the row's key, or with an empty key. Unlike Add, it
            ' sets neither Index nor DefaultAlignment; positions are corrected on the next
            ' RedrawBody.
            Try
                If Row.Key.Length > 0 Then
                    GridRows.Add(Row, Row.Key, , AfterRow)
                Else
                    GridRows.Add(Row, "", , AfterRow)
                End If

                UpdateScrollbarMax()
                Return True
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Add a row to the list
        ''' </summary>
        Public Function Add(Text As String) As clsRow
            Dim ReturnVal As clsRow
            Try
                ' Adds an unkeyed single-cell row. The chain runs through Add(Key, Text),
                ' Add(Cell, Key) and AddRow to Add(Row, Alignment).
                ReturnVal = Add("", Text)
                Return ReturnVal
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        Public Function Add(Key As String, Text As String) As clsRow
            ' The text becomes the single cell of a new row under the given key.
            Dim NewCell As New clsCell(Text)
            Dim ReturnVal As clsRow
            Try
                ReturnVal = Add(NewCell, Key)
            Catch ex As Exception
                Throw ex
            End Try
            Return ReturnVal
        End Function

        Public Function Add(Key As String, Text As String, ParamArray AdditionalCols() As String) As clsRow
            ' The first text becomes the first cell through the clsRow constructor, and each extra
            ' string adds one more cell, in order.
            Dim NewRow As New clsRow(Text, Key)
            Try
                For Each Col As String In AdditionalCols
                    NewRow.Cells.Add(New clsCell(Col))
                Next
                ' AddRow either returns True or throws, so this yields the new row or an
                ' exception.
                If AddRow(NewRow) Then
                    Return NewRow
                Else
                    Return Nothing
                End If
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        Public Function Add(Cell As clsCell) As clsRow
            Try
                Return Add(Cell, "")
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        Public Function Add(Cell As clsCell, Key As String) As clsRow
            Dim NewRow As New clsRow(Cell, Key)
            Try
                If AddRow(NewRow) Then
                    Return NewRow
                Else
                    Return Nothing
                End If
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        Public Function AddRow(ByVal Row As clsRow) As Boolean
            Try
                ' Uses CellAlignment.None, so each cell takes its alignment from the header
                ' column, or from the row default, when it is first drawn.
                Return Add(Row, CellAlignment.None)
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Add a row to the list at the end of all rows. Default columns to the header settings otherwise, use the assigned setting.
        ''' </summary>
        Public Function Add(Row As clsRow, Alignment As CellAlignment) As Boolean
            Try
                Row.DefaultAlignment = Alignment
                ' Rows still carrying the default grid background clr_GridBG are switched to the
                ' current body background.
                If Row.BG = clr_GridBG Then Row.BG = BodyBG
                If Row.Key.Length > 0 Then
                    ' A keyed add that the collection refuses, such as a duplicate key, raises
                    ' "Key already present" rather than replacing the existing row.
                    If Not GridRows.Add(Row, Row.Key) Then
                        Throw New Exception("Key already present")
                    End If
                Else
                    If Not GridRows.Add(Row) Then
                        Throw New Exception("Failed to add row to list: " & Row.Cells.Item(0).Text)
                    End If
                End If

                ' Assumes the row was appended at the end, which holds for both Add calls above.
                Row.Index = GridRows.Count - 1

                ' Only the scrollbar range is refreshed, and not while suppressed; callers redraw
                ' when they have finished adding.
                UpdateScrollbarMax()
                Return True
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        Public Function DeleteRow(ByVal R As clsRow) As Boolean
            Try
                ' Any exception turns into False. Rows after the removed one keep their old Index,
                ' and the focused index does not move, until the next RedrawBody renumbers.
                If Me.GridRows.Remove(R) = True Then   'call the remove sub
                    UpdateScrollbarMax()
                    Return True
                Else
                    Return False
                End If
            Catch ex As Exception
                Return False
            End Try
        End Function

        Public Function DeleteRow(ByVal Key As String) As Boolean
            ' An unknown key returns False without touching the list.
            If GridRows.ContainsKey(Key) Then
                Dim R As clsRow = GridRows.ByKey(Key)
                Return DeleteRow(R)
            Else
                Return False
            End If
        End Function

        Public Function DeleteRow(ByVal RowNum As Integer) As Boolean
            ' Only indices inside the list are accepted; any other index returns False.
            If RowNum >= 0 And RowNum < GridRows.Count Then
                Dim R As clsRow = GridRows.Item(RowNum)
                Return DeleteRow(R)
            Else
                Return False
            End If
        End Function

        Public Sub RemoveByKey(Key As String)
            ' Same as DeleteRowByKey, which removes by key and reports nothing back.
            DeleteRowByKey(Key)
        End Sub

        Public Sub DeleteRowByKey(Key As String)
            If GridRows.Contains(Key) Then
                GridRows.Remove(Key)
                UpdateScrollbarMax()
            End If
        End Sub

        Private Sub UpdateScrollbarMax()
            ' The vertical range is the row count minus (visible rows minus LargeChange), plus 1,
            ' floored at 0. Example: 100 rows, 20 visible and a LargeChange of 10 give 100 - 10 +
            ' 1 = 91. Skipped while SuppressCount is not zero.
            If Not Suppressed() Then
                Try
                    Dim t As Integer = GridRows.Count - (VisibleRows - ScrollV.LargeChange) + 1
                    If t <= 0 Then t = 0
                    ScrollV.Maximum = t
                    ScrollV.Invalidate()
                Catch ex As Exception
                    'catch sometimes occurs when clicking just to the right of the scrollbar, either when resizing a column down, or on mouse down
                End Try
            End If
        End Sub

        Public Sub ClearAll(Optional WithRedraw As Boolean = False)
            ' Empties the rows, header cells and widths, and resets focus, its backup and the
            ' horizontal shift. UseHeaderRow stays on, so the header band is still reserved.
            GridRows.Clear()
            Header.Cells.Clear()
            ColWidths.Clear()
            mvarFocusedIndex = -1
            FocusedRowIndexBackup = -1
            CanvasXLoc = 0
            If WithRedraw Then
                DrawGrid()
            Else
                UpdateScrollbarMax()
            End If
        End Sub

        Public Sub ClearRows(Optional WithRedraw As Boolean = False)
            ' Keeps the header and the measured widths, so in auto mode columns stay at least as
            ' wide as before. Focus and the last reported focus are reset.
            GridRows.Clear()
            mvarFocusedIndex = -1
            mvarPreviouslyFocused = -1
            CanvasXLoc = 0
            If WithRedraw Then
                DrawGrid()
            Else
                UpdateScrollbarMax()
            End If
        End Sub

        ''' <summary>
        ''' Resize header bitmap
        ''' </summary>
        Private Sub ResizeHeader()
            ' The width is at least the display width. Any failure, such as a zero size rejected
            ' by the Bitmap constructor, leaves a 50 by 50 bitmap.
            Try
                'Get info needed for resize
                Dim ReqH As Integer = GetRequiredHeaderHeight()
                Dim ReqW As Integer = GridWidthRequired

                If ReqW < PicDisplay.ClientSize.Width Then
                    ReqW = PicDisplay.ClientSize.Width
                End If
                HeaderBitmap = New Bitmap(ReqW, ReqH)
            Catch ex As Exception
                HeaderBitmap = New Bitmap(50, 50)
            End Try
        End Sub

        ''' <summary>
        ''' Resize the grid bitmap, this is done when the size of the control changes, 
        ''' or when the rows change and AutocolWidths is set to True
        ''' </summary>
        Private Sub ResizeBody()
            ' Sizes GridBitmap to the body area and GridWidthRequired, refreshes VisibleRows and
            ' the scrollbars, and then raises FrameFit in borderless mode. Every error is
            ' swallowed.
            Try
                Dim ReqH As Integer = GetRequiredBodyHeight()
                Dim ReqW As Integer = GridWidthRequired

                VisibleRows = CalcVisibleRows()

                Try
                    ' The Bitmap constructor rejects zero or negative sizes, so a tiny or hidden
                    ' control gets a 1 by 1 bitmap.
                    If ReqH < 1 Or ReqW < 1 Then
                        GridBitmap = New Bitmap(1, 1)
                    Else
                        GridBitmap = New Bitmap(ReqW, ReqH)
                    End If
                Catch ex As Exception
                    GridBitmap = New Bitmap(50, 50)
                End Try

                'Now check to see if scrollbar visibility needs to change.
                SetScrollBarVisibility()

                If BorderLess Then   'Then adjust the size of the control so it fits, leaving no row uncovered.
                    ' Example: a 19 pixel header, 17 pixel rows and a bitmap only 10 high give
                    ' FrameFit(36, width), enough for one row under the header.
                    If GridBitmap.Height < RowHeight() Then
                        RaiseEvent FrameFit(HeaderHeight() + RowHeight(), GridBitmap.Width)
                    Else
                        RaiseEvent FrameFit(HeaderHeight() + GridBitmap.Height, GridBitmap.Width)
                    End If
                End If
            Catch ex As Exception

            End Try
        End Sub

        Private Sub SetScrollBarVisibility()
            Try
                ' Only Auto looks at the content; the other settings are fixed choices.
                Select Case Scrollbars
                    Case ShowScroll.Both
                        ScrollH.Visible = True
                        ScrollV.Visible = True
                    Case ShowScroll.None
                        ScrollH.Visible = False
                        ScrollV.Visible = False
                    Case ShowScroll.Vertical
                        ScrollV.Visible = True
                    Case ShowScroll.Horizontal
                        ScrollH.Visible = True
                    Case ShowScroll.Auto
                        ' The horizontal bar appears when the body bitmap is wider than the
                        ' display.
                        If GridBitmap.Width > PicDisplay.ClientSize.Width Then
                            ScrollH.Visible = True
                        Else
                            ScrollH.Visible = False
                        End If

                        ' The vertical bar hides only when strictly more rows fit than exist, so
                        ' 20 visible slots with 20 rows still show it.
                        If VisibleRows > GridRows.Count Then
                            ScrollV.Visible = False
                        Else
                            ScrollV.Visible = True
                        End If
                End Select

                If Me.DesignMode Then Me.Invalidate()
            Catch ex As Exception

            End Try
        End Sub

        Private Function CalcVisibleRows() As Integer
            ' Counts whole rows only. A 200 pixel display with a 19 pixel header and 17 pixel rows
            ' gives 181 \ 17 = 10. Any exception, such as a zero row height, gives 1.
            Dim AvailHeight As Integer = PicDisplay.ClientSize.Height
            Dim ReturnVal As Integer
            If UseHeaderRow Then AvailHeight -= HeaderHeight()
            Try
                ReturnVal = AvailHeight \ RowHeight()
            Catch ex As Exception
                ReturnVal = 1
            End Try
            Return ReturnVal
        End Function

        ''' <summary>
        ''' Draws only the rows in view into GridBitmap. It resizes if needed, counts visible rows,
        ''' sets the scrollbars, derives TopRowIndex from ScrollV.Value and refreshes its range,
        ''' then paints row by row. PaintGrid must follow to show the result.
        ''' </summary>
        Private Sub DrawBodyInternal()
            If GridRows.Count = 0 Then
                ' With no rows, the focus is reset.
                mvarFocusedIndex = -1
                SelectedItems.Clear()
            End If

            'Check to see if resize is needed before drawing, resize if needed
            If BodyResizeRequired() Then
                ResizeBody()
            End If

            VisibleRows = CalcVisibleRows()

            SetScrollBarVisibility()

            CalcTopRowIndex(ScrollV.Value)

            UpdateScrollbarMax()

            Try
                'Draw everything to the bitmap canvas, in preparation to draw the viewport
                Dim G As Graphics = Graphics.FromImage(GridBitmap)
                'Fill in the background color prior to drawing the rows
                G.Clear(BodyBG)

                ' An empty list leaves the freshly cleared bitmap.
                If Count() = 0 Then
                    G.Dispose()
                    Return
                End If

                PicDisplay.SuspendLayout()

                ' When every row fits, the top goes to 0 and only the existing rows are drawn;
                ' otherwise the top is pulled back so the last page is full. Example: with 50 rows
                ' and 10 visible, a top of 45 becomes 40, drawing rows 40 to 49.
                Dim LastDrawn As Integer = VisibleRows
                If LastDrawn >= GridRows.Count Then
                    LastDrawn = GridRows.Count
                    TopRowIndex = 0
                ElseIf TopRowIndex + LastDrawn >= GridRows.Count Then
                    TopRowIndex = GridRows.Count - LastDrawn
                End If
                ' Slot i holds row TopRowIndex + i. A failure in one row is ignored, so the other
                ' rows still draw.
                For i As Integer = 0 To LastDrawn - 1
                    Try
                        DrawRow(G, i, GridRows.Item(i + TopRowIndex))
                    Catch ex As Exception

                    End Try
                Next

                G.Dispose()
                PicDisplay.ResumeLayout()

            Catch ex As Exception
                cLog.AddAction(ex, System.Reflection.MethodBase.GetCurrentMethod())
                PicDisplay.ResumeLayout()
            End Try
        End Sub

        ''' <summary>
        ''' Follows the parent's font when its size or name differs. Only those two are compared,
        ''' matching what the Font setter keeps.
        ''' </summary>
        Private Sub GetFontIfNeeded()
            Try
                'Forcing a refresh of the font to the parent font if it's changed on the parent
                If Me.Parent IsNot Nothing Then

                    If Me.Parent.Font.Size <> Font.Size Then
                        Font = Me.Parent.Font
                    ElseIf Me.Parent.Font.Name <> Font.Name Then
                        Font = Me.Parent.Font
                    End If
                End If
            Catch ex As Exception
                cLog.AddAction(ex, System.Reflection.MethodBase.GetCurrentMethod())
            End Try
        End Sub

        ''' <summary>
        ''' Get the client height minus the header if any
        ''' </summary>
        Private Function GetRequiredBodyHeight() As Integer
            ' Display height minus the header height, which is the area the body bitmap must
            ' cover.
            Dim UseH As Integer = PicDisplay.ClientSize.Height
            If UseHeaderRow Then
                UseH -= HeaderHeight()
            End If
            Return UseH
        End Function

        ''' <summary>
        ''' Ctrl-click path: optionally clears other selections, focuses the row without selecting
        ''' it, flips its selection, reports the change and redraws. An out-of-range index does
        ''' nothing.
        ''' </summary>
        Private Sub ToggleRowAndFocus(RowIndex As Integer, WithDeselect As Boolean)
            If RowIndex >= 0 And RowIndex < GridRows.Count Then
                Try
                    If WithDeselect Then DeselectAll()
                    FocusRow(GridRows.ByIndex(RowIndex), False)
                    ToggleRow(RowIndex)
                    RaiseEvent SelectedIndexChanged(Me, New EventArgs)
                    RedrawBody()
                Catch ex As Exception
                    cLog.AddAction(ex, System.Reflection.MethodBase.GetCurrentMethod())
                End Try
            End If
        End Sub

        Public Function GetItemAt(Y As Integer) As clsRow
            ' Uses only Y; the overload with X passes 0 and ignores X as well.
            Return GetItemAt(0, Y)
        End Function

        Public Function GetItemAt(X As Integer, Y As Integer) As clsRow
            ' A point outside the rows comes back as Nothing.
            Dim rowIndex As Integer = RowIndexAt(Y)
            rowIndex = IsValidRow(rowIndex)
            If rowIndex >= 0 Then
                Return GridRows.Item(rowIndex)
            End If
            Return Nothing
        End Function

        Public Function RowIndexAt(Y As Integer, Optional ValidOnly As Boolean = False) As Integer
            ' Turns a display Y into a row index. Example: header 19, rows 17, BitmapY 20,
            ' TopRowIndex 5 and Y 60 give (60 - 19 - 8.5 - 2) / 17 = 1.79, which rounds to 2; the
            ' offset (20 - 19) / 17 rounds to 0, so the result is row 7. Without ValidOnly, the
            ' result can be negative or past the last row.
            Dim ReturnRow As Integer = (Y - HeaderHeight() - RowHeight() / 2 - 2) / RowHeight()
            Dim BitmapOffset As Integer = (BitmapY - HeaderHeight()) / RowHeight()
            Dim Temp As Integer = ReturnRow - BitmapOffset + TopRowIndex
            ' ValidOnly clamps into the list instead of rejecting, so a point below the last row
            ' maps to the last row.
            If ValidOnly Then Temp = RestrictToValid(Temp)
            Return Temp
        End Function

        Public Function RowIndexAt_ValidOnly(Y As Integer) As Integer
            Return RowIndexAt(Y, True)
        End Function

        ''' <summary>
        ''' Selects the row under the point without touching others or redrawing, and returns -1
        ''' when no row is there.
        ''' </summary>
        Private Function SelectRowAt(Location As Point) As Integer
            Dim RowIndex As Integer = RowIndexAt(Location.Y)
            RowIndex = IsValidRow(RowIndex)
            If RowIndex >= 0 Then
                GridRows.Item(RowIndex).Selected = True
            End If
            Return RowIndex
        End Function

        ''' <summary>
        ''' Flips the row under the point; ToggleRow ignores -1.
        ''' </summary>
        Private Function ToggleRowAt(Location As Point) As Integer
            Dim RowIndex As Integer = RowIndexAt(Location.Y)
            RowIndex = IsValidRow(RowIndex)
            ToggleRow(RowIndex)
            Return RowIndex
        End Function

        Private Sub ToggleRow(RowIndex As Integer)
            ' Only negative indices are rejected, so callers pass indices already checked against
            ' the row count.
            If RowIndex >= 0 Then
                GridRows.Item(RowIndex).Selected = Not GridRows.Item(RowIndex).Selected
            End If
        End Sub

        ''' <summary>
        ''' Composes the display. It clears PicDisplay's background image, copies GridBitmap below
        ''' the header with the horizontal shift, draws the header on top at the same shift, and
        ''' refreshes the surface and both bars.
        ''' </summary>
        Private Sub PaintGrid()
            Try
                CreateBackgroundIfNeeded()

                Dim G As Graphics = Graphics.FromImage(PicDisplay.BackgroundImage)
                G.Clear(BodyBG)

                Dim TopY As Integer = 0
                If UseHeaderRow Then
                    TopY = HeaderHeight() + 1
                End If

                Dim XPos As Integer
                Dim RealScrollJump As Single
                Dim TempMax As Integer
                Dim Percent As Integer

                ' determine which portion of the bitmap canvas to draw on the display canvas
                '( determine how much to scroll the display canvas)

                ' only scroll if the grid bitmap is wider than the display
                If GridBitmap.Width > PicDisplay.ClientSize.Width Then
                    ' Example: a bitmap 800 wide on a 500 pixel display gives a TempMax of 300. A
                    ' ScrollH.Value of 50 out of a RealMax of 100 gives Percent 50, a jump of 150
                    ' and an XPos of -150. Percent is a whole number, so the shift moves in steps
                    ' of 1 percent of TempMax.
                    TempMax = GridBitmap.Width - PicDisplay.ClientSize.Width
                    ' A value of 1 is the leftmost position.
                    If ScrollH.Value = 1 Then
                        XPos = 0
                    Else
                        Percent = ScrollH.Value / ScrollH.RealMax * 100
                        RealScrollJump = TempMax / 100 * Percent
                        XPos = -RealScrollJump
                    End If
                Else
                    XPos = 0
                    ' The reset is wrapped in SuppressUpdate so that ScrollH_ValueChanged does not
                    ' call PaintGrid again from inside PaintGrid.
                    SuppressUpdate()
                    ScrollH.Value = 1
                    ResumeUpdate()
                End If

                CanvasXLoc = XPos        'save the value so we can use by the mouse down handler

                G.DrawImage(GridBitmap, CanvasXLoc, TopY)    'size, then draw
                ' RowIndexAt reads this value to turn a mouse Y into a row.
                BitmapY = TopY 'save the value of the Y location 
                ' Drawn after the body at the same horizontal shift, so the header covers the top
                ' edge and stays aligned with the columns.
                If UseHeaderRow Then
                    G.DrawImage(HeaderBitmap, XPos, 0)    'size, then draw
                End If

                G.Dispose()

                ' Refresh repaints at once instead of waiting for the next paint message.
                PicDisplay.Refresh()
                ScrollV.Refresh()
                ScrollH.Refresh()
            Catch ex As Exception
                cLog.AddAction(ex, System.Reflection.MethodBase.GetCurrentMethod())
            End Try
        End Sub

        ''' <summary>
        ''' Paints one row into slot ListIndex of the canvas: first the background, then each cell's
        ''' optional icon, text and fade marks at positions taken from ColWidths, then the right
        ''' padding and the focus frame. It also stores the row's bounds, and any error is logged.
        ''' </summary>
        Private Sub DrawRow(G As Graphics, ListIndex As Integer, Row As clsRow)
            Try
                Dim Text As String = ""
                Dim List As New LibLorbeto.clsCollection(Of Bitmap)
                ' One icon bitmap is reused for all cells and redrawn only when a cell's icon name
                ' differs from the previous one.
                Dim RowIcon As New Bitmap(RowHeight() - 2, RowHeight() - 1)
                Dim IconName As String = ""
                Dim CellFont As Font = Me.Font
                Dim RowFont As Font = Me.Font

                'Text smoothing type
                If mvarTransparent Then
                    'Aliasing off
                    G.TextRenderingHint = Drawing.Text.TextRenderingHint.SingleBitPerPixelGridFit
                Else
                    'Aliasing on
                    G.TextRenderingHint = Drawing.Text.TextRenderingHint.ClearTypeGridFit
                End If

                G.SmoothingMode = SmoothingMode.AntiAlias

                Dim XLoc As Integer = 0    'X start of the row
                ' ListIndex is the view slot, not the row's index: slot 3 with 17 pixel rows
                ' starts at Y 51.
                Dim YLoc As Integer = RowHeight() * ListIndex      'Y start of the row
                Dim Col As Integer = 0     'Current column # in the list
                Dim RowBG As Color = Row.BG
                Dim RowFG As Color = Row.FG
                ' Colours fall back to the control's own colours when the row has none. Selection
                ' then overrides them with the active or inactive highlight pair, depending on
                ' whether the control has focus.
                If RowBG = Color.Empty Then RowBG = BackColor
                If RowFG = Color.Empty Then RowFG = ForeColor

                If Row.Selected Then
                    If Me.Focused Then
                        RowBG = SelectedRowBG
                        RowFG = SelectedRowFG
                    Else
                        RowBG = SelectedRowInactiveBG
                        RowFG = SelectedRowInactiveFG
                    End If
                Else
                    If RowBG = Color.Empty Then RowBG = BodyBG
                    If RowFG = Color.Empty Then RowFG = BodyFG
                End If

                Dim BGBrush As New SolidBrush(RowBG)
                Dim FGBrush As New SolidBrush(RowFG)
                Dim BGBrushFull As New SolidBrush(RowBG)
                ' Three translucent copies of the background, at alpha 100, 170 and 230, paint the
                ' fade marks where text overruns a fixed-width column.
                Dim CellBrush_T1 As New SolidBrush(Color.FromArgb(100, RowBG))
                Dim CellBrush_T2 As New SolidBrush(Color.FromArgb(170, RowBG))
                Dim CellBrush_T3 As New SolidBrush(Color.FromArgb(230, RowBG))
                Dim CellBrush_1 As SolidBrush = CellBrush_T1
                Dim CellBrush_2 As SolidBrush = CellBrush_T2
                Dim CellBrush_3 As SolidBrush = CellBrush_T3
                Dim CellForeBrush As SolidBrush = FGBrush   'default to the selected row text color

                Dim BorderPen As New Pen(FocusFrameColor, 1)

                BorderPen.DashStyle = Drawing2D.DashStyle.Dot

                ' Starts one pixel above the slot and spans the full bitmap width. It is saved in
                ' Row.Bounds, which DragOver reads to place the drop highlight.
                Dim RowBorders As New Rectangle(0, YLoc - 1, GridBitmap.Width - 1, RowHeight())

                'Do any background fill in and do it before writing the text

                G.FillRectangle(BGBrush, RowBorders)    'fill in the color the start of the BG
                Row.Bounds = RowBorders     'Store the boundaries of the row for later use

                'Fill in backgrounds prior to drawing text
                Dim TextWidth As Integer = 0
                Dim IconWidth As Integer = 0
                Dim CurrentColWidth As Integer

                If Row.RowFont IsNot Nothing Then
                    RowFont = Row.RowFont
                Else
                    RowFont = Me.Font
                End If

                Dim CellPainter As clsCell
                For c As Integer = 0 To Row.Cells.Count - 1
                    CellPainter = Row.Cells.Item(c)
                    If CellPainter IsNot Nothing Then
                        'Determine icon width so text margin can be modified
                        IconWidth = 0

                        'Take the alignment from the header if the cell has none
                        If CellPainter.Alignment = CellAlignment.None Then
                            ' The resolved alignment is written back into the cell, so it is
                            ' looked up only once per cell.
                            If UseHeaderRow And Header.Cells.Count > Col Then
                                CellPainter.Alignment = Header.Cells.Item(Col).Alignment
                            Else
                                CellPainter.Alignment = Row.DefaultAlignment
                            End If
                        End If

                        Text = CellPainter.Text
                        ' Text is flattened to one line: line breaks become spaces and tabs become
                        ' three spaces.
                        Text = cText.CRLFToSpaces(Text)
                        Text = Text.Replace(vbTab, "   ")  'Do this again in case it was set directly
                        'add a margin to the left side
                        XLoc += CInt(mvarWidthPadding / 2)

                        ' A cell whose icon image is missing is logged and drawn without icon
                        ' space.
                        If CellPainter.HasIcon Then     'add some left padding if there is an icon
                            If CellPainter.Icon IsNot Nothing Then
                                If CellPainter.IconName <> IconName Then
                                    Dim IconGraphics As Graphics = Graphics.FromImage(RowIcon)
                                    IconGraphics.DrawImage(CellPainter.Icon, 0, CInt(RowPadding / 2), RowIcon.Width, RowIcon.Height)
                                    IconGraphics.Dispose()
                                    IconName = CellPainter.IconName
                                End If
                                ' The text moves right by the icon width plus 2.
                                IconWidth = RowIcon.Width + 2
                            Else
                                cLog.Add("icon " & CellPainter.IconName & " is not in the resource file.")
                            End If
                        End If

                        If CellPainter.Font IsNot Nothing Then
                            CellFont = CellPainter.Font
                        Else
                            CellFont = RowFont
                        End If

                        ' The width compared with the column includes the icon.
                        TextWidth = (G.MeasureString(Text, CellFont).Width) + IconWidth

                        If Col < ColWidths.Count Then
                            ' Cells beyond the measured columns are not drawn. For the text
                            ' colour, a selected row on a selectable list uses the row brush;
                            ' otherwise the cell's own FG wins when it is set.
                            CurrentColWidth = ColWidths(Col).Width

                            'Select the foreground color to use for the text in the cell. 
                            'If the row is selected, use the row color.
                            'Otherwise assign the cell color if one exists.
                            If AllowSelectableRows And Row.Selected Then
                                'The row is highlighted
                                CellForeBrush = FGBrush
                            ElseIf CellPainter.FG = Color.Empty Then
                                CellForeBrush = FGBrush
                            Else
                                CellForeBrush = New SolidBrush(CellPainter.FG)
                            End If

                            ' A cell background fills just that cell, unless the list is
                            ' transparent, and also tints the cell's fade marks. Without one, the
                            ' row brush repaints from the cell's left margin to the right edge.
                            If CellPainter.BG <> Color.Empty Then
                                CellBrush_1 = New SolidBrush(Color.FromArgb(100, CellPainter.BG))
                                CellBrush_2 = New SolidBrush(Color.FromArgb(170, CellPainter.BG))
                                CellBrush_3 = New SolidBrush(Color.FromArgb(230, CellPainter.BG))
                                If mvarTransparent = False Then
                                    BGBrushFull = New SolidBrush(CellPainter.BG)
                                    'Fill in background before filling in row text
                                    G.FillRectangle(BGBrushFull, XLoc, YLoc, CurrentColWidth, RowHeight() - 1)
                                End If
                            Else
                                G.FillRectangle(BGBrush, XLoc - (mvarWidthPadding \ 2), YLoc, GridBitmap.Width - (XLoc + mvarWidthPadding \ 2), RowHeight() - 1)
                                CellBrush_1 = CellBrush_T1
                                CellBrush_2 = CellBrush_T2
                                CellBrush_3 = CellBrush_T3
                            End If

                            Dim TextXOffset As Integer
                            'Calculate offset based on column widths and text width
                            If TextWidth < CurrentColWidth Then
                                TextXOffset = GetOffset(Col, TextWidth, CellPainter.Alignment)
                            Else
                                TextXOffset = 0
                            End If

                            If CellPainter.HasIcon Then
                                G.DrawImage(RowIcon, XLoc + TextXOffset + 1, YLoc)
                            End If
                            ' The text is lowered by half the row padding.
                            G.DrawString(Text, CellFont, CellForeBrush, XLoc + TextXOffset + IconWidth, YLoc + (RowPadding / 2))

                            'If the text is wider than a fixed width column, draw fading marks
                            'to show where the cell overlaps the next column.
                            If Not AutoColumnWidths AndAlso TextWidth > CurrentColWidth Then
                                ' Example: XLoc 6, width 80 and padding 12 put the three 3 pixel
                                ' strips at 89, 92 and 95, ending at 98, where the next column's
                                ' text begins.
                                G.FillRectangle(CellBrush_1, XLoc + CurrentColWidth + mvarWidthPadding - 3 * 3, YLoc, 3, RowHeight() - 1)
                                G.FillRectangle(CellBrush_2, XLoc + CurrentColWidth + mvarWidthPadding - 3 * 2, YLoc, 3, RowHeight() - 1)
                                G.FillRectangle(CellBrush_3, XLoc + CurrentColWidth + mvarWidthPadding - 3 * 1, YLoc, 3, RowHeight() - 1)
                            End If
                        End If
                        'Add Column padding
                        XLoc += (CurrentColWidth + (mvarWidthPadding / 2))
                    End If
                    Col += 1
                Next

                ' Repaints from the end of the last column to the right edge with the row
                ' background.
                If Not mvarTransparent Then 'Add padding to right side
                    G.FillRectangle(BGBrush, XLoc - (mvarWidthPadding \ 2), YLoc, GridBitmap.Width - (XLoc + (mvarWidthPadding \ 2)), RowHeight() - 1)
                End If

                ' Draw border around current row if allowselectablerows is True.
                If AllowSelectableRows Then
                    ' The slot plus TopRowIndex gives the position in GridRows, which is compared
                    ' with the focused index. The dotted frame spans the whole row, or only the
                    ' first column when FullRowSelect is off.
                    If ListIndex + TopRowIndex = mvarFocusedIndex Then
                        If FullRowSelect Then
                            G.DrawRectangle(BorderPen, 0, YLoc, GridBitmap.Width - 1, RowHeight() - 1)
                        Else
                            Try
                                G.DrawRectangle(BorderPen, 0, YLoc, ColWidths(0).Width, RowHeight() - 1)
                            Catch ex As Exception
                                cLog.AddAction(ex, System.Reflection.MethodBase.GetCurrentMethod())
                            End Try
                        End If
                    End If
                End If
            Catch ex As Exception
                cLog.AddAction(ex, System.Reflection.MethodBase.GetCurrentMethod())
            End Try
        End Sub

        ''' <summary>
        ''' Get the height needed for the header, if any
        ''' </summary>
        Private Function GetRequiredHeaderHeight() As Integer
            ' Example: 17 pixel rows give a 19 pixel header; the result is 0 without a header.
            Dim UseH As Integer = 0
            If UseHeaderRow Then
                UseH += RowHeight() + 2
            End If
            Return UseH
        End Function

        Public Sub SelectRow(RowIndex As Integer)
            Try
                ' Does nothing when rows are not selectable, and never redraws.
                If Not AllowSelectableRows Then Exit Sub
                If RowIndex >= 0 And RowIndex < GridRows.Count Then
                    GridRows.Item(RowIndex).Selected = True
                End If
            Catch ex As Exception
                cLog.AddAction(ex, System.Reflection.MethodBase.GetCurrentMethod())
            End Try
        End Sub

        Public Sub FocusRowByKey(Key As String, Optional WithSelect As Boolean = True)
            Try
                ' Lookup failures are logged rather than thrown.
                Dim R As clsRow = GridRows.ByKey(Key)
                FocusRow(R, WithSelect)
            Catch ex As Exception
                cLog.AddAction(ex, System.Reflection.MethodBase.GetCurrentMethod())
            End Try
        End Sub

        Public Sub FocusRowByID(ID As Integer, Optional WithSelect As Boolean = True)
            Try
                ' Lookup failures by ID are logged the same way.
                Dim R As clsRow = GridRows.ByID(ID)
                FocusRow(R, WithSelect)
            Catch ex As Exception
                cLog.AddAction(ex, System.Reflection.MethodBase.GetCurrentMethod())
            End Try
        End Sub

        Public Sub FocusRow(R As clsRow, Optional WithSelect As Boolean = True)
            ' Takes the row's own Index as its position. With WithSelect, the row is added to the
            ' selection without clearing others. A Nothing row throws here.
            mvarFocusedIndex = R.Index
            If WithSelect Then
                Try
                    R.Selected = True
                Catch ex As Exception
                    cLog.AddAction(ex, System.Reflection.MethodBase.GetCurrentMethod())
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Added as a marker, where you may want to avoid resorting on a row change for the moment.
        ''' </summary>
        Public Sub DrawGrid(RestoreFocused As Boolean)
            ' Puts the saved focus back before redrawing without sorting.
            If RestoreFocused Then
                mvarFocusedIndex = FocusedRowIndexBackup
            End If
            RedrawNoSort()
        End Sub

        ''' <summary>
        ''' Added as a marker, where you want to redraw the grid after possibly triggering the sort again
        ''' </summary>
        Public Sub DrawGrid()
            'Sort if needed
            If GridRows.NeedsSort Then Sort()
            ' Sort runs only when GridRows has been flagged, and even then only if SetupSort has
            ' enabled KeepSorted.
            RedrawNoSort()
        End Sub

        Private Sub RedrawNoSort()
            ' Measuring must come first, because the header and body bitmaps are sized from
            ' GridWidthRequired.
            MeasureColumns()

            'Draw the header if there is one
            If UseHeaderRow Then DrawHeader()

            RedrawBody()
        End Sub

        Private Function HeaderResizeRequired() As Boolean
            Dim ReturnVal As Boolean
            ' The header needs a new bitmap when its height no longer matches a row plus 2, or
            ' when its width differs from the required grid width.
            If HeaderBitmap Is Nothing Then
                ReturnVal = True
            ElseIf HeaderBitmap.Height <> GetRequiredHeaderHeight() Then
                ReturnVal = True
            ElseIf HeaderBitmap.Width <> GridWidthRequired Then
                ReturnVal = True
            Else
                ReturnVal = False
            End If
            Return ReturnVal
        End Function

        Private Function BodyResizeRequired() As Boolean
            Dim ReturnVal As Boolean
            ' The body bitmap is replaced when its height or width no longer matches the current
            ' display and grid width.
            If GridBitmap Is Nothing Then
                ReturnVal = True
            ElseIf GridBitmap.Height <> GetRequiredBodyHeight() Then
                ReturnVal = True
            ElseIf GridBitmap.Width <> GridWidthRequired Then
                ReturnVal = True
            Else
                ReturnVal = False
            End If
            Return ReturnVal
        End Function

        ''' <summary>
        ''' Paints the header bitmap: the background first, then, for each header cell, its text at
        ''' the column's offset and a gray plus light-gray separator at the column's right edge.
        ''' </summary>
        Private Sub DrawHeader()
            GetFontIfNeeded()
            If HeaderResizeRequired() Then
                ResizeHeader()
            End If

            Try
                'Set new Size for the header
                Dim G As Graphics = Graphics.FromImage(HeaderBitmap)
                Dim HLGB As New Pen(Color.Gray, 1)
                Dim HLW As New Pen(Color.LightGray, 1)
                Dim CellFont As Font = Me.Font
                Dim HeaderFont As Font = Me.Font

                ' A header row font overrides the control font, and a cell font overrides both.
                If Header.RowFont IsNot Nothing Then HeaderFont = Header.RowFont

                'Text smoothing type
                If mvarTransparent Then
                    G.TextRenderingHint = Drawing.Text.TextRenderingHint.SingleBitPerPixelGridFit
                Else
                    G.TextRenderingHint = Drawing.Text.TextRenderingHint.AntiAliasGridFit
                End If

                G.SmoothingMode = SmoothingMode.HighQuality
                'fill background first
                G.Clear(ListHeaderBG)

                'Measure columns
                Dim Text As String
                Dim XLoc = 0.0F
                Dim YLoc = 1.0F
                Dim XOffset As Integer
                Dim Col As Integer = 0
                Dim CellPainter As clsCell

                For i As Integer = Header.Cells.FirstIndex To Header.Cells.LastIndex
                    CellPainter = Header.Cells.Item(i)

                    If CellPainter.Font IsNot Nothing Then
                        CellFont = CellPainter.Font
                    Else
                        CellFont = HeaderFont
                    End If

                    If CellPainter.Alignment = CellAlignment.None Then CellPainter.Alignment = Header.DefaultAlignment

                    Text = CellPainter.Text
                    ' The background is refilled from the current X to the right edge before each
                    ' cell, so the last fill covers everything past the columns.
                    G.FillRectangle(HeaderBGBrush, XLoc, YLoc, HeaderBitmap.Width - XLoc, HeaderHeight)

                    XOffset = GetOffset(Col, G.MeasureString(Text, CellFont).Width, CellPainter.Alignment)
                    XLoc += (mvarWidthPadding / 2)
                    G.DrawString(Text, CellFont, mvarHeaderFGBrush, XLoc + XOffset, YLoc + (RowPadding / 2))
                    ' Advances by the width plus half the padding. Together with the half before
                    ' the text, each column again takes its width plus the full padding, matching
                    ' DrawRow.
                    XLoc += (ColWidths(Col).Width + (mvarWidthPadding / 2))
                    G.DrawLine(HLGB, XLoc, YLoc, XLoc, YLoc + RowHeight())
                    G.DrawLine(HLW, XLoc + 1, YLoc, XLoc + 1, YLoc + RowHeight())
                    Col += 1
                Next

                G.FillRectangle(HeaderBGBrush, XLoc, YLoc, HeaderBitmap.Width - XLoc, HeaderHeight)

                G.Dispose()
            Catch ex As Exception
                cLog.AddAction(ex, System.Reflection.MethodBase.GetCurrentMethod())
            End Try
        End Sub

        ''' <summary>
        ''' Returns the pixel offset of the text within column Col. It is 0 for left or unset
        ''' alignment; otherwise it is the free space (right) or half of it (centre), never below 2.
        ''' Example: a 100 pixel column with 40 pixel text gives 60 right-aligned and 30 centred; 99
        ''' pixel text gives 1, which is raised to 2.
        ''' </summary>
        Private Function GetOffset(Col As Integer, TextWidth As Integer, Align As CellAlignment) As Integer
            Dim ReturnVal As Integer

            'Determine the offset for the column given the alignment. Left is default and does not need to be calculated.
            If Align = CellAlignment.Left Or Align = CellAlignment.None Then
                ReturnVal = 0
            ElseIf Align = CellAlignment.Right Then
                Dim TempWidth As Integer = ColWidths(Col).Width - TextWidth
                If TempWidth < 2 Then
                    ReturnVal = 2
                Else
                    ReturnVal = TempWidth
                End If
            Else
                Dim TempWidth As Integer = (ColWidths(Col).Width - TextWidth) / 2
                If TempWidth < 2 Then
                    ReturnVal = 2
                Else
                    ReturnVal = TempWidth
                End If
            End If
            Return ReturnVal
        End Function

        Private Sub ClearBGandHG()
            ' Clears both bitmaps to their background colours without touching the display.
            Try
                Dim G As Graphics = Graphics.FromImage(HeaderBitmap)
                G.Clear(ListHeaderBG)
                G.Dispose()

                G = Graphics.FromImage(GridBitmap)
                G.Clear(BodyBG)
                G.Dispose()
            Catch ex As Exception
                cLog.AddAction(ex, System.Reflection.MethodBase.GetCurrentMethod())
            End Try
        End Sub

        Private Sub CreateBackgroundIfNeeded()
            ' Keeps PicDisplay's background image exactly the client size. A zero-sized client, or
            ' any error, gets a 50 by 50 image.
            Try
                Dim MustResize As Boolean = False
                If PicDisplay.BackgroundImage Is Nothing Then
                    MustResize = True
                ElseIf PicDisplay.BackgroundImage.Width <> PicDisplay.ClientSize.Width Then
                    MustResize = True
                ElseIf PicDisplay.BackgroundImage.Height <> PicDisplay.ClientSize.Height Then
                    MustResize = True
                End If

                If MustResize = True Then
                    'the image must be resized
                    If PicDisplay.ClientSize.Width < 1 Or PicDisplay.ClientSize.Height < 1 Then
                        PicDisplay.BackgroundImage = New Bitmap(50, 50)
                    Else
                        PicDisplay.BackgroundImage = New Bitmap(PicDisplay.ClientSize.Width, PicDisplay.ClientSize.Height)
                    End If
                End If
            Catch ex As Exception
                PicDisplay.BackgroundImage = New Bitmap(50, 50)
                cLog.AddAction(ex, System.Reflection.MethodBase.GetCurrentMethod())
            End Try
        End Sub

        ''' <summary>
        ''' Specify the column and order to sort when triggered
        ''' </summary>
        Public Sub SetupSort(ColNum As Integer, Order As System.Windows.Forms.SortOrder)
            ' Only records the request. The rows are reordered by the next Sort, which DrawGrid
            ' calls when NeedsSort is set.
            CurrentSortCol = ColNum
            CurrentSort = Order
            KeepSorted = True

            GridRows.NeedsSort = True
        End Sub

        ''' <summary>
        ''' Copies the rows to an array, sorts it with clsRowComparer, refills GridRows through
        ''' AddRow in the new order, and then renumbers. A comparer failure is logged, and the rows
        ''' go back in their current order.
        ''' </summary>
        Private Sub SortRowsOnColumn(ColNum As Integer, Order As System.Windows.Forms.SortOrder)
            Dim R(GridRows.Count - 1) As clsRow
            For i As Integer = 0 To GridRows.Count - 1
                R(i) = GridRows.Item(i)
            Next

            Dim Comparer As New clsRowComparer
            Comparer.SortOrder = Order
            Comparer.SortCol = ColNum
            Try
                Array.Sort(R, Comparer)
            Catch ex As Exception
                cLog.AddAction(ex, System.Reflection.MethodBase.GetCurrentMethod())
            End Try
            mvarPreviouslyFocused = -1 'force it to select the first row, as the list is back at the top
            mvarFocusedIndex = -1
            ' Refilling through AddRow resets each row's DefaultAlignment to None and re-applies
            ' the background rule. Only GridRows is suppressed, so the scrollbar range is still
            ' refreshed for each row.
            GridRows.Clear()
            GridRows.SuppressUpdate()
            For Each Row As clsRow In R
                AddRow(Row)
            Next
            ' Zeroes the row collection's counter outright rather than undoing one level.
            GridRows.ClearSuppressCount()
            GridRows.RenumberRows()
        End Sub

        Public Sub Sort()
            ' Runs only after SetupSort. The column check looks only at the first row's cell
            ' count.
            If KeepSorted Then
                If GridRows.Count > 0 Then
                    If GridRows.Item(0).Cells.Count >= CurrentSortCol Then
                        SortRowsOnColumn(CurrentSortCol, CurrentSort)
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Works in the header only. It finds the column under the pointer, then walks the column
        ''' edges from the left up to it and returns the first edge within 3 pixels. Example: with
        ''' shift 0, widths 50 and 80 and padding 12, the edges are at 62 and 154, and both X 60 and
        ''' X 64 return splitter 0.
        ''' </summary>
        Private Function MouseOnSplitter(MouseLoc As Point) As Integer
            'Check to see if we are in the header region
            If MouseLoc.Y > HeaderHeight() Then Return -1

            Dim ReturnVal As Integer = -1
            Dim ColNum = ColIndexAt(MouseLoc.X)
            If ColNum >= 0 Then
                Dim CurrentLoc As Integer = CanvasXLoc
                For i As Integer = 0 To ColNum
                    'Allow a bit of space on the left of the splitter based on the column padding
                    CurrentLoc += ColWidths(i).Width + mvarWidthPadding
                    If MouseLoc.X >= CurrentLoc - 3 And MouseLoc.X <= CurrentLoc + 3 Then
                        ReturnVal = i
                        Exit For
                    End If
                Next
            End If
            Return ReturnVal
        End Function

        ''' <summary>
        ''' Return the location in pixels of the indicated splitter
        ''' </summary>
        Private Function GetSplitterLoc(SplitterNumber As Integer) As Integer
            ' Right edge of column SplitterNumber on the display, including its padding and the
            ' horizontal shift.
            Dim ReturnVal As Integer = CanvasXLoc
            For i As Integer = 0 To SplitterNumber
                'Allow a bit of space on the left of the splitter
                ReturnVal += ColWidths(i).Width + mvarWidthPadding
            Next
            Return ReturnVal
        End Function

#Region "Array operators"
        Public Function GetEnumerator() As IEnumerator(Of clsRow) Implements IEnumerable(Of clsRow).GetEnumerator
            ' Enumerating the list enumerates GridRows.
            Return CType(GridRows.GetEnumerator(), IEnumerator(Of clsRow))
        End Function

        Private Function GetOtherEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GridRows.GetEnumerator
        End Function
#End Region

        Private Sub ScrollV_ValueChanged(sender As Object, e As EventArgs) Handles ScrollV.ValueChanged
            ' Every change of the scroll value recomputes the top row and redraws the body.
            CalcTopRowIndex(ScrollV.Value)
            RedrawBody()
        End Sub

        Private Sub CalcTopRowIndex(ScrollValue As Integer)
            ' With fewer rows than slots, the top stays at 0; otherwise the scroll value is used
            ' and pulled back near the end. Example: with 50 rows and 10 visible, a value of 45
            ' gives 41, which DrawBodyInternal then lowers to 40.
            If GridRows.Count < VisibleRows Then
                TopRowIndex = 0
            Else
                TopRowIndex = ScrollValue
                If TopRowIndex + VisibleRows >= GridRows.Count Then
                    TopRowIndex = GridRows.Count - VisibleRows + 1
                End If
                If TopRowIndex < 0 Then
                    TopRowIndex = 0
                End If
            End If
        End Sub

        Private Function HeaderHeight() As Integer
            Dim ReturnVal As Integer
            ' Uses the header bitmap's real height, so it matches GetRequiredHeaderHeight only
            ' after ResizeHeader has run.
            If UseHeaderRow Then
                ReturnVal = HeaderBitmap.Height
            Else
                ReturnVal = 0
            End If
            Return ReturnVal
        End Function

        Private Sub ListControl_Resize(sender As Object, e As System.EventArgs) Handles Me.Resize
            ' Relays out, resizes the display's background image, and runs a full DrawGrid, which
            ' can sort.
            RepositionControls()

            CreateBackgroundIfNeeded()

            DrawGrid()
        End Sub

        Private Sub RepositionControls()
            ' The bars always keep their space, even when hidden: a 300 by 200 panel with 12 pixel
            ' bars gives a 288 by 188 display.
            ScrollV.Top = 0
            ScrollV.Left = PanelMain.Width - ScrollbarWidth

            ScrollV.Height = PanelMain.Height - ScrollbarHeight

            ScrollH.Left = 0
            ScrollH.Top = PanelMain.Height - ScrollbarHeight
            ScrollH.Width = PanelMain.Width - ScrollbarWidth

            PicDisplay.Location = New Point(0, 0)
            PicDisplay.Size = New Size(PanelMain.Width - ScrollbarWidth, PanelMain.Height - ScrollbarHeight)
        End Sub

        ''' <summary>
        ''' Returns the first column whose right edge, padding included, is at or to the right of X,
        ''' or -1 past the last column. Example: with shift 0, widths 50 and 80 and padding 12, X
        ''' 100 gives column 1.
        ''' </summary>
        Private Function ColIndexAt(MouseX As Integer) As Integer
            Dim ReturnVal As Integer
            Dim Col = 0
            Dim CurrentLoc = CanvasXLoc
            For Each i As SizeF In ColWidths
                CurrentLoc += CInt(i.Width + mvarWidthPadding)
                If MouseX <= CurrentLoc Then
                    ReturnVal = Col
                    Return ReturnVal
                End If
                Col += 1
            Next
            Return -1
        End Function

        Public ReadOnly Property FirstIndex As Integer
            Get
                Return GridRows.FirstIndex
            End Get
        End Property

        Public ReadOnly Property LastIndex As Integer
            Get
                Return GridRows.LastIndex
            End Get
        End Property

        Public ReadOnly Property RowCount As Integer
            Get
                Return GridRows.Count
            End Get
        End Property

        Public ReadOnly Property Row(RowIndex As Integer) As clsRow
            Get
                ' Passes the index straight to GridRows without a range check.
                Return GridRows.Item(RowIndex)
            End Get
        End Property

        Public Sub DeselectAllAndDefocus(Optional WithRedraw As Boolean = False)
            ' Clears the focus first, then every selection, with an optional redraw.
            mvarFocusedIndex = -1
            DeselectAll(WithRedraw)
        End Sub

        Public Sub DeselectAll(Optional WithRedraw As Boolean = False)
            For i As Integer = 0 To GridRows.Count - 1
                GridRows.Item(i).Selected = False
            Next
            If WithRedraw Then RedrawBody()

        End Sub

        Private Sub ListControl_Invalidated(sender As Object, e As System.Windows.Forms.InvalidateEventArgs) Handles Me.Invalidated
            ' Passes the invalidated area to each child unchanged, so they repaint together.
            PicDisplay.Invalidate(e.InvalidRect)
            ScrollV.Invalidate(e.InvalidRect)
            ScrollH.Invalidate(e.InvalidRect)
        End Sub

#Region "Keyboard Actions"

        ''' <summary>
        ''' With no focused row, nothing moves. Otherwise the focus goes down by HowMuch, stopping
        ''' at the last row, and the view scrolls to it. The selection is left to the caller.
        ''' </summary>
        Private Sub IncrementFocused(HowMuch As Integer)
            Try
                If NoRows() Then
                    FocusedItem = Nothing
                End If
                If NoFocus() Then
                    Exit Sub
                End If

                Dim Temp As Integer = FocusedRow.Index + HowMuch
                If Temp >= 0 Then
                    If Temp >= GridRows.Count Then Temp = GridRows.Count - 1
                    FocusedItem = GridRows.ByIndex(Temp)
                    EnsureFocusedVisible()
                End If
            Catch ex As Exception
                cLog.AddAction(ex, System.Reflection.MethodBase.GetCurrentMethod())
            End Try
        End Sub

        Private Function NoRows() As Boolean
            If GridRows.Count = 0 Then
                Return True
            Else
                Return False
            End If
        End Function

        Private Function NoFocus() As Boolean
            If FocusedRow Is Nothing Then
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Moves up by HowMuch, stopping at row 0. Unlike IncrementFocused, errors are not caught
        ''' here.
        ''' </summary>
        Private Sub DecrementFocused(HowMuch As Integer)
            If NoRows() Then
                FocusedItem = Nothing
            End If
            If NoFocus() Then
                Exit Sub
            End If

            Dim Temp As Integer = FocusedRow.Index - HowMuch
            If Temp < 0 Then Temp = 0
            FocusedItem = GridRows.ByIndex(Temp)
            EnsureFocusedVisible()
        End Sub

        Private Sub EnsureFocusedVisible()
            EnsureVisible(FocusedIndex)
        End Sub

        ''' <summary>
        ''' Make sure the row identified by the key is visible in the viewport
        ''' </summary>
        Public Sub EnsureVisibleByKey(ByVal Key As String)
            ' EnsureVisible ignores any index outside the list.
            EnsureVisible(GridRows.IndexOfKey(Key))
        End Sub

        Public Sub EnsureVisibleByRow(ByVal Row As clsRow)
            If Row IsNot Nothing Then
                Try
                    Dim RowIndex As Integer = GridRows.IndexOfItem(Row)
                    EnsureVisible(RowIndex)
                Catch ex As Exception
                    cLog.AddAction(ex, System.Reflection.MethodBase.GetCurrentMethod())
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Make sure the visible topindex is far enough down to 
        ''' show the indicated row, but otherwise don't change anything
        ''' </summary>
        Public Sub EnsureVisible(ByVal RowIndex As Integer)
            ' Only moves ScrollV.Value; its ValueChanged handler does the redraw. A row counts as
            ' visible from TopRowIndex up to TopRowIndex + VisibleRows - 2. Example: with top 10,
            ' 10 visible and row 25, the jump is 25 - 10 - 10 = 5 and the new top is 16, showing
            ' rows 16 to 25. The new top is capped at the row count minus the visible rows.
            Try
                ' When everything fits, the view goes to the top.
                If VisibleRows >= GridRows.Count Then
                    ScrollV.Value = ScrollV.Minimum
                    Exit Sub
                End If

                If RowIndex < 0 Or RowIndex >= GridRows.Count Then
                    Exit Sub
                End If

                'return if already visible
                If RowIndex >= TopRowIndex And RowIndex < TopRowIndex + VisibleRows - 1 Then
                    Exit Sub
                End If

                If RowIndex < TopRowIndex Then
                    ScrollV.Value = RowIndex
                ElseIf RowIndex = GridRows.Count Then
                    ScrollV.Value = ScrollV.Maximum
                ElseIf RowIndex >= TopRowIndex + VisibleRows - 1 Then
                    Dim Jump As Integer = RowIndex - TopRowIndex - VisibleRows
                    Dim NewTop As Integer = TopRowIndex + Jump + 1
                    If NewTop > GridRows.Count - VisibleRows Then NewTop = GridRows.Count - VisibleRows
                    ScrollV.Value = NewTop
                End If
            Catch ex As Exception
                cLog.AddAction(ex, System.Reflection.MethodBase.GetCurrentMethod())
            End Try
        End Sub

        Private Function IndexFromKey(Key As String) As Integer
            ' Returns -1 for an unknown key.
            Dim ReturnVal As Integer = -1
            If GridRows.ContainsKey(Key) Then
                Return GridRows.ByKey(Key).Index
            End If
            Return ReturnVal
        End Function

#End Region

        ''' <summary>
        ''' CalcTopRowIndex still clamps, so near the end of the list the row may land below the top
        ''' slot.
        ''' </summary>
        Public Sub MakeTop(RowIndex As Integer)
            ' The body is drawn from the scrollbar's value, so the scrollbar moves with the top.
            ScrollV.Value = RowIndex
            CalcTopRowIndex(RowIndex)
            RedrawBody()
        End Sub

        ''' <summary>
        ''' Redraw after changes to one or more rows
        ''' </summary>
        Public Sub RedrawBody()
            ' Repaints the rows without re-measuring: it follows the parent font, ends any
            ' suppression, draws the visible rows, renumbers every row and composes the display.
            GetFontIfNeeded()
            'Wipe out the suppress count
            ClearSuppressCount()

            DrawBodyInternal()

            UpdateRowIndices()
            PaintGrid()
        End Sub

        Private Sub UpdateRowIndices()
            ' Sets each row's Index to its position. FocusRow, FocusedRow's setter, the key
            ' handlers and RedrawSelectedRows all rely on this.
            For i As Integer = 0 To GridRows.Count - 1
                GridRows.Item(i).Index = i
            Next
        End Sub

        Private Sub ResetMouseCursor()
            If Cursor <> Cursors.Default Then Cursor = Cursors.Default
        End Sub

#Region "PicDisplay Input Handlers"
        ''' <summary>
        ''' Starts every mouse gesture. The right button focuses and selects a row. A header press
        ''' starts a column resize or a sort. A body press starts a rubber band, a Shift range, a
        ''' Ctrl toggle, a drag of the existing selection, or a plain single selection. DoingWhat
        ''' records which one, for MouseMove and MouseUp.
        ''' </summary>
        Private Sub PicDisplay_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles PicDisplay.MouseDown
            DeselectIfNotDragging = False
            DragFromPoint = e.Location
            DoingWhat = MouseTask.None

            Try
                If e.Button = Windows.Forms.MouseButtons.Right And AllowSelectableRows Then   'select the item, handle here rather than the handlers
                    Dim index As Integer = RowIndexAt(e.Y)
                    ' Clamped rather than rejected, so a right click below the rows acts on the
                    ' last row.
                    index = RestrictToValid(index)

                    If index >= 0 Then
                        'If only one row is selected then deselect all on right click,
                        'otherwise there would be no way to deselect once that row was selected.
                        If SelectedRows.Count = 1 Then
                            DeselectAll()
                        End If

                        FocusRow(GridRows.ByIndex(index), True)
                        RedrawBody()

                    End If
                ElseIf e.Button = Windows.Forms.MouseButtons.Left And AllowFormMoving And Not AllowSelectableRows And e.Y > HeaderHeight() Then
                    ' Lets the host move its window when the rows cannot be selected.
                    RaiseEvent StartFormMove()
                ElseIf e.Button = Windows.Forms.MouseButtons.Left And e.Y < HeaderHeight() Then    'In header zone, check for sort or resize start
                    CurrentSplitter = MouseOnSplitter(e.Location)
                    ' Starting a resize freezes every other column's current width into its
                    ' FixedWidth and turns auto widths off, so those columns keep their size;
                    ' MouseMove sets the dragged column's width.
                    If CurrentSplitter >= 0 Then 'Resizing a column in the header
                        DoingWhat = MouseTask.Splittermove
                        'Check to see if we are in auto column width and go to fixed width mode
                        If AutoColumnWidths Then
                            For i As Integer = 0 To Header.Cells.Count - 1
                                If i <> CurrentSplitter Then
                                    Header.Cells.Item(i).FixedWidth = ColWidths(i).Width
                                End If
                            Next
                            AutoColumnWidths = False
                        End If
                    Else
                        Dim ClickedColumn As Integer = ColIndexAt(e.X)
                        ' Clicking the current sort column flips the direction, while any other
                        ' column starts ascending. The sort runs immediately.
                        If ClickedColumn >= 0 And AllowUserSorting Then ' Resort the column
                            If ClickedColumn = CurrentSortCol Then
                                If CurrentSort = SortOrder.Ascending Then
                                    CurrentSort = SortOrder.Descending
                                Else
                                    CurrentSort = SortOrder.Ascending
                                End If
                            Else
                                CurrentSort = SortOrder.Ascending
                            End If

                            SetupSort(ClickedColumn, CurrentSort)
                            Sort()
                            RedrawBody()
                        ElseIf AllowFormMoving Then
                            RaiseEvent StartFormMove()
                        End If
                    End If
                ElseIf e.Button = Windows.Forms.MouseButtons.Left Then

                    Dim Index As Integer = IsValidRow(RowIndexAt(e.Y))

                    If Index < 0 Then
                        ' Clicked on empty background.
                        ' Clear the grid rows of any focus or selection.
                        DeselectAllAndDefocus(True)

                        TempFirstSelected = -1
                        DoingWhat = MouseTask.HighlightRect
                        DeselectIfNotDragging = True
                    Else
                        If AllowSelectableRows Then
                            If MyComputer.Keyboard.ShiftKeyDown Then
                                ' Range selection needs AllowMultiSelect and an anchor from an
                                ' earlier plain click; without both, a Shift-click does nothing.
                                If AllowMultiSelect And TempFirstSelected > -1 Then
                                    'Select everything between the first selected row and this one
                                    DoingWhat = MouseTask.Multiselect
                                    DeselectAll()
                                    'Select the first one selected
                                    SelectRow(TempFirstSelected)
                                    Dim IncrementBy As Integer = 1
                                    'This tests to see if the first selected is higher than the last (shift up selection).
                                    If Index >= GridRows.Count Then Index = GridRows.Count - 1
                                    If Index < TempFirstSelected Then
                                        IncrementBy = -1
                                    Else
                                        IncrementBy = 1
                                    End If

                                    ' The range includes both ends and steps backwards when the
                                    ' click is above the anchor: anchor 3 and click 7 select rows
                                    ' 3 to 7, while click 1 selects 3, 2 and 1.
                                    For i As Integer = TempFirstSelected To Index Step IncrementBy
                                        Try
                                            GridRows.Item(i).Selected = True
                                        Catch ex As Exception
                                            cLog.AddAction(ex, System.Reflection.MethodBase.GetCurrentMethod())
                                        End Try
                                    Next
                                    RedrawBody()
                                End If
                            ElseIf MyComputer.Keyboard.CtrlKeyDown Then
                                'Toggle selection value of row clicked on
                                If Index >= 0 Then
                                    ToggleRowAndFocus(Index, False)
                                End If

                            ElseIf SelectedRows.Count >= 1 And SelectedRows.Contains(GridRows.ByIndex(Index).Key) Then
                                ' A press on a row already in the selection only moves the focus.
                                ' The selection is kept for a possible drag and reduced to this
                                ' row on release if no drag starts.
                                DeselectIfNotDragging = True

                                If Index >= 0 Then
                                    FocusRow(GridRows.ByIndex(Index))
                                End If
                            Else    'This is just the straight click on a row branch, no shift, or ctrl keys were pressed
                                'Remove all selections if the click is not on any existing selection
                                If Index >= 0 Then
                                    DeselectAllAndDefocus()
                                    FocusRow(GridRows.ByIndex(Index), True)
                                    RedrawBody()
                                End If

                            End If
                        End If
                    End If
                End If
            Catch ex As Exception
                cLog.AddAction(ex, System.Reflection.MethodBase.GetCurrentMethod())
            End Try
        End Sub

        ''' <summary>
        ''' Continues the gesture that MouseDown chose: the splitter-hover cursor, starting a drag
        ''' after a 3 pixel move, rubber-band selection, the drag itself, or live column resizing.
        ''' </summary>
        Private Sub PicDisplay_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles PicDisplay.MouseMove
            Try

                Select Case DoingWhat
                    Case MouseTask.None
                        If e.Y <= HeaderHeight() Then   'Check to see if the header needs a resize icon, otherwise, skip
                            If MouseOnSplitter(e.Location) >= 0 Then
                                Cursor = Cursors.SizeWE
                            End If
                        Else    'we are not on a header, so we are over the grid only
                            If e.Button = MouseButtons.Left Then
                                If AllowDrop Then
                                    ' A drag needs AllowDrop, the left button and at least one
                                    ' selected row.
                                    If SelectedRows.Count > 0 Then 'Initiate a drag operation
                                        If Math.Abs(e.Location.X - DragFromPoint.X) > 3 Or Math.Abs(e.Location.Y - DragFromPoint.Y) > 3 Then
                                            DoingWhat = MouseTask.StartedDrag
                                        End If
                                    End If
                                End If
                            End If
                        End If

                    Case MouseTask.HighlightRect
                        ResetMouseCursor()
                        If Math.Abs(e.Location.X - DragFromPoint.X) > 3 Or Math.Abs(e.Location.Y - DragFromPoint.Y) > 3 Then
                            Dim SelectRect As New Rectangle
                            Dim HLSize As New Size
                            Dim NewPoint As Point = DragFromPoint

                            ' Width and height are made positive by moving the origin, so dragging
                            ' up or left works the same way.
                            HLSize.Height = e.Y - DragFromPoint.Y
                            HLSize.Width = e.X - DragFromPoint.X
                            If HLSize.Height < 0 Then
                                NewPoint.Y += HLSize.Height
                                HLSize.Height = -HLSize.Height
                            End If
                            If HLSize.Width < 0 Then
                                NewPoint.X += HLSize.Width
                                HLSize.Width = -HLSize.Width
                            End If
                            SelectRect = New Rectangle(NewPoint, HLSize)
                            DeselectAll()

                            Dim LastIndex As Integer = -1
                            Dim Index As Integer = -1

                            Index = RowIndexAt(SelectRect.Y)
                            SelectRow(Index)

                            LastIndex = Index

                            ' One Y is sampled per row height from the top of the rectangle, and
                            ' each new row index is selected; SelectRow ignores indices outside
                            ' the list. Example: a top of 40, height 50 and 17 pixel rows sample Y
                            ' 40, 57 and 74.
                            For y As Integer = 0 To SelectRect.Height - 1 Step RowHeight()
                                Index = RowIndexAt(SelectRect.Y + y)
                                'Check to see if this is still in the same row 
                                If Index <> LastIndex Then
                                    SelectRow(Index)
                                    LastIndex = Index
                                End If
                            Next

                            RedrawBody()
                        End If
                    Case MouseTask.StartedDrag
                        If e.Button = MouseButtons.Left Then
                            DoingWhat = MouseTask.InDrag
                            ' The DataObject carries this control itself. DoDragDrop returns only
                            ' when the drag ends.
                            Dim dataObj As New DataObject
                            dataObj.SetData(Me)

                            RaiseEvent ItemDrag(Me, New DragEventArgs(dataObj, 0, e.X, e.Y, DragDropEffects.Move, DragDropEffects.Move))
                            DoDragDrop(dataObj, DragDropEffects.Move)

                        End If
                    Case MouseTask.Splittermove
                        Cursor = Cursors.SizeWE
                        Dim Des As Integer = e.X
                        Dim CSL As Integer = GetSplitterLoc(CurrentSplitter) 'get current splitter location
                        Dim Diff As Integer = Des - CSL
                        ' Example: an edge at 154, the pointer at 170 and a width of 80 give 96. A
                        ' result of zero or less is ignored. RedrawNoSort applies the new
                        ' FixedWidth because auto widths were turned off when the resize began.
                        Dim NewSplitterWidth As Single = ColWidths(CurrentSplitter).Width + Diff
                        If NewSplitterWidth > 0 Then Header.Cells.Item(CurrentSplitter).FixedWidth = NewSplitterWidth
                        RedrawNoSort()
                End Select
            Catch ex As Exception
                cLog.AddAction(ex, System.Reflection.MethodBase.GetCurrentMethod())
            End Try
        End Sub

        ''' <summary>
        ''' Ends the gesture. It stops any drag auto-scroll and finishes a resize or rubber band. On
        ''' a plain release, it selects and focuses the row under the pointer, which also becomes
        ''' the Shift anchor.
        ''' </summary>
        Private Sub PicDisplay_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles PicDisplay.MouseUp
            ScrollV.StopRepeatTimer()
            If e.Button = MouseButtons.Left Then
                Try
                    Select Case DoingWhat
                        Case MouseTask.Splittermove
                            DoingWhat = MouseTask.None
                            If e.Button = MouseButtons.Left Then
                                RedrawNoSort()
                            End If
                        Case MouseTask.HighlightRect
                            ' The rows the rubber band covered stay selected.
                            DoingWhat = MouseTask.None
                        Case Else
                            If AllowSelectableRows Then
                                ' Shift and Ctrl releases keep whatever MouseDown did.
                                If Not MyComputer.Keyboard.ShiftKeyDown And Not MyComputer.Keyboard.CtrlKeyDown Then

                                    TempFirstSelected = RowIndexAt(e.Y)

                                    ' A release below the rows clears everything.
                                    If TempFirstSelected >= 0 And TempFirstSelected < GridRows.Count Then
                                        If DeselectIfNotDragging Then
                                            DeselectAllAndDefocus()
                                            DeselectIfNotDragging = False
                                        End If
                                        GridRows.Item(TempFirstSelected).Selected = True
                                        mvarFocusedIndex = TempFirstSelected

                                        ' Raised only when the focus has moved to a different row
                                        ' since the last report.
                                        If mvarPreviouslyFocused <> FocusedIndex Then
                                            mvarPreviouslyFocused = FocusedIndex
                                            RaiseEvent SelectedIndexChanged(Me, New EventArgs)
                                        End If

                                    Else
                                        DeselectAllAndDefocus()
                                    End If
                                    DoingWhat = MouseTask.None

                                    RedrawBody()
                                End If
                            End If
                    End Select
                    If e.Button = MouseButtons.Left Then
                        ResetMouseCursor()
                    End If
                Catch ex As Exception
                    cLog.AddAction(ex, System.Reflection.MethodBase.GetCurrentMethod())
                End Try
            End If
        End Sub

        Private Sub PicDisplay_MouseWheel(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles PicDisplay.MouseWheel
            Try
                ' Moves one LargeChange per wheel event in the direction of Delta, whatever its
                ' size. An out-of-range value is logged, and the body is still redrawn.
                If e.Delta > 0 Then
                    ScrollV.Value -= ScrollV.LargeChange
                Else
                    ScrollV.Value += ScrollV.LargeChange
                End If
            Catch ex As Exception
                cLog.AddAction(ex, System.Reflection.MethodBase.GetCurrentMethod())
            End Try
            RedrawBody()
        End Sub

        Private Sub PicDisplay_DragEnter(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles PicDisplay.DragEnter
            ' Accepts any effect and switches to InDrag, so DragOver highlights rows and scrolls.
            If AllowDrop Then
                e.Effect = DragDropEffects.All
                DoingWhat = MouseTask.InDrag
                RaiseEvent DragEnter(sender, e)
            End If
        End Sub

        Private Sub PicDisplay_DragDrop(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles PicDisplay.DragDrop
            ScrollV.StopRepeatTimer()

            If AllowDrop Then
                ' And binds tighter than Or and works bitwise here, so the drop is passed on when
                ' Move or Copy is among the allowed effects.
                If e.AllowedEffect And DragDropEffects.Move Or e.AllowedEffect And DragDropEffects.Copy Then
                    HandleDragDrop(e)
                End If
            End If
            DoingWhat = MouseTask.None
        End Sub

        Private Sub HandleDragDrop(e As System.Windows.Forms.DragEventArgs)
            RaiseEvent DragDrop(Me, e)
        End Sub

        ''' <summary>
        ''' While dragging, highlights the row under the pointer. It starts the vertical bar's
        ''' repeat timer when the pointer is over the header band or within 12 pixels of the bottom;
        ''' MouseUp and DragDrop stop that timer. Errors are ignored.
        ''' </summary>
        Private Sub PicDisplay_DragOver(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles PicDisplay.DragOver
            Try
                'Setting up scrolling
                Dim CtlLoc As Point = CType(sender, Control).PointToScreen(Point.Empty)
                Dim CurrentYLoc As Integer
                ' Drag coordinates are in screen space, so subtracting the surface's screen origin
                ' gives a local Y.
                CurrentYLoc = e.Y - CtlLoc.Y

                If DoingWhat = MouseTask.InDrag Then
                    Dim HighlightIndex As Integer = RowIndexAt(CurrentYLoc, True)
                    If HighlightIndex <> -1 Then
                        Dim HLRow As clsRow = GridRows.Item(HighlightIndex)
                        If HLRow IsNot Nothing Then
                            Dim r As Rectangle = HLRow.Bounds
                            ' Row bounds are relative to the body bitmap, so the header height is
                            ' added to place them on the display.
                            r.Y += HeaderHeight()
                            cDragHL.DrawHighlight(PicDisplay, r)
                        Else
                            cDragHL.ClearHighlight(PicDisplay)
                        End If
                    Else
                        cDragHL.ClearHighlight(PicDisplay)
                    End If

                    If CurrentYLoc <= HeaderHeight() Then
                        ScrollV.StartRepeatTimer(ArrowDirection.Up, ScrollEventType.SmallDecrement, 1, True)
                    ElseIf CurrentYLoc >= PicDisplay.Height - 12 Then
                        ScrollV.StartRepeatTimer(ArrowDirection.Down, ScrollEventType.SmallIncrement, 1, True)
                    End If
                End If

                RaiseEvent DragOver(sender, e)
            Catch ex As Exception

            End Try
        End Sub

#End Region

        Private Sub Autosize_Mouseleave(sender As Object, e As System.EventArgs)
            ctxHeader.Visible = False
        End Sub

        Private Sub Autosize_Click(sender As Object, e As System.EventArgs)
            'Set up to resize the column
            Try
                ' Turns auto widths back on and empties ColWidths, so columns are measured from
                ' scratch and can shrink as well.
                AutoColumnWidths = True
                ColWidths.Clear()

                RecalcHeader()
                DrawGrid()
            Catch ex As Exception
                cLog.AddAction(ex, System.Reflection.MethodBase.GetCurrentMethod())
            End Try
        End Sub

        Private Sub PicDisplay_MouseDoubleClick(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles PicDisplay.MouseDoubleClick
            ' Uses the current pointer position rather than e. The row under it becomes focused
            ' without changing the selection or redrawing.
            Dim MousePos As Point = PicDisplay.PointToClient(MousePosition)
            If MousePos.Y > HeaderHeight() Then
                Dim I As Integer = RowIndexAt(MousePos.Y)
                Dim Val As Integer = IsValidRow(I)

                If Val >= 0 Then
                    mvarFocusedIndex = Val
                End If
            End If

            RaiseEvent MouseDoubleclick(Me, e)
        End Sub

        ' Restrict a value to the valid range of rows.
        Private Function RestrictToValid(Value As Integer) As Integer
            ' A negative value becomes 0, and anything at or past the end becomes the last index;
            ' on an empty list, that last index is -1.
            Dim ReturnVal As Integer
            If Value < 0 Then
                ReturnVal = 0
            ElseIf Value >= GridRows.Count Then
                ReturnVal = GridRows.Count - 1
            Else
                ReturnVal = Value
            End If
            Return ReturnVal
        End Function

        ' -1 is NOT a valid grid row.
        Private Function IsValidRow(Value As Integer) As Integer
            ' Returns the index unchanged when it lies in the list, and -1 otherwise, which
            ' callers test for.
            If GridRows.Count = 0 Then Return -1

            If Value >= 0 And Value < GridRows.Count Then
                Return Value
            Else
                Return -1
            End If
        End Function

        Private Sub ScrollH_ValueChanged(sender As Object, e As EventArgs) Handles ScrollH.ValueChanged
            'A flood of events is triggered when the mouse is over the scrollbar, so skip while suppressed
            If Suppressed() Then Exit Sub
            ' Only recomposes the display from the existing bitmaps; rows are not redrawn.
            PaintGrid()
        End Sub

        Private Sub PicDisplay_MouseClick(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles PicDisplay.MouseClick
            ' A right click on the header shows the Autosize menu 10 pixels up and left of the
            ' cursor. The pointer therefore starts inside the menu, and leaving the item hides it.
            If e.Button = MouseButtons.Right Then
                If Not e.Y > HeaderHeight() Then
                    ctxHeader.Show(System.Windows.Forms.Cursor.Position - New Size(10, 10))
                End If
            End If
            If e.Button = Windows.Forms.MouseButtons.Left Then
                RaiseEvent MouseClick(sender, e)
            End If
        End Sub

        Private Sub ScrollH_Load(sender As Object, e As EventArgs) Handles ScrollH.Load

        End Sub

        Private Sub PicDisplay_Click(sender As Object, e As System.EventArgs) Handles PicDisplay.Click
        End Sub

        Public Sub ClearSelected()
            ' Clears every selection but keeps the focused index, then runs a full DrawGrid.
            DeselectAll()
            DrawGrid()
        End Sub

        Private ReadOnly Property FocusedRowBackup As clsRow
            Get
                ' Nothing when the saved index is out of range, such as after rows were removed.
                If FocusedRowIndexBackup >= 0 And FocusedRowIndexBackup < GridRows.Count Then
                    Return GridRows.ByIndex(FocusedRowIndexBackup)
                Else
                    Return Nothing
                End If
            End Get
        End Property

        Public Sub StoreFocused()
            Try
                ' With no focused row, the earlier backup is kept.
                If FocusedRow Is Nothing Then Exit Sub
                FocusedRowIndexBackup = FocusedIndex
            Catch ex As Exception
                cLog.AddAction(ex, System.Reflection.MethodBase.GetCurrentMethod())
            End Try
        End Sub

        Public Sub RestoreFocused()
            ' With a valid backup, that row is focused and selected. Otherwise, the first row is
            ' taken when nothing is focused; if a row was focused, or the list is empty, focus is
            ' cleared. The view then scrolls to the result.
            If FocusedRowBackup Is Nothing Then
                If FocusedItem Is Nothing And GridRows.Count > 0 Then
                    FocusRow(GridRows.Item(0))
                    FocusedRowIndexBackup = 0
                Else
                    mvarFocusedIndex = -1
                    FocusedRowIndexBackup = -1
                End If
            Else
                FocusRow(FocusedRowBackup)
            End If

            EnsureFocusedVisible()
        End Sub

        Private Sub SJList_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove

        End Sub

        Private Sub HighlightTargetRow(Y As Integer)
            HighlightTargetRow(New Point(0, Y))
        End Sub

        Private Sub HighlightTargetRow(Loc As Point)
            ' Treats Loc as screen coordinates and highlights the row under it, or clears the
            ' highlight.
            Dim TempP As Point = PointToClient(New Point(Loc.X, Loc.Y))
            Dim CheckItem As clsRow = GetItemAt(TempP.Y)
            If CheckItem IsNot Nothing Then
                cDragHL.DrawHighlight(PicDisplay, CheckItem.Bounds)
            Else
                'Highlight is nothing, delete all highlights
                cDragHL.ClearHighlight(Me)
            End If
        End Sub

        Private Sub SJList_GotFocus(sender As Object, e As EventArgs) Handles Me.GotFocus
            ' Redrawn on focus changes because DrawRow picks the active or inactive highlight
            ' colours from Me.Focused.
            RedrawBody()
        End Sub

        Private Sub SJList_Leave(sender As Object, e As EventArgs) Handles Me.Leave
            RedrawBody()
            RaiseEvent Leave(sender, e)
        End Sub

        Private Sub PicDisplay_Leave(sender As Object, e As EventArgs) Handles PicDisplay.Leave
            ' The surface's Leave is reported as the control's Leave, so subscribers may see both.
            RaiseEvent Leave(sender, e)
        End Sub

        Private Sub PicDisplay_Resize(sender As Object, e As EventArgs) Handles PicDisplay.Resize
        End Sub

#Region "Keyboard Handlers"
        Private Sub HandleKeyDown(sender As Object, e As KeyEventArgs)
            HandleKeyDown(e.KeyCode)
        End Sub

        ''' <summary>
        ''' Down and Up move the focus by one row, and Home and End jump to the first or last row;
        ''' other keys change nothing. Without Shift, the selection collapses to the focused row;
        ''' with Shift, earlier selections stay and the focused row is added. DrawGrid follows, so a
        ''' pending sort may run.
        ''' </summary>
        Private Sub HandleKeyDown(Keycode As Keys)
            Try
                Dim ShiftPressed As Boolean
                Dim WasHandled As Boolean

                If MyComputer.Keyboard.ShiftKeyDown Then ShiftPressed = True

                Dim OldFocusedItem As clsRow = FocusedRow

                Select Case Keycode
                    Case Keys.Down
                        IncrementFocused(1)
                        WasHandled = True
                    Case Keys.Up
                        DecrementFocused(1)
                        WasHandled = True
                    Case Keys.Home
                        ScrollV.Value = ScrollV.Minimum
                        FocusedRow = GridRows.Item(0)
                        WasHandled = True
                    Case Keys.End
                        ScrollV.Value = ScrollV.Maximum
                        FocusedRow = GridRows.Item(GridRows.Count - 1)
                        WasHandled = True
                End Select

                If WasHandled Then
                    If Not ShiftPressed Then DeselectAll()

                    If FocusedRow IsNot Nothing Then
                        FocusedRow.Selected = True
                    End If

                    DrawGrid()

                    Try
                        ' Rows are compared with Equals, so the event fires only when focus lands
                        ' on a different row, or when there was no focus before.
                        If OldFocusedItem Is Nothing Then
                            RaiseEvent SelectedIndexChanged(Me, New EventArgs)
                        ElseIf Not OldFocusedItem.Equals(FocusedRow) Then
                            RaiseEvent SelectedIndexChanged(Me, New EventArgs)
                        End If
                    Catch ex As Exception

                    End Try
                End If
            Catch ex As Exception
                cLog.AddAction(ex, System.Reflection.MethodBase.GetCurrentMethod())
            End Try
        End Sub

        Private Sub PicDisplay_PreviewKeyDown(sender As Object, e As System.Windows.Forms.PreviewKeyDownEventArgs) Handles PicDisplay.PreviewKeyDown
            ' Navigation keys would otherwise be treated as dialog keys that move focus to another
            ' control; marking them as input keys sends them to KeyDown.
            Select Case e.KeyValue
                Case Keys.PageUp, Keys.PageDown, Keys.Home, Keys.End, Keys.Down, Keys.Up
                    e.IsInputKey = True
            End Select
        End Sub

        Private Sub HandleKeyUp(sender As Object, e As KeyEventArgs)
        End Sub

#End Region

        Private Sub ScrollH_GotFocus(sender As Object, e As EventArgs) Handles ScrollH.GotFocus
        End Sub

        Private Sub ScrollV_GotFocus(sender As Object, e As EventArgs) Handles ScrollV.GotFocus
        End Sub

        Private Sub PicDisplay_GotFocus(sender As Object, e As EventArgs) Handles PicDisplay.GotFocus
        End Sub

        Private Sub ScrollV_LostFocus(sender As Object, e As EventArgs) Handles ScrollV.Leave
        End Sub

        Private Sub ScrollH_LostFocus(sender As Object, e As EventArgs) Handles ScrollH.Leave
        End Sub

        Private Sub PanelMain_GotFocus(sender As Object, e As EventArgs) Handles PanelMain.GotFocus
        End Sub

        Private Sub PanelMain_LostFocus(sender As Object, e As EventArgs) Handles PanelMain.Leave
        End Sub

        Private Sub PicDisplay_DoubleClick(sender As Object, e As System.EventArgs) Handles PicDisplay.DoubleClick
            RaiseEvent Doubleclick(sender, e)
        End Sub

        Private Sub SJList_KeyPress(sender As Object, e As KeyPressEventArgs) Handles Me.KeyPress

        End Sub

        Private Sub ScrollV_Load(sender As Object, e As EventArgs) Handles ScrollV.Load

        End Sub

        Private Sub SJList_PreviewKeyDown(sender As Object, e As System.Windows.Forms.PreviewKeyDownEventArgs) Handles Me.PreviewKeyDown
            Select Case e.KeyValue
                Case Keys.PageUp, Keys.PageDown, Keys.Home, Keys.End, Keys.Down, Keys.Up
                    e.IsInputKey = True
                Case Else

            End Select
        End Sub

        Private Sub SJList_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
            ' Keys reach HandleKeyDown from the control, the surface, the horizontal bar and
            ' ScrollV's custom event.
            HandleKeyDown(sender, e)
        End Sub

        Private Sub SJList_KeyUp(sender As Object, e As KeyEventArgs) Handles Me.KeyUp
        End Sub

        Private Sub PicDisplay_KeyDown(sender As Object, e As KeyEventArgs) Handles PicDisplay.KeyDown
            HandleKeyDown(sender, e)
        End Sub

        Private Sub PicDisplay_KeyUp(sender As Object, e As KeyEventArgs) Handles PicDisplay.KeyUp
        End Sub

        Private Sub SJList_ParentChanged(sender As Object, e As EventArgs) Handles Me.ParentChanged

        End Sub

        Private Sub ScrollH_KeyDown(sender As Object, e As KeyEventArgs) Handles ScrollH.KeyDown
            HandleKeyDown(sender, e)
        End Sub

#Region "Custom Scrollbar Events"
        Private Sub ScrollV_KeyDownCustom(KeyValue As Keys) Handles ScrollV.KeyDownCustom
            ' ScrollV forwards the key code itself.
            HandleKeyDown(KeyValue)
        End Sub
#End Region

        Private Sub SJList_QueryAccessibilityHelp(sender As Object, e As QueryAccessibilityHelpEventArgs) Handles Me.QueryAccessibilityHelp

        End Sub

        Private Sub SJList_Validating(sender As Object, e As CancelEventArgs) Handles Me.Validating
            ' Redraws and refreshes both bars when validation runs; errors are ignored.
            Try
                RedrawBody()
                ScrollV.Refresh()
                ScrollH.Refresh()
            Catch ex As Exception

            End Try
        End Sub

        Private Sub PicDisplay_EnabledChanged(sender As Object, e As EventArgs) Handles PicDisplay.EnabledChanged

        End Sub

        Private Sub SJList_Paint(sender As Object, e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
            ' Scrollbar visibility is rechecked on every paint of the control.
            SetScrollBarVisibility()
        End Sub

        Private Sub PicDisplay_QueryAccessibilityHelp(sender As Object, e As QueryAccessibilityHelpEventArgs) Handles PicDisplay.QueryAccessibilityHelp

        End Sub

        Private Sub PicDisplay_Paint(sender As Object, e As PaintEventArgs) Handles PicDisplay.Paint
        End Sub

        Private Sub PicDisplay_LostFocus(sender As Object, e As EventArgs) Handles PicDisplay.LostFocus
            ' Draws the selected rows again in the inactive colours, into GridBitmap only; the
            ' display shows them the next time PaintGrid runs.
            RedrawSelectedRows()
        End Sub

        Private Sub RedrawSelectedRows()
            Try
                ' Each selected row is drawn at slot Index - TopRowIndex: row 12 with top 10 goes
                ' to slot 2, at Y = 2 times the row height. Rows out of view land outside the
                ' bitmap, and errors are ignored.
                Dim G As Graphics = Graphics.FromImage(GridBitmap)
                If SelectedRows.Count > 0 Then
                    For i As Integer = SelectedRows.FirstIndex To SelectedRows.LastIndex
                        ' Each row is drawn on its own view line.
                        DrawRow(G, SelectedRows.Item(i).Index - TopRowIndex, SelectedRows.Item(i))
                    Next
                End If
                G.Dispose()
            Catch ex As Exception

            End Try
        End Sub

        Private Sub SJList_TabStopChanged(sender As Object, e As EventArgs) Handles Me.TabStopChanged

        End Sub

        Private Sub SJList_MouseClick(sender As Object, e As MouseEventArgs) Handles Me.MouseClick
            ' Clicking takes keyboard focus, so the key handlers receive the next key presses.
            Me.Focus()
        End Sub

        Private Sub Panel2_Paint(sender As Object, e As PaintEventArgs)
        End Sub

        Private Sub PanelMain_Paint(sender As Object, e As PaintEventArgs) Handles PanelMain.Paint

        End Sub

        Private Sub PanelMain_Invalidated(sender As Object, e As InvalidateEventArgs) Handles PanelMain.Invalidated
        End Sub

        Private Sub PanelMain_Resize(sender As Object, e As EventArgs) Handles PanelMain.Resize
        End Sub

        Private Sub SJList_LostFocus(sender As Object, e As EventArgs) Handles Me.LostFocus
        End Sub

#Region "Custom Event for Mouse Wheel"

        Private Sub SJList_MouseWheel(sender As Object, e As MouseEventArgs) Handles Me.MouseWheel
            ' Uses the same wheel handling as the surface's handler: one LargeChange per event,
            ' then a body redraw.
            Try
                If e.Delta > 0 Then
                    ScrollV.Value -= ScrollV.LargeChange
                Else
                    ScrollV.Value += ScrollV.LargeChange
                End If
            Catch ex As Exception
                cLog.AddAction(ex, System.Reflection.MethodBase.GetCurrentMethod())
            End Try
            RedrawBody()
        End Sub
#End Region

    End Class

End Namespace
