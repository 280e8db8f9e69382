Imports System.Collections.Concurrent
Imports System.IO
Imports System.Net.Http
Imports System.Runtime.InteropServices
Imports System.Xml
Imports System.Xml.Schema
Imports System.Xml.Linq
''' Version 0.1
''' <summary>
''' class which handles async Xml schema, schemaSet, and xml document requests
''' </summary>
Public Class classXmlRetriever
    ''' <summary>
    ''' single client per instance. Eliminates overhead associated with multiple clients.
    ''' </summary>
    Private client As New HttpClient
    '''<summary>
    '''internal state machine for the class
    '''</summary>
    Public Enum enumState
        active
        processing
        cancelling
        completed
        inactive
    End Enum

    ''' <summary>
    ''' cache options
    ''' </summary>
    Public Enum enumSaveOptions
        ''' <summary>
        ''' The values are bit flags, with all = schema Or schemaSet. updateFileCache tests them
        ''' with And, so new values must keep to single bits.
        ''' </summary>
        none = 0
        schema = 1
        schemaSet = 2
        all = 3
        ''' <summary>
        ''' savePermanently and saveWorkOffline keep schema and schema set in the file cache, as all does.
        ''' </summary>
        savePermanently = 4
        saveWorkOffline = 8
    End Enum

    Public Property state As enumState
        Get
            Return _state
        End Get
        Set(value As enumState)
            ' Returning early on an unchanged value means stateChanged is raised only on real
            ' transitions. Repeated assignments of active never notify twice.
            If _state = value Then Return
            _state = value
            RaiseEvent stateChanged(Me, _state)
        End Set
    End Property

    ''' <summary>
    ''' Starting at inactive makes the first addTask an actual change, so subscribers see the first
    ''' active event.
    ''' </summary>
    Private _state As enumState = enumState.inactive
    Public ReadOnly Property cancelled As Boolean
        Get
            Return globalCancellationTokenSource.IsCancellationRequested
        End Get
    End Property

    Private tasks As New ConcurrentBag(Of Task)

    ''' <summary>
    ''' subscribe to global xmlUrlResolver update events
    ''' </summary>
    Public Sub New()
        ' While this handler is attached, the shared resolver's event keeps a reference to this
        ' instance.
        AddHandler xmlUrlResolver.update, AddressOf xmlUrlResolver_update
    End Sub

#Region "constructors xmlSchema"

    ' the following code is shared to prevent duplication when refactoring.

    ''' <summary>
    ''' shared function to initialize a classXmlSchemaRequest and parse XMlSchema
    ''' </summary>
    ''' <param name="uri">Optional source uri</param>
    ''' <param name="stream">input System.IO.Stream</param>
    ''' <param name="saveOptions">cache options</param>
    ''' <param name="throwException">whether to throw excecptions or capture them in the classXmlSchemaRequest</param>
    ''' <returns></returns>
    Public Shared Function processSchemaRequest(uri As Uri, stream As IO.Stream, ByVal saveOptions As enumSaveOptions,
                                                Optional throwException As Boolean = True) As classXmlSchemaRequest
        ' The request is created before the Try, so a failed parse still returns an object that
        ' carries the exception when throwException is False.
        Dim sr As New classXmlSchemaRequest(uri)
        Try
            ' Parsing begins at the stream's current position, so the caller must place the stream
            ' at the schema's start. The uri is the base URI, so the schema's SourceUri is set.
            Dim reader As XmlReader = XmlReader.Create(stream, New XmlReaderSettings, If(uri?.AbsoluteUri, ""))
            ' Passing Nothing as the namespace makes the set use the schema's own targetNamespace.
            sr.xmlSchemaSet.XmlResolver = xmlUrlResolver
            sr.xmlSchema = sr.xmlSchemaSet.Add(Nothing, reader)
            sr.xmlNamespaceManager = getXmlNamespaceManager(sr.xmlSchema)
            reader.Dispose()
            If sr.exception Is Nothing Then updateFileCache(sr.xmlSchema, sr.xmlSchemaSet, saveOptions)
            Return sr
        Catch ex As Exception
            ' The exception is stored before any rethrow. Callers that pass throwException False
            ' must check exception, because xmlSchema or xDocument may be Nothing.
            sr.exception = ex
            If throwException Then Throw ex
        End Try
        Return sr
    End Function
    ''' <summary>
    ''' shared method to update the file cache
    ''' </summary>
    ''' <param name="xmlSchema">System.Xml.Schema.XmlSchema object to cache</param>
    ''' <param name="xmlSchemaSet">System.Xml.Schema.XmlSchemaSet object to cache</param>
    ''' <param name="saveOptions">cache options</param>
    Private Shared Sub updateFileCache(xmlSchema As XmlSchema, xmlSchemaSet As XmlSchemaSet, saveOptions As enumSaveOptions)
        If saveOptions And (enumSaveOptions.savePermanently Or enumSaveOptions.saveWorkOffline) Then saveOptions = saveOptions Or enumSaveOptions.all
        ' The And with all (3) is non-zero when either flag bit is set. For example, schemaSet (2)
        ' gives 2 And 3 = 2, so it passes here, but 2 And 1 = 0 skips saving the main schema.
        If xmlUrlResolver.cacheType = enumCacheType.fileCache AndAlso (saveOptions And enumSaveOptions.all) Then
            If (saveOptions And enumSaveOptions.schema) Then
                xmlUrlResolver.updateFileCache(xmlSchema)
            End If
            If (saveOptions And enumSaveOptions.schemaSet) Then
                For Each o As XmlSchema In xmlSchemaSet.Schemas
                    ' The main schema is left out of this loop. It is saved only through the
                    ' schema flag, so with all (3) it is written once, not twice.
                    If o.SourceUri <> xmlSchema.SourceUri Then
                        xmlUrlResolver.updateFileCache(o)
                    End If
                Next
            End If
        End If
    End Sub
    ''' <summary>
    ''' add active task to tasks
    ''' </summary>
    ''' <param name="t"></param>
    Private Sub addTask(t As Task)
        ' The state goes to active only when the bag is empty before the add. stateChanged
        ' therefore fires once for the first running load, not once per load.
        If tasks.Count = 0 Then state = enumState.active
        tasks.Add(t)
    End Sub
    Private Sub removeTask(t As Task)
        tasks.TryTake(t)
        ' The state goes back to inactive only when no loads remain in the bag. Overlapping loads
        ' keep the state active until the last one is removed.
        If tasks.Count = 0 Then state = enumState.inactive
    End Sub
#End Region
#Region "constructors xDocument"

    ' the following code is shared to prevent duplication when refactoring.

    ''' <summary>
    ''' shared function to initialize a classXmlSchemaRequest and parse System.Xml.Linq.XDocument
    ''' </summary>
    ''' <param name="uri">Optional source uri</param>
    ''' <param name="stream">input System.IO.Stream</param>
    ''' <param name="saveToCache">whether to save this request in the cache</param>
    ''' <param name="throwException">whether to throw excecptions or capture them in the classXmlSchemaRequest</param>
    ''' <returns></returns>
    Public Shared Function processXDocumentRequest(uri As Uri, stream As IO.Stream, ByVal saveToCache As Boolean,
                                                   Optional throwException As Boolean = True) As classXDocumentRequest
        Dim dr As New classXDocumentRequest(uri)
        Try
            ' The stream is rewound before parsing, so it must be seekable. A stream the caller
            ' has just written is then read from its start.
            stream.Position = 0
            Dim reader As XmlReader = XmlReader.Create(stream)
            dr.xDocument = XDocument.Load(reader)
            ' The manager shares the reader's name table, so names it holds compare as the same
            ' atomized strings as names in the loaded document.
            dr.xmlNamespaceManager = New XmlNamespaceManager(reader.NameTable)
            setXmlNamespaceManager(dr.xDocument, dr.xmlNamespaceManager)
            reader.Dispose()
            If xmlUrlResolver.cacheType = enumCacheType.fileCache AndAlso saveToCache AndAlso dr.exception Is Nothing Then
                xmlUrlResolver.updateFileCache(uri, dr.xDocument)
            End If
        Catch ex As Exception
            dr.exception = ex
            If throwException Then Throw ex
        End Try
        Return dr
    End Function

#End Region

    ''' <summary>
    ''' processSchemaRequest
    ''' </summary>
    ''' <param name="uri">Optional source uri</param>
    ''' <param name="saveOptions">cache options</param>
    ''' <param name="throwException">whether to throw excecptions or capture them in the classXmlSchemaRequest</param>
    ''' <returns>.NET awaitable System.Threading.Tasks.Task object for the request</returns>
    Public Async Function processSchemaRequest(uri As Uri, saveOptions As enumSaveOptions,
                                 Optional throwException As Boolean = True) As Task(Of classXmlSchemaRequest)

        Dim sr As New classXmlSchemaRequest(uri)
        ' The task is built unstarted so it can be counted by addTask before Start. tasks.Count
        ' therefore includes it before any work runs.
        Dim task As Task = New Task(Sub()
                                        Try
                                            ' Includes and imports inside the schema are fetched
                                            ' through the shared resolver. A reader-only resolver
                                            ' would not cover them.
                                            sr.xmlSchemaSet.XmlResolver = xmlUrlResolver
                                            Dim readerSettings As New XmlReaderSettings
                                            readerSettings.XmlResolver = xmlUrlResolver
                                            readerSettings.Async = True
                                            readerSettings.Schemas = sr.xmlSchemaSet
                                            If debugOn(enumDebugFlags.retriever) Then Console.WriteLine("retriever processSchemaRequest:{0}",
                                          uri.AbsoluteUri)
                                            ' With a string address, XmlReader.Create fetches the
                                            ' document through readerSettings.XmlResolver.
                                            Using reader As XmlReader = XmlReader.Create(uri.AbsoluteUri, readerSettings)
                                                sr.xmlSchema = sr.xmlSchemaSet.Add(Nothing, reader)
                                                sr.xmlNamespaceManager = getXmlNamespaceManager(sr.xmlSchema)
                                            End Using
                                            If sr.exception Is Nothing Then updateFileCache(sr.xmlSchema, sr.xmlSchemaSet, saveOptions)
                                        Catch ex As Exception
                                            sr.exception = ex
                                            If throwException Then Throw ex
                                        End Try
                                    End Sub)
        addTask(task)
        If debugOn(enumDebugFlags.retriever) Then Console.WriteLine("retriever start:{0} taskCount:{1}",
                                          uri.AbsoluteUri, tasks.Count)
        task.Start()
        ' An exception rethrown inside the task surfaces here, at the Await.
        Try
            Await task
        Finally
            If debugOn(enumDebugFlags.retriever) Then Console.WriteLine("retriever done:{0} taskCount:{1}",
                                          uri.AbsoluteUri, tasks.Count)
            removeTask(task)
        End Try
        Return sr
    End Function
    ''' <summary>
    ''' Awaitable method to process a System.Xml.Schema.XmlSchemaSet concurrently, caching the params
    ''' </summary>
    ''' <param name="saveOptions">save options </param>
    ''' <param name="throwException">throw exceptions</param>
    ''' <param name="uris">array of uris of items to add to the System.Xml.Schema.XmlSchemaSet</param>
    ''' <returns></returns>
    Public Async Function processSchemaSetItemRequest(saveOptions As enumSaveOptions, throwException As Boolean, ParamArray uris() As Uri) As Task(Of XmlSchemaSet)
        Dim schemaSet As New XmlSchemaSet
        ' Each address is loaded into its own XmlSchemaSet t and then merged, so t holds only that
        ' schema and the schemas it pulls in. This is the set handed to updateFileCache.
        Dim task As Task = New Task(Sub()
                                        Try
                                            Dim readerSettings As New XmlReaderSettings
                                            readerSettings.XmlResolver = xmlUrlResolver
                                            readerSettings.Async = True
                                            ' A failure on one address ends the loop. With
                                            ' throwException False, the schemas added before it
                                            ' are still returned and no error is reported.
                                            For Each uri In uris
                                                If debugOn(enumDebugFlags.retriever) Then Console.WriteLine("retriever processSchemaSetItemRequest:{0}",
                                          uri.AbsoluteUri)
                                                Using reader As XmlReader = XmlReader.Create(uri.AbsoluteUri, readerSettings)
                                                Dim t As New XmlSchemaSet
                                                Dim s As XmlSchema = t.Add(Nothing, reader)
                                                ' schemaSet.Add(t) merges every schema in t,
                                                ' including its includes and imports, into the
                                                ' combined set.
                                                schemaSet.Add(t)
                                                updateFileCache(s, t, saveOptions)
                                                End Using
                                            Next
                                        Catch ex As Exception
                                            If throwException Then Throw ex
                                        End Try
                                    End Sub)
        addTask(task)
        task.Start()
        Try
            Await task
        Finally
            removeTask(task)
        End Try
        compressXmlSchemaSet(schemaSet)
        Return schemaSet
    End Function

    ''' <summary>
    ''' Awaitable method to process a System.Xml.Linq.XDocument and return a System.Xml.Linq.XDocument as a classXmlSchemaRequest
    ''' </summary>
    ''' <param name="uri">Uri of System.Xml.Linq.XDocument to retrieve</param>
    ''' <param name="saveToCache">wheter to add the System.Xml.Linq.XDocument to the cache</param>
    ''' <param name="throwException">wheter to throw exceptions</param>
    ''' <returns></returns>
    Public Async Function processXDocumentRequest(uri As Uri, saveToCache As Boolean, Optional throwException As Boolean = True) As Task(Of classXDocumentRequest)
        Dim dr As New classXDocumentRequest(uri)
        If IsNothing(uri) Then
            Stop
        End If
        Dim task As Task = New Task(Sub()
                                        Try
                                            Dim readerSettings As New XmlReaderSettings
                                            readerSettings.XmlResolver = xmlUrlResolver
                                            readerSettings.Async = True
                                            If debugOn(enumDebugFlags.retriever) Then Console.WriteLine("retriever requestingXDocument:{0}",
                                          uri.AbsoluteUri)
                                            Using reader As XmlReader = XmlReader.Create(uri.AbsoluteUri, readerSettings)
                                            dr.xDocument = XDocument.Load(reader)
                                            ' The manager is built after XDocument.Load, so the
                                            ' name table already holds the names read from the
                                            ' document.
                                            dr.xmlNamespaceManager = New XmlNamespaceManager(reader.NameTable)
                                            setXmlNamespaceManager(dr.xDocument, dr.xmlNamespaceManager)
                                            End Using
                                            If xmlUrlResolver.cacheType = enumCacheType.fileCache AndAlso
                                        saveToCache AndAlso dr.exception Is Nothing Then
                                                xmlUrlResolver.updateFileCache(uri, dr.xDocument)
                                            End If
                                        Catch ex As Exception
                                            dr.exception = ex
                                            If throwException Then Throw ex
                                        End Try
                                    End Sub)
        addTask(task)
        If debugOn(enumDebugFlags.retriever) Then Console.WriteLine("retriever start:{0} taskCount:{1}", uri.AbsoluteUri, tasks.Count)
        task.Start()
        Try
            Await task
        Finally
            If debugOn(enumDebugFlags.retriever) Then Console.WriteLine("retriever done:{0} taskCount:{1}", uri.AbsoluteUri, tasks.Count)
            removeTask(task)
        End Try
        Return dr
    End Function
    ''' <summary>
    ''' Awaitable method to process a System.Xml.XmlDocument and return a System.Xml.XmlDocument as a classXmlSchemaRequest
    ''' </summary>
    ''' <param name="uri">URI of the System.Xml.XmlDocument to retrieve</param>
    ''' <param name="saveToCache">whether to save to cache</param>
    ''' <param name="throwException">whether to throw exceptions</param>
    ''' <returns></returns>
    Public Async Function processXmlDocumentRequest(uri As Uri, saveToCache As Boolean, Optional throwException As Boolean = True) As Task(Of classXmlDocumentRequest)
        Dim dr As New classXmlDocumentRequest(uri)
        Dim task As Task = New Task(Sub()
                                        Try
                                            Dim readerSettings As New XmlReaderSettings
                                            readerSettings.XmlResolver = xmlUrlResolver
                                            readerSettings.Async = True
                                            If debugOn(enumDebugFlags.retriever) Then Console.WriteLine("retriever requestingXmlDocument:{0}",
                                          uri.AbsoluteUri)
                                            ' Using disposes the reader even when Load throws.
                                            Using reader As XmlReader = XmlReader.Create(uri.AbsoluteUri, readerSettings)
                                                dr.xmlDocument.Load(reader)
                                            End Using
                                            If xmlUrlResolver.cacheType = enumCacheType.fileCache AndAlso
                                        saveToCache AndAlso dr.exception Is Nothing Then
                                                xmlUrlResolver.updateFileCache(uri, dr.xmlDocument)
                                            End If
                                        Catch ex As Exception
                                            dr.exception = ex
                                            If throwException Then Throw ex
                                        End Try
                                    End Sub)
        addTask(task)
        If debugOn(enumDebugFlags.retriever) Then Console.WriteLine("retriever start:{0} taskCount:{1}", uri.AbsoluteUri, tasks.Count)
        task.Start()
        Try
            Await task
        Finally
            If debugOn(enumDebugFlags.retriever) Then Console.WriteLine("retriever done:{0} taskCount:{1}", uri.AbsoluteUri, tasks.Count)
            removeTask(task)
        End Try
        Return dr
    End Function
    ''' <summary>
    ''' wrapper
    ''' </summary>
    ''' <param name="sender">object</param>
    ''' <param name="e">xmlUrlResolverEventArgs</param>
    Private Sub xmlUrlResolver_update(sender As Object, e As xmlUrlResolverEventArgs)
        ' The event is raised again with Me as sender, so subscribers see this retriever rather
        ' than the shared resolver.
        RaiseEvent update(Me, e)
    End Sub

    Public Event stateChanged As EventHandler(Of enumState)
    Public Event update As EventHandler(Of xmlUrlResolverEventArgs)

    ''' <summary>
    ''' object to manage the retrieval of an XDocument
    ''' </summary>
    Public Class classXDocumentRequest
        Public Property uri As Uri
        Public Property xDocument As XDocument
        Public Property xmlNamespaceManager As XmlNamespaceManager
        Public Property exception As Exception
        Public Sub New(uri As Uri)
            Me.uri = uri
        End Sub
    End Class
    ''' <summary>
    ''' object to manage the retrieval and parsing of a single schema.
    ''' </summary>
    Public Class classXmlSchemaRequest
        Public Property uri As Uri
        ''' <summary>
        ''' Each request creates its own XmlSchemaSet. processSchemaRequest relies on it being
        ''' non-null when it adds the schema.
        ''' </summary>
        Public Property xmlSchemaSet As New XmlSchemaSet
        Public Property xmlSchema As XmlSchema
        Public Property xmlNamespaceManager As XmlNamespaceManager
        Public Property exception As Exception
        Public Sub New(uri As Uri)
            Me.uri = uri
        End Sub
    End Class
    ''' <summary>
    ''' object to manage the retrieval of an XmlDocument
    ''' </summary>
    Public Class classXmlDocumentRequest
        Public Property uri As Uri
        ''' <summary>
        ''' The document exists from construction, so Load fills this instance in place.
        ''' </summary>
        Public Property xmlDocument As New XmlDocument
        Public Property exception As Exception
        Public Sub New(uri As Uri)
            Me.uri = uri
        End Sub
    End Class
End Class
