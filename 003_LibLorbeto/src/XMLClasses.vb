Namespace LibLorbeto.XMLClasses

    ''' <summary>
    ''' Reads and writes values enclosed in XML tags: &lt;Tag&gt;Value&lt;/Tag&gt;.
    ''' </summary>
    Public Class clsXML

        Public Function Enclose(Value As String, Tag As String) As String
            Return "<" & Tag & ">" & Security.SecurityElement.Escape(Value) & "</" & Tag & ">"
        End Function

        ''' <summary>
        ''' A colour is written as its ARGB number.
        ''' </summary>
        Public Function EncloseColour(Value As Color, Tag As String) As String
            Return Enclose(Value.ToArgb().ToString(), Tag)
        End Function

        Public Function ContainsTag(XML As String, Tag As String) As Boolean
            Dim Start As Integer = XML.IndexOf("<" & Tag & ">")
            Return Start >= 0 AndAlso XML.IndexOf("</" & Tag & ">", Start) >= 0
        End Function

        ''' <summary>
        ''' The text inside the first Tag, or "" when the tag is missing.
        ''' </summary>
        Public Function Extract(XML As String, Tag As String) As String
            If Not ContainsTag(XML, Tag) Then Return ""
            Dim Start As Integer = XML.IndexOf("<" & Tag & ">") + Tag.Length + 2
            Dim Value As String = XML.Substring(Start, XML.IndexOf("</" & Tag & ">", Start) - Start)
            Return Value.Replace("&lt;", "<").Replace("&gt;", ">").Replace("&quot;", """").Replace("&apos;", "'").Replace("&amp;", "&")
        End Function

        Public Function ExtractColour(XML As String, Tag As String) As Color
            Return Color.FromArgb(CInt(Extract(XML, Tag)))
        End Function
    End Class

    ''' <summary>
    ''' Named values kept with a document and written as XML inside a Fields tag: integers and
    ''' string collections.
    ''' </summary>
    Public Class clsFields
        Private Const FieldsTag As String = "Fields"
        Private mvarValues As New SortedDictionary(Of String, String)
        Private mvarXML As New clsXML

        Public ReadOnly Property Count As Integer
            Get
                Return mvarValues.Count
            End Get
        End Property

        Public Property Int(Name As String, DefaultValue As Integer) As Integer
            Get
                Dim Value As String = Nothing
                If mvarValues.TryGetValue(Name, Value) Then Return CInt(Value)
                Return DefaultValue
            End Get
            Set(value As Integer)
                mvarValues(Name) = value.ToString()
            End Set
        End Property

        ''' <summary>
        ''' A string collection, stored with its items one to a line; empty when not set.
        ''' </summary>
        Public Property Collection(Name As String) As clsCollection(Of String)
            Get
                Dim Result As New clsCollection(Of String)
                Dim Value As String = Nothing
                If mvarValues.TryGetValue(Name, Value) AndAlso Value <> "" Then
                    For Each Line As String In Value.Split(ControlChars.Lf)
                        Result.Add(Line)
                    Next
                End If
                Return Result
            End Get
            Set(value As clsCollection(Of String))
                mvarValues(Name) = String.Join(ControlChars.Lf, value)
            End Set
        End Property

        Public Function DataAsXML() As String
            Return mvarXML.Enclose(String.Concat(mvarValues.Select(Function(V) mvarXML.Enclose(V.Value, V.Key))), FieldsTag)
        End Function

        ''' <summary>
        ''' Reads the fields from a document's XML; with ClearFirst the current fields go first.
        ''' </summary>
        Public Sub CreateFromXML(XML As String, ClearFirst As Boolean)
            If ClearFirst Then mvarValues.Clear()
            Dim Inner As String = mvarXML.Extract(XML, FieldsTag)
            Dim Pos As Integer = 0
            Do
                Dim Start As Integer = Inner.IndexOf("<", Pos)
                If Start < 0 Then Exit Do
                Dim Name As String = Inner.Substring(Start + 1, Inner.IndexOf(">", Start) - Start - 1)
                Dim Value As String = mvarXML.Extract(Inner.Substring(Start), Name)
                mvarValues(Name) = Value
                Pos = Inner.IndexOf("</" & Name & ">", Start) + Name.Length + 3
            Loop
        End Sub
    End Class

    ''' <summary>
    ''' Converts between arrays and collections.
    ''' </summary>
    Public Class clsCollections

        Public Function CollectionToIntegerArray(Items As clsCollection(Of String)) As Integer()
            Return Items.Select(Function(S) CInt(S)).ToArray()
        End Function

        Public Function ArrayToStringCollection(Items As Integer()) As clsCollection(Of String)
            Dim Result As New clsCollection(Of String)
            If Items IsNot Nothing Then
                For Each I As Integer In Items
                    Result.Add(I.ToString())
                Next
            End If
            Return Result
        End Function
    End Class
End Namespace

Namespace LibLorbeto.cColours

    ''' <summary>
    ''' Colour arithmetic.
    ''' </summary>
    Public Module modColours

        ''' <summary>
        ''' The colour with each of red, green and blue lowered by Amount (not below 0).
        ''' </summary>
        Public Function Darken(C As Color, Amount As Integer) As Color
            Return Color.FromArgb(C.A, Math.Max(C.R - Amount, 0), Math.Max(C.G - Amount, 0), Math.Max(C.B - Amount, 0))
        End Function

        ''' <summary>
        ''' Darkens a light colour, or brightens a dark one, by Amount.
        ''' </summary>
        Public Function DimOrBrighten(C As Color, Amount As Integer) As Color
            If C.GetBrightness() >= 0.5 Then Return Darken(C, Amount)
            Return Color.FromArgb(C.A, Math.Min(C.R + Amount, 255), Math.Min(C.G + Amount, 255), Math.Min(C.B + Amount, 255))
        End Function
    End Module
End Namespace
