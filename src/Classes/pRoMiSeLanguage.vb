Namespace pRoMiSeLanguage

    ''' <summary>
    ''' Reads page texts from an XML language file into TextID and text pairs. The file is loaded
    ''' from filePath on every call, and a Text element's grandparent and parent ID attributes
    ''' identify its page and section.
    ''' </summary>
    Public Class Language_Data
        Public TextID As Integer
        Public Lang As String
    End Class

    Public Class pRoMiSeLanguage
        'Texts of a page section in one language, in order of their number; textID -1 gives all of them
        Public Shared Function ListLangInfo(ByVal pageID As Integer, ByVal sectionID As Integer, ByVal textID As Integer, ByVal langID As Integer, ByVal filePath As String) As List(Of Language_Data)
            Dim listLang As New List(Of Language_Data)
            ' Text elements are scanned at any depth, and their string attributes are compared
            ' with the integer arguments through VB conversion.
            For Each xText As XElement In XDocument.Load(filePath)...<Text>
                If xText.Parent.Parent.@ID = pageID AndAlso xText.Parent.@ID = sectionID AndAlso xText.@LangID = langID AndAlso (textID = -1 OrElse xText.@No = textID) Then
                    listLang.Add(New Language_Data With {.TextID = CInt(xText.@No), .Lang = xText.Value})
                End If
            Next
            listLang.Sort(Function(x, y) x.TextID.CompareTo(y.TextID))
            Return listLang
        End Function
    End Class

End Namespace
