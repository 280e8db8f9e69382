' Models an XBRL taxonomy on top of classXbrlSchema, loading a root schema plus its
' imports/includes through a classXmlRetriever and exposing a short status title. loadAsync
' switches the inherited state to loading, fills the schema through load, and marks it ok, or
' restores the prior state on failure. mergeAsync adds further schema sets into the shared
' xmlSchemaSetManager without touching state. loadLabelsAsync then reads label linkbaseRefs from
' that same schema set, so schemas loaded or merged earlier decide which labels appear. Each async
' method registers progress items and removes them in a Finally block, so they are removed even
' when retrieval throws.
Imports libCommon

''' <summary>
''' Encapsulates an XBRL taxonomy
''' <remarks>
''' Consists of:
''' 1. Loading the schemas (root plus any import/includes)
''' 2. Loading any linkbaseRefs
''' 3. Loading the contents of the linkbaseRef 
''' 4. Loading with any xlink:href links to other linkbases</remarks>
''' </summary>
Public Class classXbrlTaxonomy
    Inherits classXbrlSchema

    ''' <summary>
    ''' Payload for the loading event: a task title paired with a completion percentage.
    ''' </summary>
    Public Class loadProgressArgs
        Public taskTitle As String
        Public percentComplete As Single
        Public Sub New(taskTitle As String, percentComplete As Single)
            Me.taskTitle = taskTitle
            Me.percentComplete = percentComplete
        End Sub
    End Class

    ''' <summary>
    ''' Maps the inherited state to a display title; any state outside the three handled cases keeps
    ''' the "{state not found}" default.
    ''' </summary>
    Public ReadOnly Property shortTitle As String
        Get
            Dim myTitle As String = "{state not found}"

            Select Case state
                Case classXbrlSchema.enumState.empty
                    myTitle = "No taxonomy"
                Case classXbrlSchema.enumState.loading
                    myTitle = "Loading"
                Case classXbrlSchema.enumState.ok
                    Dim guessedDate As Date = Date.MinValue
                    ' When loaded, the year of a date parsed from the namespace is preferred,
                    ' falling back to "OK".
                    If tryGuessDate(guessedDate) = True Then
                        myTitle = guessedDate.Year.ToString
                    Else
                        myTitle = "OK"
                    End If
            End Select

            Return myTitle

        End Get
    End Property

    ''' <summary>
    ''' The same year string is inserted twice, once as a folder segment and once in the entry-point
    ''' file name.
    ''' </summary>
    Public Shared Function guessEntryPoint(_year As Integer) As Uri
        Dim yearSuffix As String
        yearSuffix = _year.ToString
        Return New Uri("http://xbrl.fasb.org/us-gaap/" & yearSuffix & "/entire/us-gaap-entryPoint-all-" & yearSuffix & "-01-31.xsd")
    End Function

    Public Function tryGuessDate(ByRef [date] As Date) As Boolean
        tryGuessDate = False

        ' Only the text after the final "/" of the target namespace is tested; a namespace ending
        ' in "/" yields an empty last segment, which fails IsDate and returns False.
        Dim split As String() = targetNamespace.NamespaceName.Split("/")
        If split.Count > 0 Then
            Dim datePart As String = split(split.Count - 1)
            If IsDate(datePart) Then
                ' The string is converted implicitly to a Date through the ByRef argument.
                [date] = datePart
                Return True
            End If
        End If

    End Function

#Region "load"

    Private path As String


    Public Event loading As EventHandler(Of loadProgressArgs)



#Region "load taxonomy: root and any import/includes"
    Public Async Function loadAsync(retriever As classXmlRetriever, uri As Uri, saveToCache As Boolean) As Task

        ' Kept so that a failed load can put the object back into whatever state it had before.
        Dim priorState As enumState = state
        state = enumState.loading

        '+setup progress reporting
        Dim piLoadTaxonomy As New classProgressReporter.classItem("load taxonomy files", 20, 0, 100, True)
        Dim pi As New classProgressReporter.classItem("processing taxonomy files", 10, Nothing, 1, False)
        progressReporter.add(piLoadTaxonomy, pi)
        Dim timer As New Stopwatch
        Try
        timer.Start()

        'retrieve and load file + any imports/includes

        Dim result As classXmlRetriever.classXmlSchemaRequest =
                Await retriever.processSchemaRequest(uri, classXmlRetriever.enumSaveOptions.savePermanently, True)
        ' Timings are only written to the console when the showTiming debug flag is on.
        If debugOn(enumDebugFlags.showTiming) Then Console.WriteLine("xbrlTaxonomy processSchemaRequest:{0}", timer.ElapsedMilliseconds)

        timer.Restart()
        load(uri, result.xmlSchema, result.xmlSchemaSet, result.xmlNamespaceManager)
        ' The processing item has a total of one unit, so this marks it finished.
        pi.jobUnitsComplete = 1
        timer.Stop()
        If debugOn(enumDebugFlags.showTiming) Then Console.WriteLine("xbrlTaxonomy load:{0}", timer.ElapsedMilliseconds)

        state = enumState.ok

        Catch
            ' Rethrowing after the restore lets callers see the original exception while the state
            ' stays consistent.
            state = priorState
            Throw
        Finally
        '-end progress reporting
        progressReporter.remove(piLoadTaxonomy, pi)
        End Try

    End Function
#End Region

#Region "merge schema(s)"
    ''' <summary>
    ''' Unlike loadAsync, this leaves state alone and only extends the existing schema set.
    ''' </summary>
    Public Async Function mergeAsync(retriever As classXmlRetriever, uri As Uri, saveToCache As Boolean) As Task

        '+setup progress reporting
        Dim piLoadTaxonomy As New classProgressReporter.classItem("load schema files", 20, 0, 100, True)
        Dim pi As New classProgressReporter.classItem("processing schema files", 10, Nothing, 1, False)
        progressReporter.add(piLoadTaxonomy, pi)
        Try

            'retrieve and load file + any imports/includes

            Dim result As classXmlRetriever.classXmlSchemaRequest =
                    Await retriever.processSchemaRequest(uri, classXmlRetriever.enumSaveOptions.savePermanently, True)

            'add into schema manager
            xmlSchemaSetManager.xmlSchemaSet.Add(result.xmlSchemaSet)

            pi.jobUnitsComplete = 1

        Finally
            '-end progress reporting
            progressReporter.remove(piLoadTaxonomy, pi)
        End Try

    End Function

#End Region

#Region "load each linkbase and any extended links to other linkbases"
    Public Async Function loadLabelsAsync(retriever As classXmlRetriever, saveToCache As Boolean, Optional pi As classProgressReporter.classItem = Nothing) As Task(Of Boolean)
        Dim committedRefs As List(Of classXbrlSchema.classAnnotation.classAppInfo.classLinkbaseRef) =
                moduleXbrlGeneral.getSchemaSetLinkbaseRefs(xmlSchemaSetManager, moduleXbrlGeneral.xbrlSpec.getXNamespace("roleLabelLinkbaseRef").NamespaceName, True)

        ' Cleared first so that repeated calls rebuild labels instead of piling onto earlier
        ' results.
        labels.clear()
        ' The optional progress item is sized to the number of linkbaseRefs, and one unit is added
        ' per loop pass.
        If Not IsNothing(pi) Then pi.jobUnitsTotal = committedRefs.Count

        For Each linkbaseRef As clXBRL.classXbrlSchema.classAnnotation.classAppInfo.classLinkbaseRef In committedRefs

            'retrieve and load linkbase
            Dim lbUri As Uri = getUri(linkbaseRef.href, Nothing, UriKind.Absolute, True)
            Dim linkbaseRefElementName As XName = Nothing
            Dim defaultLinkRole As XName = Nothing
            Dim defaultArcRole As XName = Nothing
            ' Fills the three ByRef names from the linkbaseRef role; they start as Nothing and are
            ' passed on to getLinkbaseAsync.
            moduleXBRLSpecification.setLinkbaseXNames(linkbaseRef.role, linkbaseRefElementName, defaultLinkRole, defaultArcRole)
            Dim linkbase As clXBRL.classXbrlLinkbase =
                    Await getLinkbaseAsync(lbUri, linkbaseRef.role, linkbaseRefElementName, defaultLinkRole, defaultArcRole, retriever, saveToCache)

            ' Only linkbases whose refRole is the label linkbase role are merged into labels; any
            ' others are still retrieved but ignored here.
            If linkbase.refRole = moduleXbrlGeneral.xbrlSpec.getXNamespace("roleLabelLinkbaseRef") Then
                labels.merge(uri, linkbase)
            End If

            If Not IsNothing(pi) Then pi.jobUnitsComplete += 1

        Next

        ' The method returns True once every ref has been processed; a failure inside the loop
        ' surfaces as an exception instead.
        Return True

    End Function

#End Region

#End Region
End Class
