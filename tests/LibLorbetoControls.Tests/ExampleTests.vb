Imports LibLorbetoControls.CustomControls

''' <summary>
''' The controls as the example program hosts them.
''' </summary>
Public Class ExampleTests

    ''' <summary>
    ''' The list's drawing surface is taken as the single PictureBox among its child controls;
    ''' Single throws if there is none or more than one, so every helper below depends on that
    ''' layout.
    ''' </summary>
    Private Function Display(List As SJList) As PictureBox
        Return AllControls(List).OfType(Of PictureBox).Single()
    End Function

    ''' <summary>
    ''' A Y in the list's display that lies on the row at this index.
    ''' </summary>
    Private Function RowY(List As SJList, Index As Integer) As Integer
        ' Scans each Y of the display from the top and keeps the first one that RowIndexAt maps to
        ' the wanted row, then moves 3 pixels down so the point lies inside the row rather than on
        ' its first line; First throws when the row is not on screen.
        Dim Y As Integer = Enumerable.Range(0, Display(List).Height).First(Function(P) List.RowIndexAt(P) = Index)
        Return Y + 3
    End Function

    Private Sub ClickRow(List As SJList, Index As Integer)
        ' A down and an up at the same point, with the display as sender, make a plain click on
        ' that row.
        Raise(List, "PicDisplay_MouseDown", Mouse(5, RowY(List, Index)), Display(List))
        Raise(List, "PicDisplay_MouseUp", Mouse(5, RowY(List, Index)), Display(List))
    End Sub

    ''' <summary>
    ''' The rows as the display shows them now.
    ''' </summary>
    Private Function Drawn(List As SJList) As Byte()
        ' Saving the display's background as PNG bytes gives a value that Assert.Equal can
        ' compare, so a test can tell whether the drawn rows changed.
        Using Stream As New MemoryStream
            Display(List).BackgroundImage.Save(Stream, Drawing.Imaging.ImageFormat.Png)
            Return Stream.ToArray()
        End Using
    End Function

    ''' <summary>
    ''' A private field, or the result of a private function without arguments, of a control.
    ''' </summary>
    Private Function Member(Target As Object, Name As String) As Integer
        ' A private instance field is tried first, and a parameterless private method of that name
        ' only when there is no field; both go through CInt, so only numeric members can be read.
        Dim Flags = Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic
        Dim Field = Target.GetType().GetField(Name, Flags)
        If Field IsNot Nothing Then Return CInt(Field.GetValue(Target))
        Return CInt(Target.GetType().GetMethod(Name, Flags).Invoke(Target, Nothing))
    End Function

    Private Function FirstCells(List As SJList) As String()
        ' The first cell's text of each row, in display order from 0 to RowCount - 1.
        Return Enumerable.Range(0, List.RowCount).Select(Function(i) List.Items(i).Cells(0).Text).ToArray()
    End Function

    <Fact>
    Public Sub ListSelectsByClickAndKeysAndRaisesItsEvents()
        Using Example = ShowExample()
            Dim List = Example.lstRows
            Dim Changes As Integer = 0
            Dim DoubleClicked As Integer = 0
            AddHandler List.SelectedIndexChanged, Sub() Changes += 1
            AddHandler List.MouseDoubleclick, Sub() DoubleClicked += 1
            ' A tag on index 2 lets SelectedTags be checked against the same row that SelectedKeys
            ' reports.
            List.Items(2).Tag = "third"

            ' The example adds key1 at index 0, so clicking index 2 selects key3 and raises one
            ' SelectedIndexChanged.
            ClickRow(List, 2)
            Assert.Equal({"key3"}, List.SelectedKeys())
            Assert.Equal({"third"}, List.SelectedTags())
            Assert.Equal(1, Changes)

            ' Down moves both selection and focus to index 3, key4, and counts as a second change.
            Raise(List, "SJList_KeyDown", New KeyEventArgs(Keys.Down))
            Assert.Equal({"key4"}, List.SelectedKeys())
            Assert.Equal(3, List.FocusedIndex)
            Assert.Equal(2, Changes)

            ' Shift held on the keyboard (pressed on the display's own X server) extends it.
            Cursor.Position = Display(List).PointToScreen(New Point(5, RowY(List, 3)))
            ' The KeyEventArgs carries only Keys.Down without a Shift modifier, so the extension
            ' must come from the key held down outside the form; WaitForExit makes sure the press
            ' has been sent before DoEvents and the Down, and the later keyup keeps Shift from
            ' leaking into the next steps.
            Process.Start("xdotool", "keydown shift").WaitForExit()
            Application.DoEvents()
            Raise(List, "SJList_KeyDown", New KeyEventArgs(Keys.Down))
            Process.Start("xdotool", "keyup shift").WaitForExit()
            Application.DoEvents()
            ' The selection at key4 extended one row down gives key4 and key5.
            Assert.Equal({"key4", "key5"}, List.SelectedKeys())

            ' The pointer and the event point are both put on row 1, so the double-click lands
            ' there whichever one is used; the double-clicked row becomes focused.
            Cursor.Position = Display(List).PointToScreen(New Point(5, RowY(List, 1)))
            Raise(List, "PicDisplay_MouseDoubleClick", Mouse(5, RowY(List, 1)), Display(List))
            Assert.Equal(1, DoubleClicked)
            Assert.Equal(1, List.FocusedIndex)

            ' A rubber band from the empty area below the rows up to the second row selects the
            ' rows it covers.
            For i As Integer = List.RowCount - 1 To 4 Step -1
                ' Deleting from the last index down to 4 keeps the lower indexes stable while it
                ' runs and leaves key1 to key4, so the display has empty space below them.
                List.DeleteRow(i)
            Next
            ' Redrawing first makes RowY and the rubber band work on the shortened list.
            List.RedrawBody()
            ' Forty pixels below a point in row 3 falls in the empty area left by the deletions.
            Dim Below As Integer = RowY(List, 3) + 40
            Raise(List, "PicDisplay_MouseDown", Mouse(5, Below), Display(List))
            Raise(List, "PicDisplay_MouseMove", Mouse(5, RowY(List, 1)), Display(List))
            Raise(List, "PicDisplay_MouseUp", Mouse(5, RowY(List, 1)), Display(List))
            ' A band from below row 3 up to row 1 covers indexes 1 to 3, which hold key2 to key4.
            Assert.Equal({"key2", "key3", "key4"}, List.SelectedKeys())
        End Using
    End Sub

    <Fact>
    Public Sub HeaderClickSortsUpThenDownAndTheWheelScrolls()
        Using Example = ShowExample()
            Dim List = Example.lstRows
            ' Every X that the private ColIndexAt maps to column 1, the Size column; the middle of
            ' that run at Y 3 hits the Size header.
            Dim InSize = Enumerable.Range(0, Display(List).Width).Where(Function(X) CInt(List.GetType().GetMethod("ColIndexAt", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(List, {X})) = 1)
            Dim SizeX As Integer = (InSize.First() + InSize.Last()) \ 2
            ' Numbers sort by their value, also with a group separator or a trailing zero.
            List.Items(1).Cells(1).Text = "1,000"
            List.Items(2).Cells(1).Text = "7.0"
            Dim Comparer As New clsRowComparer With {.SortCol = 1}
            ' Row 1's size is 1 * 7 Mod 31 = 7, and row 3 now holds 7.0, so the comparer must
            ' treat them as equal in both orders.
            Assert.Equal(0, Comparer.Compare(List.Items(0), List.Items(2)))
            Assert.Equal(0, Comparer.Compare(List.Items(2), List.Items(0)))
            ' The first header click sorts ascending; CDbl must read each Size, and 1,000 ends at
            ' index 30, the last, as every other size is at most 31.
            Raise(List, "PicDisplay_MouseDown", Mouse(SizeX, 3), Display(List))
            Dim Sizes = Enumerable.Range(0, List.RowCount).Select(Function(i) CDbl(List.Items(i).Cells(1).Text)).ToArray()
            Assert.Equal(Sizes.OrderBy(Function(S) S), Sizes)
            Assert.Equal("1,000", List.Items(30).Cells(1).Text)
            ' A second click on the same header reverses the order.
            Raise(List, "PicDisplay_MouseDown", Mouse(SizeX, 3), Display(List))
            Sizes = Enumerable.Range(0, List.RowCount).Select(Function(i) CDbl(List.Items(i).Cells(1).Text)).ToArray()
            Assert.Equal(Sizes.OrderByDescending(Function(S) S), Sizes)

            Dim Top As clsRow = List.TopItem()
            Dim Before = Drawn(List)
            ' A delta of -120 scrolls one notch down, so the top row and the drawing both change.
            Raise(List, "PicDisplay_MouseWheel", Mouse(5, 30, -120), Display(List))
            Assert.NotSame(Top, List.TopItem())
            Assert.NotEqual(Before, Drawn(List))
            ' A delta of +120 sent to the list itself scrolls back, giving the same top row object
            ' and identical bytes.
            Raise(List, "SJList_MouseWheel", Mouse(5, 30, 120))
            Assert.Same(Top, List.TopItem())
            Assert.Equal(Before, Drawn(List))
        End Using
    End Sub

    <Fact>
    Public Sub ListDeletesRowsByRowKeyAndIndexKeyedOrNot()
        Using Example = ShowExample()
            Dim List = Example.lstRows
            ' Thirty keyed rows plus one keyless row; row 1 got its icon from the star ImageKey.
            Assert.Equal(31, List.RowCount)
            Assert.Equal("Row 1", List.Items(0).Cells(0).Text)
            Assert.NotNull(List.Items(0).Cells(0).Icon)
            ' The rows after a removed keyless row are numbered anew.
            List.Add("", "Second row without key", "32")
            Dim Last As clsRow = List.Items(31)
            ' Deleting the first keyless row at index 30 shifts the second one from 31 to 30, and
            ' Last's own Index follows.
            Assert.True(List.DeleteRow(List.Items(30)))
            Assert.Equal(30, Last.Index)
            ' The second keyless row now sits at index 30 and can be deleted the same way.
            Assert.True(List.DeleteRow(List.Items(30)))
            Assert.True(List.DeleteRow("key2"))
            Assert.True(List.DeleteRow(0))
            ' key2 is already gone, so deleting it again returns False.
            Assert.False(List.DeleteRow("key2"))
            ' 32 rows minus four deletions leaves 28, so index 28 is out of range and returns
            ' False.
            Assert.False(List.DeleteRow(28))
            Assert.Equal(28, List.RowCount)
            Assert.Equal({"Row 3", "Row 4"}, FirstCells(List).Take(2))
            Assert.Equal("Row 30", FirstCells(List).Last())
        End Using
    End Sub

    <Fact>
    Public Sub ListPosKeepsTheFocusedAndTopRowsAcrossARebuild()
        Using Example = ShowExample()
            Dim List = Example.lstRows
            ' With key11 at the top, clicking index 12 focuses key13.
            List.MakeTop(10)
            ClickRow(List, 12)
            Dim Place As New clsListPos(List)
            List.ClearRows()
            ' Leaving out key5 moves key11 and key13 down to indexes 9 and 11; they are still
            ' found after Restore, so the position is restored by the rows themselves and not by
            ' their old indexes.
            For i As Integer = 1 To 30
                If i <> 5 Then List.Add("key" & i, "Row " & i, "")
            Next
            List.RedrawBody()
            Place.Restore(List)
            Assert.Equal("key13", List.FocusedItem.Key)
            Assert.Equal("key11", List.TopItem().Key)
        End Using
    End Sub

    <Fact>
    Public Sub VerticalBarStepsByArrowsChannelAndThumbWithinItsRange()
        Using Example = ShowExample()
            Dim Bar = Example.sbVertical
            Dim Changes As Integer = 0
            AddHandler Bar.ValueChanged, Sub() Changes += 1
            ' With Maximum 100 and LargeChange 10 the highest Value is 100 - 10 + 1 = 91, as the
            ' clamp below shows.
            Bar.Maximum = 100
            Bar.LargeChange = 10
            Bar.Value = 0
            Dim Arrow As Integer = Bar.UpArrowImage.Height

            ' The up arrow at 0 leaves the value alone and raises no ValueChanged.
            Press(Bar, 5, Arrow \ 2)
            Assert.Equal(0, Bar.Value)
            Assert.Equal(0, Changes)
            Press(Bar, 5, Bar.Height - Arrow \ 2)
            Assert.Equal(1, Bar.Value)
            ' Just above the down arrow is the channel below the thumb, a page step from 1 to 11.
            Press(Bar, 5, Bar.Height - Arrow - 3)
            Assert.Equal(11, Bar.Value)
            Assert.Equal(2, Changes)

            Bar.Value = 500
            Assert.Equal(91, Bar.Value)
            Bar.Value = 0
            ' The pointer is put on the thumb first and DoEvents delivers its move, so the drag
            ' starts from the thumb; dragging to the bottom stops at 91.
            Cursor.Position = Bar.PointToScreen(New Point(5, Arrow + 2))
            Raise(Bar, "CustomScrollbar_MouseDown", Mouse(5, Arrow + 2))
            ' The pointer's own move to the thumb arrives first, as it would when dragging.
            Application.DoEvents()
            Raise(Bar, "CustomScrollbar_MouseMove", Mouse(5, Bar.Height))
            Raise(Bar, "CustomScrollbar_MouseUp", Mouse(5, Bar.Height))
            Assert.Equal(91, Bar.Value)

            ' A press on the lower part of the thumb only grabs it.
            Bar.Value = 50
            ' The thumb's private top and height give a point 3 pixels above its lower edge,
            ' inside the thumb.
            Press(Bar, 5, Member(Bar, "mvarThumbTop") + Arrow + Member(Bar, "GetThumbHeight") - 3)
            Assert.Equal(50, Bar.Value)

            ' The wheel scrolls by a page and tells the host.
            Changes = 0
            ' One wheel notch up from 50 moves a page to 40 and raises ValueChanged once.
            Raise(Bar, "SJScrollbarV_MouseWheel", Mouse(5, 5, 120))
            Assert.Equal(40, Bar.Value)
            Assert.Equal(1, Changes)

            ' Arrows, channel and thumb keep to a Minimum above zero.
            Bar.Minimum = 5
            Bar.Value = 8
            ' From 8 a press in the channel above the thumb would step a page down, but it stops
            ' at Minimum 5.
            Press(Bar, 5, Arrow + 2)
            Assert.Equal(5, Bar.Value)
            Bar.Value = 50
            ' Two pixels inside the thumb's top; dragging to Y 0 stops at Minimum.
            Dim ThumbTop As Integer = Member(Bar, "mvarThumbTop") + Arrow + 2
            Cursor.Position = Bar.PointToScreen(New Point(5, ThumbTop))
            Raise(Bar, "CustomScrollbar_MouseDown", Mouse(5, ThumbTop))
            Application.DoEvents()
            Raise(Bar, "CustomScrollbar_MouseMove", Mouse(5, 0))
            Raise(Bar, "CustomScrollbar_MouseUp", Mouse(5, 0))
            Assert.Equal(5, Bar.Value)

            ' The channel colour tints the whole bar.
            Bar.ChannelColor = Color.Red
            Using Shot As New Bitmap(Bar.Width, Bar.Height)
                Bar.DrawToBitmap(Shot, New Rectangle(0, 0, Bar.Width, Bar.Height))
                ' With Value at Minimum the thumb sits at the top, so the middle pixel 2 pixels
                ' above the down arrow is channel.
                Assert.Equal(Color.Red.ToArgb(), Shot.GetPixel(Bar.Width \ 2, Bar.Height - Arrow - 2).ToArgb())
            End Using

            ' A key released on the bar reaches the host.
            Dim Released As Keys = Keys.None
            AddHandler Bar.KeyUp, Sub(S, E) Released = E.KeyCode
            ' OnKeyUp is protected, so it is called through reflection to show the KeyUp handler
            ' receives PageDown.
            Bar.GetType().GetMethod("OnKeyUp", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(Bar, {New KeyEventArgs(Keys.PageDown)})
            Assert.Equal(Keys.PageDown, Released)
        End Using
    End Sub

    <Fact>
    Public Sub HorizontalBarStepsByArrowsChannelAndThumbWithinItsRange()
        Using Example = ShowExample()
            Dim Bar = Example.sbHorizontal
            Dim Scrolls As New List(Of ScrollEventType)
            ' The recorded Scroll types show which part of the bar each press hit.
            AddHandler Bar.Scroll, Sub(S, E) Scrolls.Add(E.Type)
            Bar.Maximum = 100
            Bar.LargeChange = 10
            Bar.Value = 50
            Dim Arrow As Integer = Bar.Height ' the arrows are scaled square to the bar's thickness

            ' Left arrow 49, right arrow back to 50, then the channel left of the thumb a page
            ' down to 40.
            Press(Bar, Arrow \ 2, 5)
            Assert.Equal(49, Bar.Value)
            Press(Bar, Bar.Width - Arrow \ 2, 5)
            Assert.Equal(50, Bar.Value)
            Press(Bar, Arrow + 2, 5)
            Assert.Equal(40, Bar.Value)
            Assert.Equal({ScrollEventType.SmallDecrement, ScrollEventType.SmallIncrement, ScrollEventType.LargeDecrement}, Scrolls.ToArray())

            ' A press on the right part of the thumb only grabs it.
            Press(Bar, Member(Bar, "mvarThumbLeft") + Arrow + Member(Bar, "GetThumbWidth") - 3, 5)
            Assert.Equal(40, Bar.Value)

            ' A value below range clamps to Minimum, which is still 0 here.
            Bar.Value = -5
            Assert.Equal(Bar.Minimum, Bar.Value)
            Bar.Minimum = 5
            Bar.Value = 8
            Press(Bar, Arrow + 2, 5)
            Assert.Equal(5, Bar.Value)
        End Using
    End Sub

    <Fact>
    Public Sub TabControlGrowsShrinksAndShowsTheClickedTab()
        Using Example = ShowExample()
            Dim Tabs = Example.tabPages
            ' Both are lambdas so that each call reads the controls again after TabCount changes;
            ' Shown lists the Tag of each visible tagged panel, the index of the page on view.
            Dim Buttons = Function() AllControls(Tabs).OfType(Of Button).ToArray()
            Dim Shown = Function() AllControls(Tabs).OfType(Of Panel).Where(Function(P) P.Tag IsNot Nothing AndAlso P.Visible).Select(Function(P) CInt(P.Tag)).ToArray()
            Assert.Equal(3, Buttons().Length)
            Tabs.TabCount = 5
            Assert.Equal(5, Buttons().Length)
            ' Growing to 5 adds buttons; clicking the fourth shows page 3 alone.
            Buttons()(3).PerformClick()
            Assert.Equal({3}, Shown())
            ' Shrinking to 2 drops buttons; clicking the second shows only page 1.
            Tabs.TabCount = 2
            Assert.Equal(2, Buttons().Length)
            Buttons()(1).PerformClick()
            Assert.Equal({1}, Shown())

            ' Tabs added before the control loads follow the first tab.
            Dim Early As New LibLorbetoControls.SJTabControl With {.TabCount = 3}
            ' TabCount is set before the control is added, and DoEvents lets its load run.
            Example.Controls.Add(Early)
            Application.DoEvents()
            Dim EarlyButtons = AllControls(Early).OfType(Of Button).ToArray()
            ' Three distinct Left values mean the early buttons stand side by side rather than on
            ' top of each other.
            Assert.Equal(3, EarlyButtons.Select(Function(B) B.Left).Distinct().Count())
            EarlyButtons.Last().PerformClick()
            ' Clicking the last early tab leaves exactly one page visible.
            Assert.Equal(1, AllControls(Early).OfType(Of Panel).Where(Function(P) P.Tag IsNot Nothing AndAlso P.Visible).Count())
        End Using
    End Sub
End Class
