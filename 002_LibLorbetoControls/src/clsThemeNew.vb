' Holds a named set of theme colours, each with a default, and paints Windows Forms controls with
' them. The constructor registers the twenty known colour entries once, and the typed properties
' and the Colour indexer read and write those entries by key through colColours. SetTheme walks a
' form's control tree recursively and picks colours by control type. It also hooks owner-draw
' handlers on tab controls and menu separators, so later paints read the current colours. Themes
' persist as text wrapped in the Theme tags: DataAsXML writes the name, each colour and the Fields
' block, and CreateFromXML reads them back onto entries that must already be registered.
Imports LibLorbeto.XMLClasses
Imports LibLorbeto.Globals.modGlobals
Imports LibLorbeto

Public Class clsThemeNew
    Implements ITheme

    ' Tags for theme files
    Public Const OpenTag As String = "<Theme>"
    Public Const CloseTag As String = "</Theme>"
    ' Prefix for theme tags
    Public Const Prefix As String = "SJTheme_"

    ''' <summary>
    ''' Theme name used until CreateFromXML or the ThemeName setter replaces it.
    ''' </summary>
    Private strName As String = "Default"
    Private PCT As New ProfessionalColorTable
    ''' <summary>
    ''' Keyed by colour name; every colour accessor in the class goes through this collection. Add
    ''' skips names already present, so a duplicate registration keeps the first description and
    ''' default.
    ''' </summary>
    Public Property colColours As New clsCollection(Of ThemeItem) Implements ITheme.colColours
    ''' <summary>
    ''' Extra named values that are serialised after the colour list, including the custom colour
    ''' slots.
    ''' </summary>
    Public Fields As New clsFields
    ''' <summary>
    ''' True only while Reset runs SetTheme. It makes list items take the theme text colour even
    ''' when they carry a non-default fore colour.
    ''' </summary>
    Private Force As Boolean = False
    ' Counter for IDs
    Public IDCount As Integer = 0
    ''' <summary>
    ''' Guards AddColourNames so the registration block runs once per instance.
    ''' </summary>
    Private ColourNamesAdded As Boolean = False

    Public Property ThemeFileRoot As String Implements ITheme.ThemeFileRoot

    ''' <summary>
    ''' Reads the "CustomColours" collection from Fields as an integer array, or returns Nothing
    ''' while Fields is empty. The setter stores the array back as a string collection under the
    ''' same key. The indexed CustomColour property uses separate per-index keys.
    ''' </summary>
    Public Property CustomColours As Integer() Implements ITheme.CustomColours
        Get
            If Fields.Count > 0 Then
                Return (New clsCollections).CollectionToIntegerArray(Fields.Collection("CustomColours"))
            Else
                Return Nothing
            End If
        End Get
        Set(value As Integer())
            Dim ColItems As New clsCollections
            Fields.Collection("CustomColours") = ColItems.ArrayToStringCollection(value)
        End Set
    End Property

    Public Sub New()
        MyBase.New()

        ' Registration must happen here, before any load or accessor call, because Colour and
        ' CreateFromXML only find entries that already exist in colColours.
        AddColourNames()
    End Sub

    Private Sub AddColourNames()
        If Not ColourNamesAdded Then
            ' The last argument marks text colours. Six entries are flagged this way: menu text,
            ' default text, tab header text, list header text and both selected-row text colours.
            Add(ColourNamesBase.ColourNames.MenuFG, "Menu Text", DefaultMenuFG, True)
            Add(ColourNamesBase.ColourNames.MenuBG, "Menu Background", DefaultMenuBG, False)
            Add(ColourNamesBase.ColourNames.TextFG, "Default Text (e.g. Text Boxes)", DefaultTextFG, True)
            Add(ColourNamesBase.ColourNames.ControlBG, "Control Background", DefaultControlBG, False)
            Add(ColourNamesBase.ColourNames.ButtonBG, "Button Background", DefaultButtonBG, False)
            Add(ColourNamesBase.ColourNames.ButtonFG, "Button Foreground", DefaultButtonFG, False)
            Add(ColourNamesBase.ColourNames.ControlFG, "Control Text", DefaultControlFG, False)
            Add(ColourNamesBase.ColourNames.TabHeaderActiveBG, "Tab Panel - Header Background (Active Tab)", DefaultTabActiveBG, False)
            Add(ColourNamesBase.ColourNames.TabHeaderInactiveBG, "Tab Panel - Header Background (Inactive Tabs)", DefaultTabActiveBG, False)
            Add(ColourNamesBase.ColourNames.TabHeaderFG, "Tab Panel - Header Text", DefaultTabFG, True)
            Add(ColourNamesBase.ColourNames.ListHeaderBG, "List - Header Background", DefaultListHeaderBG, False)
            Add(ColourNamesBase.ColourNames.ListHeaderFG, "List - Header Text", DefaultListHeaderFG, True)
            Add(ColourNamesBase.ColourNames.FormBG, "Form Background", DefaultFormBG, False)
            Add(ColourNamesBase.ColourNames.FieldBG, "Default Background (Lists, textboxes, etc)", DefaultFieldBG, False)
            Add(ColourNamesBase.ColourNames.SelectedRowBG, "List - Selected Row Background", DefaultSelectedRowBG, False)
            Add(ColourNamesBase.ColourNames.SelectedRowFG, "List - Selected Row Text", DefaultSelectedRowFG, True)
            Add(ColourNamesBase.ColourNames.SelectedRowUnfocusedBG, "List - Selected Row Background (Unfocused)", DefaultSelectedRowUnfocusedBG, False)
            Add(ColourNamesBase.ColourNames.SelectedRowUnfocusedFG, "List - Selected Row Text (Unfocused)", DefaultSelectedRowUnfocusedFG, True)
            Add(ColourNamesBase.ColourNames.ScrollbarChannelBG, "Scrollbar channel", DefaultScrollbarBG, False)
            Add(ColourNamesBase.ColourNames.ScrollBarThumbFG, "Scrollbar thumb", DefaultScrollbarFG, False)
            ' Set only after every Add call has run, so an exception part way through leaves the
            ' flag false.
            ColourNamesAdded = True
        End If
    End Sub

    Public Property MenuFG As System.Drawing.Color
        Get
            Return Colour(ColourNamesBase.ColourNames.MenuFG)
        End Get
        Set(ByVal value As System.Drawing.Color)
            Colour(ColourNamesBase.ColourNames.MenuFG) = value
        End Set
    End Property

    Public Property MenuBG As System.Drawing.Color
        Get
            Return Colour(ColourNamesBase.ColourNames.MenuBG)
        End Get
        Set(ByVal value As System.Drawing.Color)
            Colour(ColourNamesBase.ColourNames.MenuBG) = value
        End Set
    End Property

    Public Property TextFG As System.Drawing.Color
        Get
            Return Colour(ColourNamesBase.ColourNames.TextFG)
        End Get
        Set(ByVal value As System.Drawing.Color)
            Colour(ColourNamesBase.ColourNames.TextFG) = value
        End Set
    End Property

    Public Property ControlBG As System.Drawing.Color
        Get
            Return Colour(ColourNamesBase.ColourNames.ControlBG)
        End Get
        Set(ByVal value As System.Drawing.Color)
            Colour(ColourNamesBase.ColourNames.ControlBG) = value
        End Set
    End Property

    Public Property ControlFG As System.Drawing.Color
        Get
            Return Colour(ColourNamesBase.ColourNames.ControlFG)
        End Get
        Set(ByVal value As System.Drawing.Color)
            Colour(ColourNamesBase.ColourNames.ControlFG) = value
        End Set
    End Property

    Public Property ButtonBG As System.Drawing.Color
        Get
            Return Colour(ColourNamesBase.ColourNames.ButtonBG)
        End Get
        Set(ByVal value As System.Drawing.Color)
            Colour(ColourNamesBase.ColourNames.ButtonBG) = value
        End Set
    End Property

    Public Property ButtonFG As System.Drawing.Color
        Get
            Return Colour(ColourNamesBase.ColourNames.ButtonFG)
        End Get
        Set(ByVal value As System.Drawing.Color)
            Colour(ColourNamesBase.ColourNames.ButtonFG) = value
        End Set
    End Property

    Public Property FieldBG As System.Drawing.Color
        Get
            Return Colour(ColourNamesBase.ColourNames.FieldBG)
        End Get
        Set(ByVal value As System.Drawing.Color)
            Colour(ColourNamesBase.ColourNames.FieldBG) = value
        End Set
    End Property

    ''' <summary>
    ''' The Highlight properties map to the SelectedRow entries, and the Scrollbar properties map to
    ''' the channel and thumb entries. All of these wrappers simply forward to Colour by key.
    ''' </summary>
    Public Property HighlightBG As System.Drawing.Color
        Get
            Return Colour(ColourNamesBase.ColourNames.SelectedRowBG)
        End Get
        Set(ByVal value As System.Drawing.Color)
            Colour(ColourNamesBase.ColourNames.SelectedRowBG) = value
        End Set
    End Property

    Public Property HighlightFG As System.Drawing.Color
        Get
            Return Colour(ColourNamesBase.ColourNames.SelectedRowFG)
        End Get
        Set(ByVal value As System.Drawing.Color)
            Colour(ColourNamesBase.ColourNames.SelectedRowFG) = value
        End Set
    End Property

    Public Property TabHeaderFG As System.Drawing.Color
        Get
            Return Colour(ColourNamesBase.ColourNames.TabHeaderFG)
        End Get
        Set(ByVal value As System.Drawing.Color)
            Colour(ColourNamesBase.ColourNames.TabHeaderFG) = value
        End Set
    End Property

    Public Property TabHeaderActiveBG As System.Drawing.Color
        Get
            Return Colour(ColourNamesBase.ColourNames.TabHeaderActiveBG)
        End Get
        Set(ByVal value As System.Drawing.Color)
            Colour(ColourNamesBase.ColourNames.TabHeaderActiveBG) = value
        End Set
    End Property

    Public Property TabHeaderInactiveBG As System.Drawing.Color
        Get
            Return Colour(ColourNamesBase.ColourNames.TabHeaderInactiveBG)
        End Get
        Set(ByVal value As System.Drawing.Color)
            Colour(ColourNamesBase.ColourNames.TabHeaderInactiveBG) = value
        End Set
    End Property

    Public Property ListHeaderBG As System.Drawing.Color
        Get
            Return Colour(ColourNamesBase.ColourNames.ListHeaderBG)
        End Get
        Set(ByVal value As System.Drawing.Color)
            Colour(ColourNamesBase.ColourNames.ListHeaderBG) = value
        End Set
    End Property

    Public Property ListHeaderFG As System.Drawing.Color
        Get
            Return Colour(ColourNamesBase.ColourNames.ListHeaderFG)
        End Get
        Set(ByVal value As System.Drawing.Color)
            Colour(ColourNamesBase.ColourNames.ListHeaderFG) = value
        End Set
    End Property

    Public Property HighlightUnfocusedBG As System.Drawing.Color
        Get
            Return Colour(ColourNamesBase.ColourNames.SelectedRowUnfocusedBG)
        End Get
        Set(ByVal value As System.Drawing.Color)
            Colour(ColourNamesBase.ColourNames.SelectedRowUnfocusedBG) = value
        End Set
    End Property

    Public Property HighlightUnfocusedFG As System.Drawing.Color
        Get
            Return Colour(ColourNamesBase.ColourNames.SelectedRowUnfocusedFG)
        End Get
        Set(ByVal value As System.Drawing.Color)
            Colour(ColourNamesBase.ColourNames.SelectedRowUnfocusedFG) = value
        End Set
    End Property

    Public Property ScrollbarBG As System.Drawing.Color
        Get
            Return Colour(ColourNamesBase.ColourNames.ScrollbarChannelBG)
        End Get
        Set(ByVal value As System.Drawing.Color)
            Colour(ColourNamesBase.ColourNames.ScrollbarChannelBG) = value
        End Set
    End Property

    Public Property ScrollbarFG As System.Drawing.Color
        Get
            Return Colour(ColourNamesBase.ColourNames.ScrollBarThumbFG)
        End Get
        Set(ByVal value As System.Drawing.Color)
            Colour(ColourNamesBase.ColourNames.ScrollBarThumbFG) = value
        End Set
    End Property

    ''' <summary>
    ''' NextID is called only when the name is new, so IDs run consecutively in registration order.
    ''' For example, MenuFG gets 1 and ScrollBarThumbFG gets 20 from the constructor.
    ''' </summary>
    Public Sub Add(ColourName As String, Description As String, DefaultColour As Color, IsText As Boolean) Implements ITheme.Add
        If Not colColours.Contains(ColourName) Then
            Dim NewItem As New ThemeItem(NextID, ColourName, Description, DefaultColour, IsText)
            Me.colColours.Add(NewItem, ColourName)
        End If
    End Sub

    Property ThemeName As String Implements ITheme.ThemeName
        Get
            Return strName
        End Get
        Set(ByVal value As String)
            strName = value
        End Set
    End Property

    ''' <summary>
    ''' Default indexed property backed by Fields under a key built from the index. For example,
    ''' index 3 reads and writes "CustomColour3".
    ''' </summary>
    Default Public Property CustomColour(ByVal Index As Integer) As Integer
        Get
            Return Fields.Int("CustomColour" & Index, 0)
        End Get
        Set(ByVal value As Integer)
            Fields.Int("CustomColour" & Index, 0) = value
        End Set
    End Property

    ''' <summary>
    ''' The order matters. Defaults are restored first, then Force is raised so list item text is
    ''' overwritten during the repaint, then Force is cleared so ordinary SetTheme calls keep
    ''' per-item colours.
    ''' </summary>
    Public Sub Reset(F As Form) Implements ITheme.Reset
        SetToDefault()
        Force = True
        SetTheme(F)
        Force = False
    End Sub

    ''' <summary>
    ''' Changes only the stored colours; nothing on screen changes until SetTheme is called.
    ''' </summary>
    Public Sub SetToDefault() Implements ITheme.SetToDefault
        For Each C As ThemeItem In colColours
            C.Color = C.DefaultColor
        Next
    End Sub

    Public Function NextID() As Integer
        ' Utility
        IDCount += 1
        Return IDCount
    End Function

    ''' <summary>
    ''' Returns the registered default rather than the current colour, so it is unaffected by loads
    ''' or setters.
    ''' </summary>
    Public Function DefaultColour(ByVal Name As String) As Color Implements ITheme.DefaultColour
        Return colColours.ByKey(Name).DefaultColor
    End Function

    ''' <summary>
    ''' Children are themed before the form's own fore and back colours are set. An exception is
    ''' logged and ends the pass, so controls after the failing one keep their old colours.
    ''' </summary>
    Public Sub SetTheme(F As Form) Implements ITheme.SetTheme
        Try
            For Each C As Control In F.Controls
                ApplyToControls(C)
            Next

            F.ForeColor = Colour(ColourNamesBase.ColourNames.TextFG)
            F.BackColor = Colour(ColourNamesBase.ColourNames.FormBG)
        Catch ex As Exception
            cLog.AddAction(ex, System.Reflection.MethodBase.GetCurrentMethod)
        End Try
    End Sub

    ''' <summary>
    ''' Recurses into child controls before theming C itself, so containers are themed after their
    ''' contents. The recursion and the per-type styling each have their own Try, so a failure among
    ''' the children still lets the parent be styled. Always returns True.
    ''' </summary>
    Private Function ApplyToControls(C As Control) As Boolean
        ' Apply theme to a control
        Try
            For Each CT As Control In C.Controls
                ApplyToControls(CT)
            Next
        Catch ex As Exception
            cLog.AddAction(ex, System.Reflection.MethodBase.GetCurrentMethod)
        End Try

        Try
            ' TypeOf also matches derived types, so the first matching branch wins. For example, a
            ' control derived from TextBox takes the TextBox branch below.
            If TypeOf C Is ListView Then
                SetTheme(CType(C, ListView))
            ElseIf TypeOf C Is ListViewNF Then
                SetTheme(CType(C, ListView))
            ElseIf TypeOf C Is Button Then
                Dim Btn As Button = CType(C, Button)

                ' A non-system button background switches the button to flat style with theme
                ' colours. When the theme uses ButtonFace, buttons without an image go back to the
                ' system look, and buttons with an image are left as they are.
                If ButtonBG <> SystemColors.ButtonFace Then
                    Btn.FlatStyle = FlatStyle.Flat
                    Btn.ForeColor = ButtonFG
                    Btn.BackColor = ButtonBG
                ElseIf Btn.Image Is Nothing Then
                    Btn.FlatStyle = FlatStyle.System
                    Btn.ForeColor = SystemColors.ControlText
                    Btn.BackColor = SystemColors.Control
                End If
            ElseIf TypeOf C Is CustomControls.SJList Then
                Dim LV As CustomControls.SJList = CType(C, CustomControls.SJList)

                LV.ForeColor = TextFG
                LV.BackColor = FieldBG
                LV.HighlightBG = HighlightBG
                LV.HighlightFG = HighlightFG
                LV.UnfocusedRowBG = HighlightUnfocusedBG
                LV.UnfocusedRowFG = HighlightUnfocusedFG
                LV.ListHeaderBG = ListHeaderBG
                LV.ListHeaderFG = ListHeaderFG
                ' The grid is redrawn after every colour is assigned, so the redraw uses the new
                ' values.
                LV.DrawGrid()
            ElseIf TypeOf C Is CustomControls.SJScrollbar Then
                Dim P As CustomControls.SJScrollbar = CType(C, CustomControls.SJScrollbar)

                P.ChannelColor = ScrollbarBG
                P.ThumbColor = ScrollbarFG
                ' Invalidate forces a repaint so the new channel and thumb colours show without
                ' waiting for another paint.
                P.Invalidate()
            ElseIf TypeOf C Is System.Windows.Forms.TextBox Then
                Dim T As System.Windows.Forms.TextBox = CType(C, System.Windows.Forms.TextBox)

                T.BorderStyle = BorderStyle.FixedSingle
                T.ForeColor = TextFG
                T.BackColor = FieldBG
            ElseIf TypeOf C Is RichTextBox Then
                Dim T As RichTextBox = CType(C, RichTextBox)

                T.BorderStyle = BorderStyle.FixedSingle
                T.ForeColor = TextFG
                T.BackColor = FieldBG
            ElseIf TypeOf C Is ListBox Then
                Dim LB As ListBox = CType(C, ListBox)

                LB.BorderStyle = BorderStyle.FixedSingle
                LB.ForeColor = TextFG
                LB.BackColor = FieldBG
            ElseIf TypeOf C Is ComboBox Then
                Dim T As ComboBox = CType(C, ComboBox)

                ' Flat style is set before the colours so the combo box draws its own background
                ' instead of the system style.
                T.FlatStyle = FlatStyle.Flat
                C.ForeColor = TextFG
                C.BackColor = FieldBG
            ElseIf TypeOf C Is MenuStrip Then
                ApplyToMenu(CType(C, MenuStrip))
            ElseIf TypeOf C Is TabControl Then
                ApplyToTabControl(CType(C, TabControl))
            ElseIf TypeOf C Is clsTabControl Then
                Dim T As clsTabControl = CType(C, clsTabControl)

                ' When the control background is the system colour, the tabs keep normal system
                ' drawing; otherwise they switch to owner drawing.
                If ControlBG = SystemColors.Control Then
                    T.DrawMode = TabDrawMode.Normal
                    T.Refresh()
                Else
                    T.DrawMode = TabDrawMode.OwnerDrawFixed
                    T.Invalidate()
                    T.Refresh()
                End If
            ElseIf TypeOf C Is ContextMenuStrip Then
                ApplyToMenu(CType(C, ContextMenuStrip))
            ElseIf TypeOf C Is GroupBox Then
                Dim T As GroupBox = CType(C, GroupBox)

                T.ForeColor = ControlFG
                T.BackColor = ControlBG
            Else
                ' Fallback for all other controls. Colours are compared by ARGB, so a colour equal
                ' to the system value matches even when it is not the named system colour. A
                ' control left at ControlText gets MenuFG, and any other colour, including one set
                ' by an earlier pass, gets TextFG.
                If C.ForeColor.ToArgb = SystemColors.WindowText.ToArgb Then
                    C.ForeColor = TextFG
                ElseIf C.ForeColor.ToArgb = SystemColors.ControlText.ToArgb Then
                    C.ForeColor = MenuFG
                Else
                    C.ForeColor = TextFG
                End If

                ' Every control that reaches the fallback takes the control background, whatever
                ' its previous colour.
                C.BackColor = ControlBG
            End If
        Catch ex As Exception
            cLog.AddAction(ex, System.Reflection.MethodBase.GetCurrentMethod)
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Layout is suspended while the draw mode and handler change, then resumed after the Try even
    ''' if it failed.
    ''' </summary>
    Private Sub ApplyToTabControl(T As TabControl)
        ' Apply theme to tabs

        T.SuspendLayout()

        Try
            ' A non-empty active-tab colour turns on owner drawing. RemoveHandler before
            ' AddHandler keeps exactly one PaintTabControl subscription, however many times
            ' SetTheme runs.
            If Colour(ColourNamesBase.ColourNames.TabHeaderActiveBG) <> Color.Empty Then
                T.DrawMode = TabDrawMode.OwnerDrawFixed
                RemoveHandler T.DrawItem, AddressOf PaintTabControl
                AddHandler T.DrawItem, AddressOf PaintTabControl
            Else
                RemoveHandler T.DrawItem, AddressOf PaintTabControl
            End If
        Catch ex As Exception

        End Try

        T.ResumeLayout()
    End Sub

    ''' <summary>
    ''' Colours are read at paint time, so a changed theme shows on the next repaint without
    ''' rehooking. Although DrawItem is raised per tab, each call repaints the whole strip.
    ''' </summary>
    Private Sub PaintTabControl(sender As Object, e As DrawItemEventArgs)
        ' Repaint tabs to use theme colours

        Dim T As TabControl = CType(sender, TabControl)

        Try
            T.SuspendLayout()
            Dim HighlightBG As Color = Colour(ColourNamesBase.ColourNames.TabHeaderActiveBG)
            Dim InactiveBG As Color = Colour(ColourNamesBase.ColourNames.TabHeaderInactiveBG)
            Dim TextFG As Color = Colour(ColourNamesBase.ColourNames.TabHeaderFG)
            Dim ControlBG As Color = Colour(ColourNamesBase.ColourNames.ControlBG)
            Dim P As TabPage = T.TabPages(e.Index)
            Dim PRect As Rectangle = T.GetTabRect(e.Index)
            Const BorderWidth As Integer = 1
            Dim MyBrush As New SolidBrush(TextFG)
            Dim Format As New StringFormat()

            Format.Alignment = StringAlignment.Center
            Format.LineAlignment = StringAlignment.Center
            ' Fills the whole control with the control background first, so the area beside the
            ' tab headers matches the theme.
            e.Graphics.FillRectangle(New SolidBrush(ControlBG), 0, 0, T.Width, T.Height)

            Dim _TabRect As Rectangle
            Dim SelectedIndex As Integer

            SelectedIndex = T.SelectedIndex

            ' Get the real bounds for the tab rectangle.
            For i As Integer = 0 To T.TabCount - 1
                _TabRect = T.GetTabRect(i)

                If i = SelectedIndex Then
                    e.Graphics.FillRectangle(New SolidBrush(HighlightBG), _TabRect)
                    e.Graphics.DrawRectangle(New Pen(HighlightBG, BorderWidth), _TabRect)
                Else
                    e.Graphics.FillRectangle(New SolidBrush(InactiveBG), _TabRect)
                    e.Graphics.DrawRectangle(New Pen(InactiveBG, BorderWidth), _TabRect)
                End If

                ' The tab caption is drawn centred in its rectangle in the tab header text colour.
                e.Graphics.DrawString(T.TabPages(i).Text, e.Font, MyBrush, _TabRect, Format)
            Next

            ' Only the text brush is disposed here; the brushes and pens created inside the loop
            ' are not.
            MyBrush.Dispose()
        Catch ex As Exception

        End Try
        T.ResumeLayout()
    End Sub

    ''' <summary>
    ''' Submenus are coloured first, then the strip itself.
    ''' </summary>
    Private Sub ApplyToMenu(M As ToolStrip)
        ' Theme for menu bar or standalone menu
        Dim FG As Color = Colour(ColourNamesBase.ColourNames.MenuFG)
        Dim BG As Color = Colour(ColourNamesBase.ColourNames.MenuBG)

        Try
            For Each MN As ToolStripItem In M.Items
                If TypeOf MN Is ToolStripMenuItem Then
                    ApplyToSubmenus(CType(MN, ToolStripMenuItem))
                End If
            Next

            M.ForeColor = FG

            ' A background equal to the default menu colour is replaced with Nothing, which for a
            ' Color is Color.Empty. The strip then falls back to its default background instead of
            ' holding a fixed one.
            If BG.ToArgb = DefaultMenuBG.ToArgb Then
                M.BackColor = Nothing
            Else
                M.BackColor = BG
            End If
        Catch ex As Exception
            cLog.AddAction(ex, System.Reflection.MethodBase.GetCurrentMethod)
        End Try
    End Sub

    ''' <summary>
    ''' Recurses through drop-down items. Separators get the custom paint handler, other non-menu
    ''' items get plain fore and back colours, and the item itself is coloured last using the same
    ''' default-menu rule as ApplyToMenu.
    ''' </summary>
    Private Sub ApplyToSubmenus(T As ToolStripMenuItem)
        ' Recursive function to colour submenus
        Dim FG As Color = Colour(ColourNamesBase.ColourNames.MenuFG)
        Dim BG As Color = Colour(ColourNamesBase.ColourNames.MenuBG)

        Try
            ' P is not typed, so the TypeOf checks below decide how each drop-down entry is
            ' handled.
            For Each P In T.DropDownItems
                If TypeOf P Is ToolStripMenuItem Then
                    ApplyToSubmenus(CType(P, ToolStripMenuItem))
                ElseIf TypeOf P Is ToolStripItem Then
                    If TypeOf P Is ToolStripSeparator Then
                        ApplyToSeparator(CType(P, ToolStripSeparator))
                    Else
                        ApplyToToolStrip(CType(P, ToolStripItem))
                    End If
                End If
            Next

            T.ForeColor = FG

            If BG.ToArgb = DefaultMenuBG.ToArgb Then
                T.BackColor = Nothing
            Else
                T.BackColor = BG
            End If
        Catch ex As Exception
            cLog.AddAction(ex, System.Reflection.MethodBase.GetCurrentMethod)
        End Try
    End Sub

    Private Sub ApplyToToolStrip(T As ToolStripItem)
        ' Theme menu bar and Menu strip items
        Dim FG As Color = Colour(ColourNamesBase.ColourNames.MenuFG)
        Dim BG As Color = Colour(ColourNamesBase.ColourNames.MenuBG)

        Try
            T.ForeColor = FG

            If BG.ToArgb = DefaultMenuBG.ToArgb Then
                T.BackColor = Nothing
            Else
                T.BackColor = BG
            End If
        Catch ex As Exception
            cLog.AddAction(ex, System.Reflection.MethodBase.GetCurrentMethod)
        End Try
    End Sub

    Private Sub ApplyToSeparator(T As ToolStripSeparator)
        ' Update separators in theme
        Try
            ' Removing the handler before adding it keeps one PaintSeparator subscription across
            ' repeated theme passes.
            RemoveHandler T.Paint, AddressOf PaintSeparator
            AddHandler T.Paint, AddressOf PaintSeparator
        Catch ex As Exception
            cLog.AddAction(ex, System.Reflection.MethodBase.GetCurrentMethod)
        End Try
    End Sub

    ''' <summary>
    ''' Paints the separator background, then draws a line in the unfocused selected-row text
    ''' colour. The line runs from x = 30 to four pixels short of the right edge at half height. For
    ''' example, a 200 by 5 separator gets a line from 30 to 196 at y = 2, because CInt rounds 2.5
    ''' to the even value.
    ''' </summary>
    Private Sub PaintSeparator(sender As Object, e As PaintEventArgs)
        ' Repaint separator with theme colours
        Dim HighlightBG As Color = Colour(ColourNamesBase.ColourNames.SelectedRowUnfocusedBG)
        Dim HighlightFG As Color = Colour(ColourNamesBase.ColourNames.SelectedRowUnfocusedFG)
        Dim TextFG As Color = Colour(ColourNamesBase.ColourNames.MenuFG)
        Dim BG As Color = Colour(ColourNamesBase.ColourNames.MenuBG)
        Dim T As ToolStripSeparator = CType(sender, ToolStripSeparator)

        If BG = DefaultMenuBG Then
            ' Color.Empty has zero alpha, so this fill paints nothing visible and the default menu
            ' background stays as drawn.
            e.Graphics.FillRectangle(New SolidBrush(Color.Empty), 0, 0, T.Width, T.Height)
        Else
            e.Graphics.FillRectangle(New SolidBrush(BG), 0, 0, T.Width, T.Height)
        End If

        e.Graphics.DrawLine(New Pen(HighlightFG), 30, CInt(T.Height / 2), T.Width - 4, CInt(T.Height / 2))
    End Sub

    ''' <summary>
    ''' Private overload chosen by ApplyToControls for list views. Background colours are always
    ''' replaced, while text colours change only when Force is set or the text is still the system
    ''' WindowText. This keeps per-item colours the program set itself.
    ''' </summary>
    Private Sub SetTheme(L As ListView)
        Dim BG As Color = Colour(ColourNamesBase.ColourNames.FieldBG)
        Dim FG As Color = Colour(ColourNamesBase.ColourNames.TextFG)

        Try
            For Each I As ListViewItem In L.Items
                ' When an item uses one style for all sub-items, only the item is coloured;
                ' otherwise each sub-item is coloured on its own.
                If I.UseItemStyleForSubItems Then
                    If Force Or I.ForeColor = SystemColors.WindowText Then I.ForeColor = FG
                    I.BackColor = BG
                Else
                    For Each P As ListViewItem.ListViewSubItem In I.SubItems
                        If Force Or P.ForeColor = SystemColors.WindowText Then P.ForeColor = FG
                        P.BackColor = BG
                    Next
                End If
            Next

            L.ForeColor = FG
            L.BackColor = BG
        Catch ex As Exception
            cLog.AddAction(ex, System.Reflection.MethodBase.GetCurrentMethod)
        End Try
    End Sub

    ''' <summary>
    ''' Output order is the opening tag, the theme name, one element per colour in registration
    ''' order, the Fields block, and the closing tag. CreateFromXML reads this layout back.
    ''' </summary>
    Private Function DataAsXML() As String Implements ITheme.DataAsXML
        ' Data in this class as an XML string
        Dim X As New System.Text.StringBuilder

        X.AppendLine(OpenTag)
        X.AppendLine(cXML.Enclose(ThemeName, "ThemeName"))

        For Each C As ThemeItem In colColours
            X.AppendLine(cXML.EncloseColour(C.Color, C.Name))
        Next

        X.AppendLine(Fields.DataAsXML)
        X.AppendLine(CloseTag)

        Return X.ToString()
    End Function

    ''' <summary>
    ''' Returns False and changes nothing for an empty string. A null string throws on Length, which
    ''' is caught, logged and also returns False.
    ''' </summary>
    Public Function CreateFromXML(XML As String) As Boolean Implements ITheme.CreateFromXML
        Dim Result As Boolean = False

        Try
            If XML.Length > 0 Then
                ThemeName = cXML.Extract(XML, "ThemeName")

                ' Only registered colour names are read. An entry whose tag is absent keeps its
                ' current colour, and tags for unknown names are ignored.
                For Each C As ThemeItem In colColours
                    If cXML.ContainsTag(XML, C.Name) Then
                        C.Color = cXML.ExtractColour(XML, C.Name)
                    End If
                Next

                ' Fields are read from the same text, so custom colour values round-trip along
                ' with the colours.
                Fields.CreateFromXML(XML, True)
                Result = True
            End If
        Catch ex As Exception
            cLog.AddAction(ex, System.Reflection.MethodBase.GetCurrentMethod)
        End Try

        Return Result
    End Function

    Public Overridable Function LoadTheme(Filename As String) As Boolean Implements ITheme.LoadTheme
        Try
            ' Load the theme from a file
            Dim XML As String

            ' Strips one copy of a doubled extension. The suffix is 16 characters and 8 are
            ' removed, so "Dark.SJTheme.SJTheme" becomes "Dark.SJTheme".
            If Filename.EndsWith(".SJTheme.SJTheme") Then
                Filename = Filename.Substring(0, Filename.Length - 8)
            End If

            XML = cFile.ReadAsciiForcedF(Filename)
            ' ThemeFileRoot is set from the path before parsing, so it changes even if the content
            ' then fails to load.
            ThemeFileRoot = cFile.FileRootExPath(Filename)

            Return CreateFromXML(XML)
        Catch ex As Exception
            cLog.AddAction(ex, System.Reflection.MethodBase.GetCurrentMethod)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns whatever WriteAsciiForced reports. An exception is logged and returns False.
    ''' </summary>
    Public Overridable Function SaveTheme(Filename As String) As Boolean Implements ITheme.SaveTheme
        ' Save theme to XML file
        Try
            Return cFile.WriteAsciiForced(Filename, DataAsXML())
        Catch ex As Exception
            cLog.AddAction(ex, System.Reflection.MethodBase.GetCurrentMethod)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Both the getter and the setter look the entry up by name in colColours. The typed colour
    ''' properties and the painting code all read through here.
    ''' </summary>
    Public Property Colour(ByVal ColourName As String) As Color Implements ITheme.Colour
        Get
            Return colColours.ByKey(ColourName).Color
        End Get
        Set(value As Color)
            colColours.ByKey(ColourName).Color = value
        End Set
    End Property

    ''' <summary>
    ''' The base theme supplies no icons and returns Nothing. Derived themes can override this
    ''' property to return bitmaps.
    ''' </summary>
    Public Overridable ReadOnly Property LargeIcon(IconName As String) As Bitmap
        Get
            Return Nothing
        End Get
    End Property

    Public Overridable ReadOnly Property SmallIcon(IconName As String) As System.Drawing.Bitmap Implements ITheme.SmallIcon
        Get
            Return Nothing
        End Get
    End Property
End Class
