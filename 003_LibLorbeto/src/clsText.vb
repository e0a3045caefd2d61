Namespace LibLorbeto

    ''' <summary>
    ''' Text helpers.
    ''' </summary>
    Public Class clsText

        ''' <summary>
        ''' Turns Windows line ends (CR LF) into LF.
        ''' </summary>
        Public Function CRLF2LF(Text As String) As String
            Return Text.Replace(vbCrLf, vbLf)
        End Function

        ''' <summary>
        ''' Turns each line end (CR LF, CR or LF) into a space.
        ''' </summary>
        Public Function CRLFToSpaces(Text As String) As String
            Return Text.Replace(vbCrLf, " ").Replace(vbCr, " ").Replace(vbLf, " ")
        End Function

        ''' <summary>
        ''' Collapses every run of spaces to one space.
        ''' </summary>
        Public Function RemoveDblSpaces(Text As String) As String
            Do While Text.Contains("  ")
                Text = Text.Replace("  ", " ")
            Loop
            Return Text
        End Function
    End Class
End Namespace
