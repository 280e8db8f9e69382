' Loads taxonomy resources such as labels and references by fetching a linkbase document through a
' retriever and merging it into the inherited resource store, keyed by schema prefix.
Imports System
Imports System.Threading.Tasks
Imports System.Xml.Linq
Imports System.Xml.XPath

Imports libCommon.Extensions
Imports libCommon

''' <summary>
''' Represents all XBRL resources from XBRL taxonomies.
''' </summary>
''' <remarks></remarks>
Partial Public Class classXbrlTaxonomyResources : Inherits classXbrlResources

    Private _uri As System.Uri

    Public Sub New()
    End Sub

    Public ReadOnly Property year As Integer
    Public WriteOnly Property uri As System.Uri
        Set(value As System.Uri)
            _uri = value
        End Set
    End Property

    Public Async Function load(prefix As String, uriSchema As System.Uri, uriDocument As System.Uri, nLink As XName, nArc As XName, nResource As XName, retriever As classXmlRetriever, saveToCache As Boolean) As Task(Of Boolean)
        Dim uriExisting As System.Uri = Nothing
        ' When a prefix is already mapped to a different schema, the old schema's resources are
        ' removed first, so the prefix never keeps resources from two schemas. The same schema is
        ' merged again without any removal.
        If (dicUriByPrefix.TryGetValue(prefix, uriExisting)) AndAlso (Not (uriSchema.Equals(uriExisting))) Then
            [remove](uriExisting)
        End If
        Dim response = Await retriever.processXDocumentRequest(uriDocument, saveToCache, True)

        merge(uriSchema, nLink, nArc, nResource, response.xDocument)
        ' The prefix is recorded only after the merge finishes; if the retrieval throws, the
        ' earlier mapping stays as it was.
        dicUriByPrefix(prefix) = uriSchema

        Return True
    End Function

End Class
