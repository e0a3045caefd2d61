''' <summary>
''' Hosts each of the library's controls once, with a theme applied: an SJList with a header
''' and rows (one with an icon from the example's icon resources), the two scrollbars, an
''' SJTabControl with three tabs and a RichTextBoxUndo.
''' </summary>
Public Class frmExample
    Inherits Form

    Public lstRows As New SJList
    Public sbHorizontal As New SJScrollbar
    Public sbVertical As New SJScrollbarV
    Public tabPages As New SJTabControl
    Public txtUndo As New RichTextBoxUndo
    Public Theme As New clsThemeNew

    Public Sub New()
        Text = "LibLorbetoControls example"
        ClientSize = New Size(640, 420)

        lstRows.SetBounds(8, 8, 300, 200)
        lstRows.IconResource = New Resources.ResourceManager("ControlsExample.Icons", GetType(frmExample).Assembly)
        lstRows.AllowMultiSelect = True
        lstRows.AllowUserSorting = True
        lstRows.SetHeader({"Name", "Size"})
        For i As Integer = 1 To 30
            lstRows.Add("key" & i, "Row " & i, (i * 7 Mod 31).ToString())
        Next
        lstRows.Items(0).ImageKey = "star"
        lstRows.Add("Row without key")

        sbHorizontal.Orientation = Orientation.Horizontal
        sbHorizontal.SetBounds(8, 216, 300, 16)
        sbVertical.SetBounds(316, 8, 16, 224)
        tabPages.SetBounds(340, 8, 292, 224)
        txtUndo.SetBounds(8, 240, 624, 172)
        Controls.AddRange({lstRows, sbHorizontal, sbVertical, tabPages, txtUndo})
    End Sub

    Private Sub frmExample_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        tabPages.TabCount = 3
        Theme.SetTheme(Me)
    End Sub
End Class
