Imports LibLorbetoControls
Imports LibLorbetoControls.ColourNamesBase

''' <summary>
''' Themes as the example applies, saves, loads and lists them.
''' </summary>
Public Class ThemeTests

    ''' <summary>
    ''' Each control type takes its own colour name: text, list and combo boxes take FieldBG,
    ''' buttons take ButtonBG and are switched to a flat style, the horizontal bar's channel takes
    ''' ScrollbarChannelBG, the vertical bar's back takes ControlBG, and the form takes FormBG.
    ''' </summary>
    <Fact>
    Public Sub SetThemeColoursEachControlByTypeAndResetReturnsTheDefaults()
        Using Example = ShowExample()
            Dim Theme = Example.Theme
            Theme.Colour(ColourNames.FieldBG) = Color.Honeydew
            Theme.Colour(ColourNames.ButtonBG) = Color.Red
            Theme.Colour(ColourNames.ScrollbarChannelBG) = Color.Navy
            Theme.Colour(ColourNames.ControlBG) = Color.Olive
            Theme.Colour(ColourNames.FormBG) = Color.Plum
            Theme.SetTheme(Example)
            Assert.Equal(Color.Honeydew, Example.txtUndo.BackColor)
            Assert.Equal(Color.Honeydew, Example.lstRows.BackColor)
            Assert.Equal(Color.Honeydew, Example.cmbThemes.BackColor)
            Assert.Equal(Color.Red, Example.cmdSaveTheme.BackColor)
            Assert.Equal(FlatStyle.Flat, Example.cmdSaveTheme.FlatStyle)
            Assert.Equal(Color.Navy, Example.sbHorizontal.ChannelColor)
            Assert.Equal(Color.Olive, Example.sbVertical.BackColor)
            Assert.Equal(Color.Plum, Example.BackColor)

            ' The reset button must restore both the painted controls and the Theme object's own
            ' stored colours, which is why ButtonBG is read back from Theme itself below.
            Example.cmdResetTheme.PerformClick()
            Assert.Equal(Theme.DefaultColour(ColourNames.FieldBG), Example.txtUndo.BackColor)
            Assert.Equal(Theme.DefaultColour(ColourNames.FormBG), Example.BackColor)
            Assert.Equal(Theme.DefaultColour(ColourNames.ButtonBG), Theme.Colour(ColourNames.ButtonBG))
            Assert.NotEqual(Color.Red, Example.cmdSaveTheme.BackColor)
        End Using
    End Sub

    <Fact>
    Public Sub SavedThemeLoadsBackKeepingColoursWhoseTagIsMissing()
        ' A folder named by a fresh GUID keeps this run's theme file apart from any other test's
        ' files.
        Dim Folder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Folder)
        Dim Saved As New clsThemeNew With {.ThemeName = "Sea"}
        Saved.Colour(ColourNames.MenuBG) = Color.Teal
        Saved.Colour(ColourNames.TextFG) = Color.Navy
        ' Only two custom colours are set as an array, then slot 3 is written past that end; the
        ' checks below expect 33 back from slot 3 and 0 from the unset slot 4.
        Saved.CustomColours = {11, 22}
        Saved.CustomColour(3) = 33
        Dim Filename As String = modThemeSubs.GenerateThemeFile(Folder, "Sea")
        ' GenerateThemeFile adds the ".SJTheme" extension once; a name that already ends in it
        ' gives back the same path, as the next line checks.
        Assert.Equal(Path.Combine(Folder, "Sea.SJTheme"), Filename)
        Assert.Equal(Filename, modThemeSubs.GenerateThemeFile(Folder, "Sea.SJTheme"))
        Assert.True(Saved.SaveTheme(Filename))
        Dim XML As String = File.ReadAllText(Filename)
        ' The file may begin with a byte-order mark, so it is trimmed before the root element is
        ' checked.
        Assert.StartsWith("<Theme>", XML.TrimStart(ChrW(&HFEFF)))
        Assert.Contains("<ThemeName>Sea</ThemeName>", XML)
        ' Colours are written as the integer text of ToArgb, e.g. the MenuBG element holds
        ' Color.Teal.ToArgb().
        Assert.Contains("<MenuBG>" & Color.Teal.ToArgb() & "</MenuBG>", XML)
        ' Removing the TextFG element checks that a tag missing from the file leaves the loading
        ' theme's own value in place.
        File.WriteAllText(Filename, XML.Replace("<TextFG>" & Color.Navy.ToArgb() & "</TextFG>", ""))

        Dim Loaded As New clsThemeNew
        Loaded.Colour(ColourNames.TextFG) = Color.Maroon
        ' The name is handed over with the extension doubled ("Sea.SJTheme.SJTheme"), yet loading
        ' must succeed and ThemeFileRoot must come back as "Sea".
        Assert.True(Loaded.LoadTheme(Filename & ".SJTheme"))
        Assert.Equal("Sea", Loaded.ThemeName)
        Assert.Equal("Sea", Loaded.ThemeFileRoot)
        ' ARGB integers are compared because a colour rebuilt from an integer does not equal the
        ' named Color.Teal under Color's own equality.
        Assert.Equal(Color.Teal.ToArgb(), Loaded.Colour(ColourNames.MenuBG).ToArgb())
        Assert.Equal(Color.Maroon, Loaded.Colour(ColourNames.TextFG))
        Assert.Equal({11, 22}, Loaded.CustomColours)
        Assert.Equal(33, Loaded.CustomColour(3))
        Assert.Equal(0, Loaded.CustomColour(4))
    End Sub

    ''' <summary>
    ''' ShowExample gives the example a fresh theme folder, so at start the bundled "Plain" theme is
    ''' the only file there and the only item listed.
    ''' </summary>
    <Fact>
    Public Sub ThemeBoxCopiesBundledThemesOnceAndAppliesTheChosenOne()
        Using Example = ShowExample()
            Dim Copied As String = Path.Combine(Example.ThemeFolder, "Plain.SJTheme")
            Assert.Equal({"Plain"}, Example.cmbThemes.Items.Cast(Of String))
            Assert.True(File.Exists(Copied))

            Example.Theme.ThemeName = "Mine"
            Example.Theme.Colour(ColourNames.FormBG) = Color.Plum
            Example.cmdSaveTheme.PerformClick()
            ' This edit to the copied file lets the checks below tell it apart; had the refill
            ' copied the bundled theme again, the Honeydew field colour would be lost.
            File.WriteAllText(Copied, File.ReadAllText(Copied).Replace("<FieldBG>-1</FieldBG>", "<FieldBG>" & Color.Honeydew.ToArgb() & "</FieldBG>"))
            modThemeSubs.FillThemeCombo(Example.cmbThemes, Example.ThemeFolder)
            Assert.Equal({"Mine", "Plain"}, Example.cmbThemes.Items.Cast(Of String))

            ' Setting SelectedItem loads and applies the chosen theme: the Plum set in memory is
            ' replaced by the file's FormBG and not merged with it.
            Example.cmbThemes.SelectedItem = "Plain"
            Assert.Equal("Plain", Example.Theme.ThemeName)
            Assert.Equal(Color.Honeydew.ToArgb(), Example.txtUndo.BackColor.ToArgb())
            Assert.Equal(Example.Theme.DefaultColour(ColourNames.FormBG).ToArgb(), Example.BackColor.ToArgb())
        End Using
    End Sub
End Class
