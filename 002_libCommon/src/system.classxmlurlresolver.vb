' XmlUrlResolver that, while cacheType is not noCache, returns a file uri that points into a zip
' archive as an in-memory copy of the archive entry and otherwise defers to the standard resolver.
' XML loading calls the two overrides in turn: ResolveUri combines a reference with its base uri,
' and GetEntity fetches the data for the result.
Imports System.Xml

Public Class classXmlUrlResolver
    Inherits XmlUrlResolver
    'used to route the resolve url functions to either the xmlurlresolver or the fileurlresolver

#Region "variables"
    Public Property cacheType As enumCacheType

#End Region

    Public Overrides Function ResolveUri(baseUri As Uri, relativeUri As String) As Uri
        ' A missing argument or noCache skips all custom handling.
        If baseUri Is Nothing OrElse relativeUri Is Nothing OrElse cacheType = enumCacheType.noCache Then Return MyBase.ResolveUri(baseUri, relativeUri)

        '-------------------------------------------------------------------------------------------------------------------
        ResolveUri = MyBase.ResolveUri(baseUri, relativeUri)
        If ResolveUri Is Nothing Then Exit Function

        ' File uris go through getFileResolveUri, which returns them unchanged; other schemes keep
        ' the base result computed above.
        Select Case ResolveUri.Scheme
            Case "file"
                Return getFileResolveUri(ResolveUri)

            Case "https"
                Return MyBase.ResolveUri(baseUri, relativeUri)

            Case Else
        End Select
    End Function

    Public Overrides Function GetEntity(absoluteUri As Uri, role As String, ofObjectToReturn As Type) As Object
        'given an absolute uri, this routine either loads from file, or retrieves from online and puts into file cache
        '-------------------------------------------------------------------------------------------------------------------
        If absoluteUri Is Nothing OrElse (ofObjectToReturn IsNot Nothing AndAlso ofObjectToReturn.FullName = "System.IO.MemoryStream") OrElse cacheType = enumCacheType.noCache Then Return MyBase.GetEntity(absoluteUri, role, ofObjectToReturn)

        ' Nothing uris, requests for a MemoryStream result and noCache have already gone to the
        ' base resolver, so only file uris reach the zip handling.
        Select Case absoluteUri.Scheme
            Case "file"
                Return getFileEntity(absoluteUri, role, ofObjectToReturn)
            Case Else
                Return MyBase.GetEntity(absoluteUri, role, ofObjectToReturn)
        End Select
    End Function

    Private Function getMemoryResolveUri(resolveUri As Uri) As Uri
        '-------------------------------------------------------------------------------------------------------------------
        Select Case True
            Case Else
                Return resolveUri
        End Select
    End Function

    Private Function getFileResolveUri(resolveUri As Uri) As Uri
        '-------------------------------------------------------------------------------------------------------------------
        Select Case True
            Case isZipUri(resolveUri)
                Return resolveUri
            Case Else
                Return resolveUri
        End Select
    End Function

    Private Function getFileEntity(absoluteUri As Uri, role As String, ofObjectToReturn As Type) As Object
        '-------------------------------------------------------------------------------------------------------------------
        Select Case True
            ' For a uri inside a zip path, tryGetZipArchiveStream fills the function's return
            ' value ByRef with the entry copied into memory, and Exit Function returns it; if that
            ' fails, for instance because there is no such entry, the base resolver tries the
            ' plain file path.
            Case isZipUri(absoluteUri)
                If tryGetZipArchiveStream(getFileEntity, absoluteUri) Then
                    Exit Function
                Else
                    Return MyBase.GetEntity(absoluteUri, role, ofObjectToReturn)
                End If
            Case Else
                Return MyBase.GetEntity(absoluteUri, role, ofObjectToReturn)
        End Select
    End Function


End Class
