Imports System.IO
Imports System.IO.Compression
Imports System.Runtime.CompilerServices
Imports clXBRL
Imports clXBRL.moduleXbrlGeneral
Imports libCommon
Imports libCommon.moduleSysGeneral
Imports libInstance

' Issue 10: Import File (a filing zip through clXBRL into an instance) and Import Web (formEdgar on the
' stand-in EDGAR server). The sample filing and the reduced XBRL registries it needs are test data.
Public Class importTests

    <Fact>
    Public Async Function sampleZipImportsItsPeriodsAndFacts() As Task
        initializeImport()
        Dim zip = sampleZip()
        Dim entryName As String = Nothing
        Assert.True(tryGetXbrlEntryName(entryName, zip, True))
        Dim xbrlDoc = Await classXbrl.getAsync(New classXmlRetriever, New Uri(Path.Combine(zip, entryName)))
        Assert.Null(xbrlDoc.exception)
        xbrlSpec.updateXbrlSpecification(xbrlDoc)
        xbrlDoc.xbrlSchema.mergeDataTypes(True)
        Dim instance As New classInstance
        Await instance.loadAsync(xbrlDoc)
        Console.WriteLine(instance.getStats(True).ToString)
    End Function

    ''' <summary>Test data under tests/welvaLio.Tests/data (found from this source file's place).</summary>
    Private Shared Function dataPath(name As String, <CallerFilePath> Optional source As String = "") As String
        Return Path.Combine(Path.GetDirectoryName(source), "data", name)
    End Function

    ''' <summary>The sample filing's documents zipped into a new temporary file.</summary>
    Private Shared Function sampleZip() As String
        Dim zip = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName() & ".zip")
        ZipFile.CreateFromDirectory(dataPath("filing"), zip)
        Return zip
    End Function

    ''' <summary>
    ''' What the import needs besides the program's globals: the url resolver with its file cache
    ''' (globalInitialize), the registries' documents in that cache as if fetched once from
    ''' www.xbrl.org and xbrl.sec.gov (reduced copies in data/fileCache), and the measure and data
    ''' type registries (initializeXbrl).
    ''' </summary>
    Private Shared Sub initializeImport()
        initializeProgramGlobals()
        If xmlUrlResolver Is Nothing Then globalInitialize()
        Dim root = dataPath("fileCache")
        For Each file In Directory.GetFiles(root, "*", SearchOption.AllDirectories)
            xmlUrlResolver.updateFileCache(New Uri("http://" & file.Substring(root.Length + 1).Replace("\"c, "/"c)), XDocument.Load(file))
        Next
        initializeXbrl().Wait()
    End Sub

End Class
