''' <summary>
''' Hosts each of the library's controls once, with a theme applied: an SJList with a header
''' and rows (one with an icon from the example's icon resources), the two scrollbars, an
''' SJTabControl with three tabs and a RichTextBoxUndo. The theme box lists the themes in the
''' user's theme folder (the bundled ones are copied there) and applies the one chosen; Save and
''' Reset act on the theme in use. Undo and Redo step through the RichTextBoxUndo's own history.
''' </summary>
Public Class frmExample
    Inherits Form

    Public lstRows As New SJList
    Public sbHorizontal As New SJScrollbar
    Public sbVertical As New SJScrollbarV
    Public tabPages As New SJTabControl
    Public txtUndo As New RichTextBoxUndo
    Public Theme As New clsThemeNew
    Public WithEvents cmbThemes As New ComboBox
    Public WithEvents cmdSaveTheme As New Button
    Public WithEvents cmdResetTheme As New Button
    Public WithEvents cmdUndo As New Button
    Public WithEvents cmdRedo As New Button
    Public ThemeFolder As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "ControlsExample", "Themes")

    Public Sub New()
        Text = "LibLorbetoControls example"
        ClientSize = New Size(640, 452)

        lstRows.SetBounds(8, 8, 300, 200)
        lstRows.ScrollbarWidth = 12
        lstRows.ScrollbarHeight = 12
        lstRows.Scrollbars = SJList.ShowScroll.Both
        lstRows.IconResource = New Resources.ResourceManager("ControlsExample.Icons", GetType(frmExample).Assembly)
        lstRows.AllowMultiSelect = True
        lstRows.AllowUserSorting = True
        lstRows.SetHeader({"Name", "Size"})
        For i As Integer = 1 To 30
            lstRows.Add("key" & i, "Row " & i, (i * 7 Mod 31).ToString())
        Next
        lstRows.Items(0).ImageKey = "star"
        lstRows.Add("", "Row without key", "31")

        sbHorizontal.Orientation = Orientation.Horizontal
        sbHorizontal.SetBounds(8, 216, 300, 16)
        sbHorizontal.ScrollbarHeight = 16
        sbVertical.SetBounds(316, 8, 16, 224)
        tabPages.SetBounds(340, 8, 292, 224)
        txtUndo.SetBounds(8, 240, 624, 172)
        cmbThemes.DropDownStyle = ComboBoxStyle.DropDownList
        cmbThemes.SetBounds(8, 420, 200, 24)
        cmdSaveTheme.Text = "Save theme"
        cmdSaveTheme.SetBounds(216, 420, 100, 26)
        cmdResetTheme.Text = "Reset theme"
        cmdResetTheme.SetBounds(324, 420, 100, 26)
        cmdUndo.Text = "Undo"
        cmdUndo.SetBounds(432, 420, 100, 26)
        cmdRedo.Text = "Redo"
        cmdRedo.SetBounds(540, 420, 92, 26)
        Controls.AddRange({lstRows, sbHorizontal, sbVertical, tabPages, txtUndo, cmbThemes, cmdSaveTheme, cmdResetTheme, cmdUndo, cmdRedo})
    End Sub

    Private Sub frmExample_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        tabPages.TabCount = 3
        IO.Directory.CreateDirectory(ThemeFolder)
        FillThemeCombo(cmbThemes, ThemeFolder)
        Theme.SetTheme(Me)
    End Sub

    Private Sub cmbThemes_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbThemes.SelectedIndexChanged
        Theme.LoadTheme(GenerateThemeFile(ThemeFolder, cmbThemes.Text))
        Theme.SetTheme(Me)
    End Sub

    Private Sub cmdSaveTheme_Click(sender As Object, e As EventArgs) Handles cmdSaveTheme.Click
        Theme.SaveTheme(GenerateThemeFile(ThemeFolder, Theme.ThemeName))
    End Sub

    Private Sub cmdResetTheme_Click(sender As Object, e As EventArgs) Handles cmdResetTheme.Click
        Theme.Reset(Me)
    End Sub

    Private Sub cmdUndo_Click(sender As Object, e As EventArgs) Handles cmdUndo.Click
        txtUndo.Undo()
    End Sub

    Private Sub cmdRedo_Click(sender As Object, e As EventArgs) Handles cmdRedo.Click
        txtUndo.Redo()
    End Sub
End Class
