' Resolves URIs for XML loading by returning readable streams. It tries, in order, a file cache
' and then the network for http and https stream requests, then a zip archive lookup, then the
' local file system. Every stream handed out is wrapped by getEventStream and tracked in
' eventStreams, whose action events drive eventStream_action; that method sums bytes over the
' tracked streams, counts requests and closings, and reports through progress, which raises
' update. The cacheType, fileCache, requestCachePolicy and Credentials setters keep this shared
' state consistent, and the last two rebuild the HttpClient used by GetEntityAsync, while
' GetEntity creates a WebRequest per call. updateFileCache stores schemas and documents as
' compressed cache items keyed by URI path.
Imports System.Collections.Concurrent
Imports System.Net
Imports System.Net.Cache
Imports System.Net.Http
Imports System.Runtime.Caching
Imports System.Xml
Imports System.Xml.Schema

Public Class classXmlUrlResolver
    Inherits XmlUrlResolver

    ''' <summary>
    ''' Public so callers can replace or clear it; eventStream_action reports only when it is not
    ''' Nothing, and the constructor's default raises update.
    ''' </summary>
    Public progress As IProgress(Of xmlUrlResolverEventArgs)

    ''' <summary>
    ''' Used only by GetEntityAsync and replaced wholesale by refreshHttpClient whenever the cache
    ''' policy or credentials change.
    ''' </summary>
    Private httpClient As HttpClient

    ''' <summary>
    ''' Always True in this class; were it False, http and https URIs would skip the cache and web
    ''' branches and go to the zip and file fallbacks.
    ''' </summary>
    Private enableHttpCaching As Boolean = True

    Private _cacheType As enumCacheType

    ''' <summary>
    ''' Starts as no-cache-no-store, so the platform HTTP cache is bypassed until cacheType or
    ''' requestCachePolicy changes it.
    ''' </summary>
    Private _requestCachePolicy As RequestCachePolicy = New RequestCachePolicy(RequestCacheLevel.NoCacheNoStore)

    ''' <summary>
    ''' sets the http cache policy for web requests
    ''' </summary>
    Public Property requestCachePolicy As RequestCachePolicy
        Set(value As RequestCachePolicy)
            ' An equal policy is ignored so that assigning the same value does not rebuild the
            ' HttpClient.
            If _requestCachePolicy.Equals(value) Then
                'do nothing
            Else
                _requestCachePolicy = value
                refreshHttpClient()
            End If
        End Set
        Get
            Return _requestCachePolicy
        End Get
    End Property

    Public Property cacheType As enumCacheType
        Set(value As enumCacheType)
            ' Only a real change is acted on, so reassigning the current type leaves the cache
            ' policy and file cache untouched.
            If value <> _cacheType Then
                _cacheType = value
                Select Case _cacheType
                    Case enumCacheType.none
                        requestCachePolicy = New RequestCachePolicy(RequestCacheLevel.NoCacheNoStore)
                    Case enumCacheType.internetExplorer
                        ' Lets both WebRequest and the HttpClient handler answer from the system
                        ' HTTP cache when a copy exists.
                        requestCachePolicy = New RequestCachePolicy(RequestCacheLevel.CacheIfAvailable)
                    Case enumCacheType.fileCache
                        ' A hashed FileCache is created under the company data directory only when
                        ' none is assigned, and the HTTP policy is reset only then; for example,
                        ' assigning fileCache while cacheType is internetExplorer switches the
                        ' type but keeps CacheIfAvailable.
                        If _fileCache Is Nothing Then
                            Dim directoryPath As String
                            directoryPath = getApplicationCompanyDataDirectory() & System.IO.Path.DirectorySeparatorChar & "fileCache"
                            _fileCache = New FileCache(FileCacheManagers.Hashed, directoryPath, Nothing)
                            requestCachePolicy = New RequestCachePolicy(RequestCacheLevel.NoCacheNoStore)
                        End If
                End Select
            End If
        End Set
        Get
            Return _cacheType
        End Get
    End Property

    Private _fileCache As FileCache
    ''' <summary>
    ''' Assigning a cache switches cacheType to fileCache; assigning Nothing switches it to none,
    ''' which also resets the HTTP policy to no-cache.
    ''' </summary>
    Public Property fileCache As FileCache
        Get
            Return _fileCache
        End Get
        Set(value As FileCache)
            _fileCache = value
            If _fileCache Is Nothing Then
                cacheType = enumCacheType.none
            Else
                cacheType = enumCacheType.fileCache
            End If
        End Set
    End Property

    ''' <summary>
    ''' Kept separately because the base Credentials property is write-only; GetEntity and
    ''' refreshHttpClient read this copy.
    ''' </summary>
    Private _credentials As ICredentials = CredentialCache.DefaultCredentials
    ''' <summary>
    ''' manage the credentials and update the http client when new credentials get set
    ''' </summary>
    Public Overrides WriteOnly Property Credentials As ICredentials
        Set(value As ICredentials)
            _credentials = value
            MyBase.Credentials = value
            ' GetEntity reads _credentials on each call, while GetEntityAsync only sees new
            ' credentials through the rebuilt client.
            refreshHttpClient()
        End Set
    End Property


    ''' <summary>
    ''' create or update the http client with the current credentials or cache policy
    ''' </summary>
    Private Sub refreshHttpClient()
        ' Gzip and deflate responses are decompressed transparently, and the current
        ' requestCachePolicy and the system default proxy apply to every request from this client.
        Dim webRequestHandler As New WebRequestHandler With {
                 .AutomaticDecompression = DecompressionMethods.GZip Or
                                                        DecompressionMethods.Deflate,
                    .CachePolicy = requestCachePolicy,
                    .Proxy = WebRequest.DefaultWebProxy
                }

        ' Nothing falls back to the process's default credentials rather than sending none.
        If _credentials Is Nothing Then
            webRequestHandler.UseDefaultCredentials = True
        Else
            webRequestHandler.UseDefaultCredentials = False
            webRequestHandler.Credentials = _credentials
        End If

        ' Sends credentials on later requests to an authenticated URI without first waiting for a
        ' 401 challenge.
        webRequestHandler.PreAuthenticate = True

        httpClient = New HttpClient(webRequestHandler)

    End Sub

    ''' <summary>
    ''' Holds each stream handed out and not yet closed; eventStream_action sums over it, and
    ''' removal needs the lock because the bag has no remove-by-item.
    ''' </summary>
    Private eventStreams As New ConcurrentBag(Of classEventStream)


    ''' <summary>
    ''' creates a new eventStream, which is tracked to provide progress information, and completes when disposed
    ''' </summary>
    Private Function getEventStream(uri As Uri, stream As IO.Stream, Optional tag As Object = Nothing) As classEventStream
        ' The handler is attached and the stream added before the added notification, so
        ' eventStream_action can count it and include it in the totals.
        Dim eventStream As New classEventStream(uri, stream, tag)
        AddHandler eventStream.action, AddressOf eventStream_action
        eventStreams.Add(eventStream)
        eventStream.update(classEventStream.enumAction.added, 0)
        Return eventStream
    End Function

    Public Event update As EventHandler(Of xmlUrlResolverEventArgs)

    Public Sub New()
        MyBase.New()

        ' Progress captures the synchronization context current at construction, so update is
        ' raised there, for example on a UI thread, or on the thread pool when there is none.
        progress = New Progress(Of xmlUrlResolverEventArgs)(Sub(xmlUrlResolverEventArgs As xmlUrlResolverEventArgs)
                                                                RaiseEvent update(Me, xmlUrlResolverEventArgs)
                                                            End Sub)
        ' Built here so GetEntityAsync has a client even if no policy or credentials are ever set.
        refreshHttpClient()
    End Sub

    Public Function tryGetEventStream(ByRef eventStream As classEventStream, uri As Uri) As Boolean
        ' Searches a snapshot; returns the first tracked stream whose uri equals the given one, or
        ' False with eventStream set to Nothing when none is open.
        eventStream = eventStreams.ToArray.Where(Function(x) x.uri = uri).FirstOrDefault
        Return eventStream IsNot Nothing
    End Function

    ''' <summary>
    ''' compiles the stream progress information to supply to the calling routine
    ''' </summary>
    Private Sub eventStream_action(sender As Object, e As classEventStream.enumAction)
        Dim eventStream As classEventStream = DirectCast(sender, classEventStream)
        ' Totals come from a snapshot taken before a closing stream is removed, so that stream
        ' still counts in this report; lengths 1000 and 3000 with 500 and 3000 read give 3500 of
        ' 4000, or 0.875.
        Dim eventStreamItems = eventStreams.ToArray
        Dim totalBytesRead As Long = 0
        Dim totalLength As Long = 0
        For Each item As classEventStream In eventStreamItems
            totalBytesRead += item.bytesRead
            totalLength += item.Length
        Next
        Dim percentComplete As Single = 0
        ' Avoids dividing by zero when no tracked stream reports a length; percentComplete only
        ' feeds debug output.
        If totalLength > 0 Then
            percentComplete = totalBytesRead / totalLength
        End If
        If debugOn(enumDebugFlags.xmlUrResolverAction) Then
            Console.WriteLine("classXmlUrlResolver action:{0} uri:{1} percentComplete:{2}", e, eventStream.uri.AbsoluteUri, percentComplete.ToString)
        End If

        Select Case e
            Case classEventStream.enumAction.added
                ' Interlocked because streams on different threads may report at once; both
                ' counters only ever increase, so they are cumulative over the resolver's
                ' lifetime.
                System.Threading.Interlocked.Increment(itemsRequested)
            Case classEventStream.enumAction.closing
                ' ConcurrentBag cannot remove a specific item, so the bag is drained and every
                ' other stream re-added; the lock keeps two closings from draining at the same
                ' time.
                SyncLock eventStreams
                    Dim otherStreams As New List(Of classEventStream)
                    Dim takenStream As classEventStream = Nothing
                    While eventStreams.TryTake(takenStream)
                        If takenStream IsNot eventStream Then otherStreams.Add(takenStream)
                    End While
                    For Each otherStream As classEventStream In otherStreams
                        eventStreams.Add(otherStream)
                    Next
                End SyncLock
                ' Detaching after removal stops later actions from this stream reaching the
                ' resolver.
                RemoveHandler eventStream.action, AddressOf eventStream_action
                System.Threading.Interlocked.Increment(itemsReceived)
        End Select

        ' Pairs the cumulative item counts with the byte totals computed above, so a consumer can
        ' show progress by items or by bytes.
        Dim xmlUrlResolverEventArgs As New xmlUrlResolverEventArgs(itemsRequested, itemsReceived, totalLength, totalBytesRead)

        If progress IsNot Nothing Then
            progress.Report(xmlUrlResolverEventArgs)
        End If
    End Sub

    Dim itemsRequested As Integer
    Dim itemsReceived As Integer

    ''' <summary>
    ''' adds an xml schema to the file cache 
    ''' </summary>
    Public Sub updateFileCache(xmlSchema As XmlSchema)
        ' The key is the AbsolutePath of the schema's SourceUri, the same key GetEntity looks up,
        ' so host and query are not part of it and two hosts serving the same path share one
        ' entry.
        Dim uri As New Uri(xmlSchema.SourceUri)
        Dim ms As New IO.MemoryStream(1024)
        xmlSchema.Write(ms)
        ' The schema is serialized to XML text and stored compressed as a string.
        Dim s As String = System.Text.Encoding.UTF8.GetString(ms.ToArray)
        Dim cacheItem As New classCacheItem(enumCacheItemType.xmlSchema, True, s)
        updateFileCache(uri.AbsolutePath, cacheItem)
    End Sub

    Public Sub updateFileCache(uri As Uri, xmlDocument As XmlDocument)
        Dim cacheItem As New classCacheItem(enumCacheItemType.xmlDocument, True, xmlDocument.OuterXml)
        updateFileCache(uri.AbsolutePath, cacheItem)
    End Sub

    Public Sub updateFileCache(uri As Uri, xDoc As XDocument)
        Dim cacheItem As New classCacheItem(enumCacheItemType.xDocument, True, xDoc.ToString)
        updateFileCache(uri.AbsolutePath, cacheItem)
    End Sub


    ''' <summary>
    ''' Requires fileCache to be assigned. An existing key is kept unless overwrite is True, so by
    ''' default the first stored copy wins; And binds tighter than OrElse, making the test Not
    ''' exists OrElse (exists And overwrite).
    ''' </summary>
    Public Sub updateFileCache(key As String, item As classCacheItem, Optional overwrite As Boolean = False)
        Dim exists As Boolean = fileCache.Contains(key)
        If Not exists OrElse exists And overwrite Then
            ' Marks the entry as not removable when the cache trims its contents.
            Dim cacheItemPolicy As New CacheItemPolicy With {
                     .Priority = CacheItemPriority.NotRemovable
                }

            fileCache.Set(key, item, cacheItemPolicy)
        End If

    End Sub


    ''' <summary>
    ''' override to get an entity, ie a stream, to resolve the uri
    ''' </summary>
    ''' <param name="role">typically null</param>
    ''' <param name="objectType">typically System.IO.Stream or null</param>
    Public Overrides Function GetEntity(absoluteUri As Uri, role As String, objectType As Type) As Object
        Dim stream As IO.Stream = Nothing
        Dim length As Long = 0

        ' Once global cancellation is requested, every call returns Nothing instead of a stream.
        If globalCancellationTokenSource.IsCancellationRequested Then
            Return Nothing
        End If

        If absoluteUri Is Nothing Then Throw New ArgumentNullException(NameOf(absoluteUri))
        If (absoluteUri.Scheme = "http" Or
                absoluteUri.Scheme = "https") AndAlso
                enableHttpCaching = True Then
            ' Cache and web are only tried when a stream or no particular type is asked for; other
            ' types fall through to the zip and file lookups.
            If objectType Is Nothing OrElse objectType = GetType(IO.Stream) Then
                If Me.cacheType = enumCacheType.fileCache Then
                    ' Only an object whose exact type is classCacheItem counts as a hit; anything
                    ' else falls through to the web.
                    Dim item As Object = fileCache.Get(absoluteUri.AbsolutePath)
                    If item IsNot Nothing AndAlso item.GetType = GetType(classCacheItem) Then
                        Dim cacheItem As classCacheItem = item
                        If debugOn(enumDebugFlags.xmlUrResolverGetEntity) Then
                            Console.WriteLine("GetEntity fileCache:{0}", absoluteUri.AbsoluteUri)
                        End If
                        ' The cached bytes are decompressed into a new MemoryStream, so each hit
                        ' gets an independent stream positioned at the start.
                        stream = cacheItem.memoryStream
                        Return getEventStream(absoluteUri, stream)
                    End If
                End If

                ' otherwise get from web 

                Dim request As System.Net.WebRequest = WebRequest.Create(absoluteUri)
                ' Uses the same cache policy and credentials as the HttpClient path; GetResponse
                ' throws WebException for a failed request rather than returning an error
                ' response.
                request.CachePolicy = requestCachePolicy
                If _credentials IsNot Nothing Then
                    request.Credentials = _credentials
                End If
                Dim webResponse As WebResponse = request.GetResponse()
                If debugOn(enumDebugFlags.xmlUrResolverGetEntity) Then
                    Console.WriteLine("GetEntity web:{0}", absoluteUri.AbsoluteUri)
                End If
                stream = webResponse.GetResponseStream
                Return getEventStream(absoluteUri, stream)
            End If
        End If

        ' alternaitive: get from zipstream

        If tryGetZipArchiveStream(stream, length, absoluteUri) Then
            If debugOn(enumDebugFlags.xmlUrResolverGetEntity) Then
                Console.WriteLine("GetEntity zip:{0}", absoluteUri.AbsoluteUri)
            End If
            Return getEventStream(absoluteUri, stream)
        End If

        ' alternative: get from filesystem.

        If absoluteUri.IsFile Then
            If IO.File.Exists(absoluteUri.LocalPath) Then
                ' The base resolver opens the local file, and TryCast yields Nothing if it returns
                ' anything other than a Stream.
                stream = TryCast(MyBase.GetEntity(absoluteUri, role, objectType), IO.Stream)
                If stream IsNot Nothing Then
                    length = stream.Length
                End If
                If debugOn(enumDebugFlags.xmlUrResolverGetEntity) Then
                    Console.WriteLine("GetEntity fileSystem:{0}", absoluteUri.AbsoluteUri)
                End If
                Return getEventStream(absoluteUri, stream)
            Else
                Throw New IO.DirectoryNotFoundException(NameOf(absoluteUri))
            End If
        End If

        Throw New ArgumentNullException(NameOf(absoluteUri))
    End Function


    Public Overrides Function SupportsType(absoluteUri As Uri, type As Type) As Boolean
        Return MyBase.SupportsType(absoluteUri, type)
    End Function

    Public Overrides Function ResolveUri(baseUri As Uri, relativeUri As String) As Uri
        If baseUri IsNot Nothing Then
            baseUri.ToString()
        End If
        If relativeUri IsNot Nothing Then
            relativeUri.ToString()
        End If

        Return MyBase.ResolveUri(baseUri, relativeUri)
    End Function

    ''' <summary>
    ''' override GetEnityAsync to enable progress updates and caching
    ''' </summary>
    Public Overrides Async Function GetEntityAsync(absoluteUri As Uri, role As String, ofObjectToReturn As Type) As Task(Of Object)
        Dim stream As IO.Stream = Nothing

        ' There is no up-front cancellation check here; cancellation reaches the web request
        ' through the token passed to GetAsync, which then throws.
        If absoluteUri Is Nothing Then Throw New ArgumentNullException(NameOf(absoluteUri))
        If (absoluteUri.Scheme = "http" Or
                absoluteUri.Scheme = "https") AndAlso
                enableHttpCaching = True Then
            If ofObjectToReturn Is Nothing OrElse
                    ofObjectToReturn = GetType(IO.Stream) Then

                If Me.cacheType = enumCacheType.fileCache Then
                    Dim item As Object = fileCache.Get(absoluteUri.AbsolutePath)
                    If item IsNot Nothing AndAlso item.GetType = GetType(classCacheItem) Then
                        Dim cacheItem As classCacheItem = item
                        If debugOn(enumDebugFlags.xmlUrResolverGetEntity) Then
                            Console.WriteLine("GetEntityAsync fileCache:{0}", absoluteUri.AbsoluteUri)
                        End If
                        stream = cacheItem.memoryStream
                        Return getEventStream(absoluteUri, stream)
                    End If

                End If

                ' otherwise get from web 

                Dim response = Await httpClient _
                    .GetAsync(absoluteUri, globalCancellationTokenSource.Token) _
                    .ConfigureAwait(False)

                ' Any non-success status throws HttpRequestException, so error responses are never
                ' returned as entity streams.
                response.EnsureSuccessStatusCode()

                ' The content stream is wrapped like every other source, so it is tracked in
                ' eventStreams and counted in progress.
                stream = Await response.Content.ReadAsStreamAsync()
                If debugOn(enumDebugFlags.xmlUrResolverGetEntity) Then
                    Console.WriteLine("GetEntityAsync web:{0}", absoluteUri.AbsoluteUri)
                End If

                Return getEventStream(absoluteUri, stream)
            End If
        End If

        ' alternaitive: get them from zipstream

        stream = Await getZipArchiveStreamAsync(absoluteUri).ConfigureAwait(False)
        ' A Nothing result moves on to the file-system check.
        If stream IsNot Nothing Then
            If debugOn(enumDebugFlags.xmlUrResolverGetEntity) Then
                Console.WriteLine("GetEntityAsync zip:{0}", absoluteUri.AbsoluteUri)
            End If
            Return getEventStream(absoluteUri, stream)
        End If

        ' alternative: get from filesystem.

        If absoluteUri.IsFile Then
            If IO.File.Exists(absoluteUri.LocalPath) Then

                ' The base resolver opens the local file, and TryCast yields Nothing for a result
                ' that is not a Stream.
                stream = TryCast(MyBase.GetEntityAsync(absoluteUri, role, ofObjectToReturn).Result, IO.Stream)
                If stream IsNot Nothing Then
                    Dim l As Long = stream.Length
                End If

                If debugOn(enumDebugFlags.xmlUrResolverGetEntity) Then
                    Console.WriteLine("GetEntityAsync fileSystem:{0}", absoluteUri.AbsoluteUri)
                End If

                Return getEventStream(absoluteUri, stream)

            Else
                ' The exception message here is the local path, whereas GetEntity uses the
                ' parameter name.
                Throw New IO.DirectoryNotFoundException(absoluteUri.LocalPath)
            End If
        End If

        Throw New ArgumentNullException(NameOf(absoluteUri))
    End Function

End Class
