Imports System.Xml

Namespace Data

    Public Class XmlHelpers

        ''' <summary>
        ''' The text of the node the XPath selects, or "" when there is none.
        ''' </summary>
        Public Shared Function GetElementValue(ByVal doc As XmlDocument, ByVal xpath As String) As String
            Dim node As XmlNode = doc.SelectSingleNode(xpath)
            If node Is Nothing Then Return ""
            Return node.InnerText
        End Function

        Public Shared Function IsValidXml(ByVal s As String) As Boolean
            If String.IsNullOrEmpty(s) Then Return False
            Try
                Dim doc As New XmlDocument
                doc.XmlResolver = Nothing
                doc.LoadXml(s)
                Return True
            Catch ex As XmlException
                Return False
            End Try
        End Function

    End Class

End Namespace
