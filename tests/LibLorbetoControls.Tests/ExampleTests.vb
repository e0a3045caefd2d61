Imports LibLorbetoControls.CustomControls

''' <summary>
''' The controls as the example program hosts them.
''' </summary>
Public Class ExampleTests

    Private Function Display(List As SJList) As PictureBox
        Return AllControls(List).OfType(Of PictureBox).Single()
    End Function

    ''' <summary>
    ''' A Y in the list's display that lies on the row at this index.
    ''' </summary>
    Private Function RowY(List As SJList, Index As Integer) As Integer
        Dim Y As Integer = Enumerable.Range(0, Display(List).Height).First(Function(P) List.RowIndexAt(P) = Index)
        Return Y + 3
    End Function

    Private Sub ClickRow(List As SJList, Index As Integer)
        Raise(List, "PicDisplay_MouseDown", Mouse(5, RowY(List, Index)), Display(List))
        Raise(List, "PicDisplay_MouseUp", Mouse(5, RowY(List, Index)), Display(List))
    End Sub

    ''' <summary>
    ''' The rows as the display shows them now.
    ''' </summary>
    Private Function Drawn(List As SJList) As Byte()
        Using Stream As New MemoryStream
            Display(List).BackgroundImage.Save(Stream, Drawing.Imaging.ImageFormat.Png)
            Return Stream.ToArray()
        End Using
    End Function

    Private Function FirstCells(List As SJList) As String()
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
            List.Items(2).Tag = "third"

            ClickRow(List, 2)
            Assert.Equal({"key3"}, List.SelectedKeys())
            Assert.Equal({"third"}, List.SelectedTags())
            Assert.Equal(1, Changes)

            Raise(List, "SJList_KeyDown", New KeyEventArgs(Keys.Down))
            Assert.Equal({"key4"}, List.SelectedKeys())
            Assert.Equal(3, List.FocusedIndex)
            Assert.Equal(2, Changes)

            ' Shift held on the keyboard (pressed on the display's own X server) extends it.
            Cursor.Position = Display(List).PointToScreen(New Point(5, RowY(List, 3)))
            Process.Start("xdotool", "keydown shift").WaitForExit()
            Application.DoEvents()
            Raise(List, "SJList_KeyDown", New KeyEventArgs(Keys.Down))
            Process.Start("xdotool", "keyup shift").WaitForExit()
            Application.DoEvents()
            Assert.Equal({"key4", "key5"}, List.SelectedKeys())

            Cursor.Position = Display(List).PointToScreen(New Point(5, RowY(List, 1)))
            Raise(List, "PicDisplay_MouseDoubleClick", Mouse(5, RowY(List, 1)), Display(List))
            Assert.Equal(1, DoubleClicked)
            Assert.Equal(1, List.FocusedIndex)
        End Using
    End Sub

    <Fact>
    Public Sub HeaderClickSortsUpThenDownAndTheWheelScrolls()
        Using Example = ShowExample()
            Dim List = Example.lstRows
            Dim InSize = Enumerable.Range(0, Display(List).Width).Where(Function(X) CInt(List.GetType().GetMethod("ColIndexAt", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(List, {X})) = 1)
            Dim SizeX As Integer = (InSize.First() + InSize.Last()) \ 2
            Raise(List, "PicDisplay_MouseDown", Mouse(SizeX, 3), Display(List))
            Dim Sizes = Enumerable.Range(0, List.RowCount).Select(Function(i) CInt(List.Items(i).Cells(1).Text)).ToArray()
            Assert.Equal(Sizes.OrderBy(Function(S) S), Sizes)
            Raise(List, "PicDisplay_MouseDown", Mouse(SizeX, 3), Display(List))
            Sizes = Enumerable.Range(0, List.RowCount).Select(Function(i) CInt(List.Items(i).Cells(1).Text)).ToArray()
            Assert.Equal(Sizes.OrderByDescending(Function(S) S), Sizes)

            Dim Top As clsRow = List.TopItem()
            Dim Before = Drawn(List)
            Raise(List, "PicDisplay_MouseWheel", Mouse(5, 30, -120), Display(List))
            Assert.NotSame(Top, List.TopItem())
            Assert.NotEqual(Before, Drawn(List))
            Raise(List, "SJList_MouseWheel", Mouse(5, 30, 120))
            Assert.Same(Top, List.TopItem())
            Assert.Equal(Before, Drawn(List))
        End Using
    End Sub

    <Fact>
    Public Sub ListDeletesRowsByRowKeyAndIndexKeyedOrNot()
        Using Example = ShowExample()
            Dim List = Example.lstRows
            Assert.Equal(31, List.RowCount)
            Assert.Equal("Row 1", List.Items(0).Cells(0).Text)
            Assert.NotNull(List.Items(0).Cells(0).Icon)
            Assert.True(List.DeleteRow(List.Items(30)))
            Assert.True(List.DeleteRow("key2"))
            Assert.True(List.DeleteRow(0))
            Assert.False(List.DeleteRow("key2"))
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
            List.MakeTop(10)
            ClickRow(List, 12)
            Dim Place As New clsListPos(List)
            List.ClearRows()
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
            Bar.Maximum = 100
            Bar.LargeChange = 10
            Bar.Value = 0
            Dim Arrow As Integer = Bar.UpArrowImage.Height

            Press(Bar, 5, Arrow \ 2)
            Assert.Equal(0, Bar.Value)
            Assert.Equal(0, Changes)
            Press(Bar, 5, Bar.Height - Arrow \ 2)
            Assert.Equal(1, Bar.Value)
            Press(Bar, 5, Bar.Height - Arrow - 3)
            Assert.Equal(11, Bar.Value)
            Assert.Equal(2, Changes)

            Bar.Value = 500
            Assert.Equal(91, Bar.Value)
            Bar.Value = 0
            Cursor.Position = Bar.PointToScreen(New Point(5, Arrow + 2))
            Raise(Bar, "CustomScrollbar_MouseDown", Mouse(5, Arrow + 2))
            ' The pointer's own move to the thumb arrives first, as it would when dragging.
            Application.DoEvents()
            Raise(Bar, "CustomScrollbar_MouseMove", Mouse(5, Bar.Height))
            Raise(Bar, "CustomScrollbar_MouseUp", Mouse(5, Bar.Height))
            Assert.Equal(91, Bar.Value)
        End Using
    End Sub

    <Fact>
    Public Sub HorizontalBarStepsByArrowsChannelAndThumbWithinItsRange()
        Using Example = ShowExample()
            Dim Bar = Example.sbHorizontal
            Dim Scrolls As New List(Of ScrollEventType)
            AddHandler Bar.Scroll, Sub(S, E) Scrolls.Add(E.Type)
            Bar.Maximum = 100
            Bar.LargeChange = 10
            Bar.Value = 50
            Dim Arrow As Integer = Bar.Height ' the arrows are scaled square to the bar's thickness

            Press(Bar, Arrow \ 2, 5)
            Assert.Equal(49, Bar.Value)
            Press(Bar, Bar.Width - Arrow \ 2, 5)
            Assert.Equal(50, Bar.Value)
            Press(Bar, Arrow + 2, 5)
            Assert.Equal(40, Bar.Value)
            Assert.Equal({ScrollEventType.SmallDecrement, ScrollEventType.SmallIncrement, ScrollEventType.LargeDecrement}, Scrolls.ToArray())

            Bar.Value = -5
            Assert.Equal(Bar.Minimum, Bar.Value)
        End Using
    End Sub

    <Fact>
    Public Sub TabControlGrowsShrinksAndShowsTheClickedTab()
        Using Example = ShowExample()
            Dim Tabs = Example.tabPages
            Dim Buttons = Function() AllControls(Tabs).OfType(Of Button).ToArray()
            Dim Shown = Function() AllControls(Tabs).OfType(Of Panel).Where(Function(P) P.Tag IsNot Nothing AndAlso P.Visible).Select(Function(P) CInt(P.Tag)).ToArray()
            Assert.Equal(3, Buttons().Length)
            Tabs.TabCount = 5
            Assert.Equal(5, Buttons().Length)
            Buttons()(3).PerformClick()
            Assert.Equal({3}, Shown())
            Tabs.TabCount = 2
            Assert.Equal(2, Buttons().Length)
            Buttons()(1).PerformClick()
            Assert.Equal({1}, Shown())
        End Using
    End Sub
End Class
