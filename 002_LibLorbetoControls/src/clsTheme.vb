' Provides the theming contract and helpers for finding theme files. GenerateThemeFile builds a
' theme file path. FillThemeCombo first copies bundled themes from the application's Themes folder
' into a user theme folder, then lists that folder's themes in a combo box. ITheme describes a
' theme built around a collection of ThemeItem entries: named colours that each keep their
' starting value. A theme can save and load itself through a file or XML.
Imports System.Drawing
Imports System.Windows.Forms
Imports LibLorbeto
Imports LibLorbeto.Globals
Imports LibLorbetoControls.ColourNamesBase

Public Enum EditType
    None
    Inserted
    Deleted
    Backspace
End Enum

Public Module modThemeSubs
    Public Function GenerateThemeFile(ThemeFolder As String, ThemeFileRoot As String) As String

        ' The check is case-sensitive, so "Dark" and "Dark.sjtheme" both get ".SJTheme" appended,
        ' giving "Dark.SJTheme" and "Dark.sjtheme.SJTheme".
        If ThemeFileRoot.EndsWith(".SJTheme") Then
            Return IO.Path.Combine(ThemeFolder, ThemeFileRoot)
        Else
            Return IO.Path.Combine(ThemeFolder, ThemeFileRoot & ".SJTheme")
        End If

    End Function

    Public Sub FillThemeCombo(cmbThemes As Windows.Forms.ComboBox, ThemeFolder As String)
        cmbThemes.Items.Clear()
        Dim FileList As New clsCollection(Of String)
        Dim fn As String
        Dim src As String
        Dim dst As String

        src = IO.Path.Combine(Compat.App.Path, "Themes")

        ' Any error in the copy pass, including a NullReferenceException from a Nothing
        ' ThemeFolder, is swallowed so that listing still runs.
        Try
            cFile.FillFiles(src, "*.SJTheme", FileList)
            For Each fn In FileList
                fn = IO.Path.Combine(src, fn)

                ' Copying is skipped when the target is the source folder, is empty, or does not
                ' exist.
                If ThemeFolder <> src AndAlso ThemeFolder.Length > 0 AndAlso cFile.FolderExists(ThemeFolder) Then
                    dst = IO.Path.Combine(ThemeFolder, IO.Path.GetFileName(fn))
                    ' An existing file is never overwritten, so a user's edited copy of a bundled
                    ' theme survives.
                    If Not cFile.FileExists(dst) Then cFile.CopyFile(fn, dst)
                End If
            Next
        Catch ex As Exception

        End Try

        ' If the folder is empty or missing, the combo stays empty because it was cleared at the
        ' start.
        Try
            If ThemeFolder.Length > 0 AndAlso cFile.FolderExists(ThemeFolder) Then
                FileList.Clear()
                cFile.FillFiles(ThemeFolder, "*.SJTheme", FileList)
                For Each fn In FileList
                    cmbThemes.Items.Add(cFile.FileOnly(cFile.FileWithoutExt(fn)))
                Next
            End If
        Catch ex As Exception

        End Try
    End Sub
End Module

Public Interface ITheme


    Property ThemeName As String
    Function DefaultColour(Name As String) As Drawing.Color
    Sub Reset(F As Form)
    Sub SetTheme(F As Form)
    Property ThemeFileRoot As String
    Property CustomColours As Integer()
    Sub Add(ColourName As String, Description As String, DefaultColour As Drawing.Color, IsText As Boolean)
    ReadOnly Property SmallIcon(IconName As String) As Bitmap

    Function DataAsXML() As String
    Function CreateFromXML(XML As String) As Boolean
    Sub SetToDefault()

    Property colColours As clsCollection(Of ThemeItem)

    Property Colour(ColourName As String) As Color

    Function SaveTheme(Filename As String) As Boolean
    Function LoadTheme(Filename As String) As Boolean
End Interface

''' <summary>
''' A single named theme colour plus its description and foreground flag.
''' </summary>
Public Class ThemeItem
    Public ID As Integer
    Public Property Name As String
    ''' <summary>
    ''' For example, Name "MenuFG" and Desc "Menu text" give "MenuFG - Menu text".
    ''' </summary>
    Public ReadOnly Property NamePlusDesc As String
        Get
            Return Name & " - " & Desc
        End Get
    End Property
    Public IsFG As Boolean
    Public Color As Drawing.Color
    Public DefaultColor As Drawing.Color

    Public Property Desc As String

    Public Sub New(NextID As Integer, MyName As String, MyDesc As String, MyColor As Drawing.Color, IsForeground As Boolean)
        ID = NextID
        Name = MyName
        Color = MyColor
        IsFG = IsForeground
        ' DefaultColor starts equal to Color and keeps that value after Color is changed.
        DefaultColor = MyColor
        Desc = MyDesc


    End Sub
End Class
