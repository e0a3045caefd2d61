' Stand-in for the maker's web site, which cannot be reached from here. It is not the site: it
' serves the files of a folder over HTTP on 127.0.0.1, so that the update check's version file,
' details page and installer, and the help pages, are fetched for real. Point yLaunch2 at it with
' the WebRoot setting in yLaunch.ini (see README).

''' <summary>
''' Serves the files under a folder at http://127.0.0.1:port/; a missing file gives 404.
''' </summary>
Public Class clsLorbetoWeb
    Implements IDisposable

    Private mvarListener As New HttpListener
    Private mvarFolder As String

    Public ReadOnly Property Root As String

    Public Sub New(Folder As String, Port As Integer)
        mvarFolder = Path.GetFullPath(Folder)
        Root = "http://127.0.0.1:" & Port & "/"
        mvarListener.Prefixes.Add(Root)
        mvarListener.Start()
        mvarListener.BeginGetContext(AddressOf Answer, Nothing)
    End Sub

    Private Sub Answer(Result As IAsyncResult)
        Dim Context As HttpListenerContext
        Try
            Context = mvarListener.EndGetContext(Result)
            mvarListener.BeginGetContext(AddressOf Answer, Nothing)
        Catch ex As Exception
            Exit Sub ' stopped
        End Try
        Using Response As HttpListenerResponse = Context.Response
            Dim Filename As String = Path.GetFullPath(Path.Combine(mvarFolder, Uri.UnescapeDataString(Context.Request.Url.AbsolutePath).TrimStart("/"c)))
            If Filename.StartsWith(mvarFolder) AndAlso File.Exists(Filename) Then
                Dim Data() As Byte = File.ReadAllBytes(Filename)
                Response.ContentLength64 = Data.Length
                Response.OutputStream.Write(Data, 0, Data.Length)
            Else
                Response.StatusCode = 404
            End If
        End Using
        Console.WriteLine(Context.Request.HttpMethod & " " & Context.Request.Url.AbsolutePath & " " & Context.Response.StatusCode)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If mvarListener.IsListening Then mvarListener.Stop()
    End Sub
End Class

''' <summary>
''' mono LorbetoWeb.exe folder [port]: serves folder on 127.0.0.1 (port 8080 by default) until
''' Enter is pressed.
''' </summary>
Public Module modLorbetoWeb
    Public Sub Main(Args() As String)
        Using Web As New clsLorbetoWeb(Args(0), If(Args.Length > 1, CInt(Args(1)), 8080))
            Console.WriteLine("Serving " & Args(0) & " at " & Web.Root & "; press Enter to stop.")
            Console.ReadLine()
        End Using
    End Sub
End Module
