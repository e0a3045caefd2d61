''' <summary>
''' The controls as the example program hosts them.
''' </summary>
Public Class ExampleTests

    Private Function ShowExample() As ControlsExample.frmExample
        Dim Example As New ControlsExample.frmExample
        Example.Show()
        Application.DoEvents()
        Return Example
    End Function

    <Fact>
    Public Sub ListHoldsHeaderAndRowsAndDeletesByKeyAndIndex()
        Using Example = ShowExample()
            Dim List = Example.lstRows
            Assert.Equal(30, List.RowCount)
            Assert.Equal("Row 1", List.Items(0).Cells(0).Text)
            Assert.NotNull(List.Items(0).Cells(0).Icon)
            Assert.True(List.DeleteRow("key2"))
            Assert.True(List.DeleteRow(0))
            Assert.Equal(28, List.RowCount)
            Assert.Equal("Row 3", List.Items(0).Cells(0).Text)
        End Using
    End Sub
End Class
