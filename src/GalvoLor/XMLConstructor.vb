' Writes a DataItem element with a DataItemType attribute and one Param child per name/value pair
' into a writer supplied by the caller. Pairs come from 1-based VB Collections that hold names at
' odd positions and values at the following even positions. One overload takes an array of such
' collections and skips null entries, and the other takes a single collection.
Namespace GalvoLor

Public Class XmlConstructor
    Public Sub BuildDataItem(ByVal DataItemType As String, ByVal NameValuePairs() As Collection, ByRef TextWriter As Xml.XmlTextWriter)

        TextWriter.WriteStartElement("DataItem")
        TextWriter.WriteAttributeString("DataItemType", DataItemType)

        If NameValuePairs IsNot Nothing Then

            Dim CollectionItem As Collection
            Dim CollectionCount As Integer

            For Each CollectionItem In NameValuePairs

                If CollectionItem IsNot Nothing Then

                    ' Steps by two, so a collection holding Name, A, Code, 7 yields two Params:
                    ' one named Name with text A, and one named Code with text 7.
                    For CollectionCount = 1 To CollectionItem.Count Step 2

                        TextWriter.WriteStartElement("Param")
                        TextWriter.WriteAttributeString("Name", CollectionItem(CollectionCount))
                        TextWriter.WriteString(CollectionItem(CollectionCount + 1))
                        TextWriter.WriteEndElement()
                    Next

                End If

            Next

        End If
        TextWriter.WriteEndElement()
    End Sub


    Public Sub BuildDataItem(ByVal DataItemType As String, ByVal NameValuePairs As Collection, ByRef TextWriter As Xml.XmlTextWriter)

        TextWriter.WriteStartElement("DataItem")
        TextWriter.WriteAttributeString("DataItemType", DataItemType)

        Dim CollectionCount As Integer
        For CollectionCount = 1 To NameValuePairs.Count Step 2

            TextWriter.WriteStartElement("Param")
            TextWriter.WriteAttributeString("Name", NameValuePairs(CollectionCount))
            TextWriter.WriteString(NameValuePairs(CollectionCount + 1))
            TextWriter.WriteEndElement()
        Next

        TextWriter.WriteEndElement()
    End Sub


End Class
End Namespace
