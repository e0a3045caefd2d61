Namespace LibLorbetoWin

    ''' <summary>
    ''' Links to the maker's web site: its pages and the files the update check reads. The
    ''' setting WebRoot (in the program's ini file) points them at another server.
    ''' </summary>
    Public Class clsWww

        Private Const LorbetoCom As String = "https://www.lorbeto.com/"

        ''' <summary>
        ''' Where the site's files are: WebRoot from the settings, else the maker's site.
        ''' </summary>
        Public ReadOnly Property WebRoot As String
            Get
                Dim Root As String = Globals.cSettings.GetSetting("WebRoot", LorbetoCom)
                If Not Root.EndsWith("/") Then Root &= "/"
                Return Root
            End Get
        End Property

        ''' <summary>
        ''' Opens a page of the site in the desktop's browser.
        ''' </summary>
        Public Sub VisitLorbetoCom(Page As String)
            Globals.cFile.RunFile(WebRoot & Page)
        End Sub

        ''' <summary>
        ''' The file that holds the published version of a program, e.g. updates/yLaunch2Version.txt.
        ''' The program's installers lie in the same folder.
        ''' </summary>
        Public Function GenVersionLink(ProgName As String, Beta As Boolean) As String
            Return WebRoot & "updates/" & ProgName & If(Beta, "Beta", "") & "Version.txt"
        End Function

        ''' <summary>
        ''' The page that tells what the published version brings.
        ''' </summary>
        Public Function GenDetailsLink(ProgName As String, Beta As Boolean) As String
            Return WebRoot & "updates/" & ProgName & If(Beta, "Beta", "") & "Details.txt"
        End Function
    End Class
End Namespace
