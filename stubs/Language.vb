' Stand-in for the pRoMiSeLanguage library of the larger inventory program: reads the texts of one page
' and group, in one language, from the language XML file (src/Resources/Language02.xml).
Namespace pRoMiSeLanguage

    Public Class Language_Data
        Public TextID As Integer
        Public Lang As String
    End Class

    Public Class pRoMiSeLanguage

        ' textID -1 gives every text of the group, in the order of their TextID.
        Public Shared Function ListLangInfo(ByVal pageID As Integer, ByVal groupID As Integer, ByVal textID As Integer, ByVal langID As Integer, ByVal xmlPath As String) As List(Of Language_Data)
            Dim texts As New List(Of Language_Data)
            For Each entry In XDocument.Load(xmlPath.Replace("\"c, IO.Path.DirectorySeparatorChar)).Root.Elements("Text")
                If CInt(entry.@Page) = pageID AndAlso CInt(entry.@Group) = groupID AndAlso (textID = -1 OrElse CInt(entry.@ID) = textID) Then
                    texts.Add(New Language_Data With {.TextID = CInt(entry.@ID), .Lang = entry.Attribute("Lang" & langID).Value})
                End If
            Next
            Return texts.OrderBy(Function(t) t.TextID).ToList()
        End Function

    End Class

End Namespace
