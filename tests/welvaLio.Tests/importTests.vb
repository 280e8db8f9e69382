Imports System.IO
Imports System.IO.Compression
Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports clXBRL
Imports clXBRL.moduleXbrlGeneral
Imports libCommon
Imports libCommon.moduleSysGeneral
Imports libInstance

' Import File (a filing zip through clXBRL into an instance, as classInstanceFileHelper.importFile
' calls it) and Import Web (libEdgar's formEdgar on the stand-in EDGAR server of stubs/EdgarServer). The
' sample filing is test data under data/; the index and submission the server serves, and reduced copies of
' the XBRL registries the import reads (put into the file cache as if fetched once), are the stand-in
' server's folder stubs/EdgarServer/web.
Public Class importTests

    <Fact>
    Public Async Function sampleZipImportsItsPeriodsAndFacts() As Task
        initializeProgramGlobals()
        Await initializeImport()
        ' an HTML page ahead of the instance in the zip is passed over
        Dim zip = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName() & ".zip")
        Using archive = ZipFile.Open(zip, ZipArchiveMode.Create)
            Using writer As New StreamWriter(archive.CreateEntry("cover.htm").Open)
                writer.Write("<!DOCTYPE html><html><body>Cover</body></html>")
            End Using
            For Each file In Directory.GetFiles(dataPath("filing"))
                archive.CreateEntryFromFile(file, Path.GetFileName(file))
            Next
        End Using
        Dim instance = Await importZip(zip)

        Assert.Equal("Bridgewater Builders Inc", instance.entity.EntityRegistrantName.ToString)
        ' the two years lie in no fiscal year of the filing: forever holds them, oldest first
        Dim forever = instance.eras.getEra("forever")
        Assert.Equal({#12/31/2018#, #12/31/2019#}, instance.eras.getEras.Where(Function(e) e.startDate.HasValue).Select(Function(e) e.endDate.Value))
        Assert.All(forever.children, Sub(e) Assert.Same(forever, e.parent))
        Dim facts = instance.facts.getFacts
        Assert.Equal(10, facts.Count)
        Dim revenues = facts.Where(Function(f) f.concept.xbrlName.ToString = "entity:Revenues").ToDictionary(Function(f) f.endDate.Value.Year, Function(f) CDec(f.value))
        Assert.Equal(12500000D, revenues(2019))
        Assert.Equal(11200000D, revenues(2018))
        Assert.Equal("USD", facts.Single(Function(f) f.concept.xbrlName.ToString = "entity:Assets" AndAlso f.endDate = #12/31/2019#).unit.id)
        ' an instant concept's value in a period that has a start date
        Dim assetsFact = facts.Single(Function(f) f.concept.xbrlName.ToString = "entity:Assets" AndAlso f.endDate = #12/31/2019#)
        Dim assets = instance.facts.getValue("entity:Assets", instance.eras.getEras.Single(Function(e) e.startDate.HasValue AndAlso e.endDate = #12/31/2019#), unit:=assetsFact.unit)
        Assert.Equal(classInstance.classValue.enumState.ok, assets.state)
        Assert.Equal(CDbl(assetsFact), assets.value)
    End Function

    ' An imported instance saved to a file opens again with its facts' units and its labels.
    <Fact>
    Public Async Function importedInstanceSavedAndOpenedKeepsFactsUnitsAndLabels() As Task
        initializeProgramGlobals()
        Await initializeImport()
        Dim imported = Await importZip(sampleZip())
        Dim halfLabel = "Revenues, second"
        imported.labels.tryAddUpdate(halfLabel, New classXbrlName("entity:Revenues"), 1.5F, lang:="en-US")
        ' a fact added to the instance is saved with the imported ones
        Dim revenues = imported.facts.getFacts.First(Function(f) f.concept.xbrlName.ToString = "entity:Revenues")
        imported.facts.addOrUpdate(New classFacts.classFact(imported.facts, revenues.concept, #1/1/2017#, #12/31/2017#, unit:=revenues.unit, value:=9000000D))
        imported.fileName = Path.GetTempFileName()
        imported.save()

        ' Open: the file's document makes the instance (as classInstance.tryGet does once its namespace is checked).
        Dim opened As New classInstance(XDocument.Load(imported.fileName))
        Assert.Equal(imported.entity.uniqueIdentifierMethod, opened.entity.uniqueIdentifierMethod)
        ' the periods under forever keep it as their parent
        Dim forever = opened.eras.getEra("forever")
        Assert.NotEmpty(forever.children)
        Assert.All(forever.children, Sub(e) Assert.Same(forever, e.parent))
        ' Each fact as the file holds it: name, id, dates, unit and value (the nil one has none).
        Dim factXml = Function(instance As classInstance) instance.facts.getFacts.Select(Function(f) f.xElement.ToString).OrderBy(Function(t) t)
        Assert.Equal(factXml(imported), factXml(opened))
        Assert.Equal(11, opened.facts.count)
        Dim shares = opened.facts.getFacts.Single(Function(f) f.concept.xbrlName.ToString = "entity:SharesOutstanding")
        Assert.Equal({"shares", "1000000"}, {shares.unit.id, shares.value})
        Assert.Null(shares.startDate)
        Dim label As String = Nothing
        Assert.True(opened.labels.tryGetValue(label, New classXbrlName("entity:Revenues"), lang:="en-US"))
        Assert.Equal("Contract revenues", label)
        ' a label of a fractional order keeps it
        Assert.True(opened.labels.tryGetValue(label, New classXbrlName("entity:Revenues"), 1.5F, lang:="en-US"))
        Assert.Equal(halfLabel, label)
    End Function

    ' A statement in an opened file (as classStatement writes it) is read and saved again whole.
    <Fact>
    Public Async Function statementOfAnOpenedFileIsSavedAgainWithItsAxisAndLineItem() As Task
        initializeProgramGlobals()
        Await initializeImport()
        Dim imported = Await importZip(sampleZip())
        Dim app = applicationNamespace
        Dim xd = imported.xDocument
        xd.Root.Element(app + "statements").Element(app + "statements").Add(
            New XElement(app + "statement", New XAttribute("id", "s1"), New XAttribute("sheetName", "Income"), New XAttribute("roleUri", "http://example.com/role/income"),
                         New XElement(app + "segment", New XElement(app + "axisItem", New XAttribute(app + "type", "domain"), New XAttribute(app + "xbrlName", "entity:Revenues"), New XAttribute(app + "order", "1"))),
                         New XElement(app + "lineItem", New XAttribute(app + "concept", "entity:Revenues"), New XAttribute(app + "unitId", "USD"), New XAttribute(app + "wsValueType", "percent"))))

        Dim opened As New classInstance(xd)
        Dim statement = opened.statements.statements.Single
        Assert.Equal({"s1", "Income", "http://example.com/role/income"}, {statement.id, statement.sheetName, statement.roleUri.ToString})
        Dim saved = opened.xDocument.Descendants(app + "statement").Single
        Assert.Equal("entity:Revenues", saved.Element(app + "segment").Element(app + "axisItem").Attribute(app + "xbrlName").Value)
        Dim lineItem = saved.Element(app + "lineItem")
        Assert.Equal({"entity:Revenues", "percent", ""}, {lineItem.Attribute(app + "concept").Value, lineItem.Attribute(app + "wsValueType").Value, lineItem.Value})
    End Function

    <Fact>
    Public Async Function zipWithoutInstanceOrWithABrokenOneIsRefused() As Task
        initializeProgramGlobals()
        Await initializeImport()
        ' importFile ends without a retry prompt when the zip has no XBRL entry ...
        Dim noInstance = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName() & ".zip")
        Using zip = ZipFile.Open(noInstance, ZipArchiveMode.Create)
            zip.CreateEntryFromFile(dataPath("filing/bwb-20191231_lab.xml"), "bwb-20191231_lab.xml")
        End Using
        Assert.False(hasXbrlEntry(noInstance))
        ' ... and shows the load's exception when the instance names a schema the zip lacks.
        Dim broken = sampleZip()
        Using zip = ZipFile.Open(broken, ZipArchiveMode.Update)
            zip.GetEntry("bwb-20191231.xsd").Delete()
        End Using
        Dim ex = Await Assert.ThrowsAnyAsync(Of Exception)(Function() importZip(broken))
        Assert.Contains("bwb-20191231.xsd", ex.Message)
    End Function

    <Fact>
    Public Sub edgarIndexListsTheCompaniesAndFormsOfAQuarter()
        initializeProgramGlobals()
        onEdgarForm(Sub(form)
                        ' Index lines of forms 8 and 10 only, one company per CIK, by name; the S-1 filer is left out.
                        Assert.Equal({"BRIDGEWATER BUILDERS INC", "HARBOR PAVING CO"}, itemTexts(control(form, "icbCompanyName")))
                        ' The first company is selected, with its forms by type.
                        Assert.Equal({"10-K", "8-K"}, itemTexts(control(form, "icbForm")).Select(Function(t) t.Split(" "c)(0)))
                    End Sub)
    End Sub

    <Fact>
    Public Sub filingDownloadedFromEdgarBecomesTheSampleZip()
        initializeProgramGlobals()
        onEdgarForm(Sub(form)
                        ' The 10-K of the first company, then Load.
                        control(form, "icbForm").SelectedIndex = 0
                        control(form, "rbLoad").PerformClick()
                        waitFor(Function() Not form.cancelled)
                        Assert.False(form.cancelled)
                        Using downloaded As New ZipArchive(form.filing.toZip), sample = ZipFile.OpenRead(sampleZip())
                            Assert.Equal(sample.Entries.Select(Function(e) e.Name).OrderBy(Function(n) n), downloaded.Entries.Select(Function(e) e.Name).OrderBy(Function(n) n))
                            For Each entry In sample.Entries
                                Assert.True(XNode.DeepEquals(XDocument.Load(entry.Open), XDocument.Load(downloaded.GetEntry(entry.Name).Open)), entry.Name)
                            Next
                        End Using
                    End Sub)
    End Sub

    ' The helpers below touch libCommon's and clXBRL's modules, whose initializers need the program's
    ' globals, so they are not inlined into the tests before initializeProgramGlobals runs.

    <MethodImpl(MethodImplOptions.NoInlining)>
    Private Shared Function hasXbrlEntry(zip As String) As Boolean
        Return tryGetXbrlEntryName(Nothing, zip, True)
    End Function

    ''' <summary>importFile's calls on the zip, without its dialogs.</summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Private Shared Async Function importZip(zip As String) As Task(Of classInstance)
        Dim entryName As String = Nothing
        tryGetXbrlEntryName(entryName, zip, True)
        Dim xbrlDoc = Await classXbrl.getAsync(New classXmlRetriever, New Uri(Path.Combine(zip, entryName)))
        If xbrlDoc.exception IsNot Nothing Then Throw xbrlDoc.exception
        xbrlSpec.updateXbrlSpecification(xbrlDoc)
        xbrlDoc.xbrlSchema.mergeDataTypes(True)
        Dim instance As New classInstance
        Await instance.loadAsync(xbrlDoc)
        Return instance
    End Function

    ''' <summary>
    ''' What the import needs besides the program's globals: the url resolver with its file cache
    ''' (globalInitialize), the registries' documents in that cache as if fetched once from
    ''' www.xbrl.org and xbrl.sec.gov (reduced copies in the stand-in server's folder, keyed by their
    ''' address), and the measure and data type registries (initializeXbrl).
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Private Shared Async Function initializeImport() As Task
        If xmlUrlResolver Is Nothing Then globalInitialize()
        Dim root = webPath()
        For Each file In {"www.xbrl.org", "xbrl.sec.gov"}.SelectMany(Function(host) Directory.GetFiles(Path.Combine(root, host), "*", SearchOption.AllDirectories))
            xmlUrlResolver.updateFileCache(New Uri("http://" & file.Substring(root.Length + 1).Replace("\"c, "/"c)), XDocument.Load(file))
        Next
        Await initializeXbrl()
    End Function

    ''' <summary>
    ''' Shows formEdgar on the stand-in server and picks 2020, QTR1 as the user does, then runs the
    ''' test on it once the index is listed. The downloads report back through the thread's
    ''' synchronization context, as on the program's UI thread; waitFor runs what they post.
    ''' </summary>
    Private Shared Sub onEdgarForm(test As Action(Of libEdgar.formEdgar))
        Dim previous = Threading.SynchronizationContext.Current
        Try
            Using server As New EdgarServer.edgarServer(webPath()), form As New libEdgar.formEdgar
                ' The EDGAR Archives address formEdgar builds its addresses on.
                Environment.SetEnvironmentVariable("EDGAR_ADDRESS", server.address & "www.sec.gov/Archives/")
                form.Show()
                ' Windows Forms installs its own context when the form's window is made.
                Threading.SynchronizationContext.SetSynchronizationContext(uiContext)
                control(form, "icbYear").Text = "2020"
                control(form, "icbQuarter").SelectedIndex = 0
                waitFor(Function() control(form, "icbCompanyName").Enabled AndAlso control(form, "icbForm").Items.Count > 0)
                test(form)
            End Using
        Finally
            Threading.SynchronizationContext.SetSynchronizationContext(previous)
        End Try
    End Sub

    ''' <summary>
    ''' Keeps what is posted to it for waitFor to run on the test's thread. (Mono's Windows Forms
    ''' context posts to the thread that first used it, which need not be this test's.)
    ''' </summary>
    Private Class postedQueueContext : Inherits Threading.SynchronizationContext
        Public ReadOnly posted As New Concurrent.ConcurrentQueue(Of Action)
        Public Overrides Sub Post(d As Threading.SendOrPostCallback, state As Object)
            posted.Enqueue(Sub() d(state))
        End Sub
    End Class
    Private Shared ReadOnly uiContext As New postedQueueContext

    ''' <summary>A designer control of the form (Friend in libEdgar).</summary>
    Private Shared Function control(form As libEdgar.formEdgar, name As String) As Object
        Return GetType(libEdgar.formEdgar).GetProperty(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(form)
    End Function

    Private Shared Function itemTexts(comboBox As Object) As IEnumerable(Of String)
        Return CType(comboBox.Items, IEnumerable).Cast(Of Object).Select(Function(o) CStr(o.Text)).ToList
    End Function

    ''' <summary>Runs the form's messages (the downloads complete on them) until the condition holds.</summary>
    Private Shared Sub waitFor(condition As Func(Of Boolean))
        Dim sw = Stopwatch.StartNew
        Dim posted As Action = Nothing
        While Not condition() AndAlso sw.ElapsedMilliseconds < 20000
            While uiContext.posted.TryDequeue(posted)
                posted()
            End While
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        End While
    End Sub

    ''' <summary>Test data under tests/welvaLio.Tests/data (found from this source file's place).</summary>
    Private Shared Function dataPath(name As String, <CallerFilePath> Optional source As String = "") As String
        Return Path.Combine(Path.GetDirectoryName(source), "data", name)
    End Function

    ''' <summary>The stand-in web server's folder, stubs/EdgarServer/web.</summary>
    Private Shared Function webPath(<CallerFilePath> Optional source As String = "") As String
        Return Path.GetFullPath(Path.Combine(Path.GetDirectoryName(source), "..", "..", "stubs", "EdgarServer", "web"))
    End Function

    ''' <summary>The sample filing's documents zipped into a new temporary file.</summary>
    Private Shared Function sampleZip() As String
        Dim zip = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName() & ".zip")
        ZipFile.CreateFromDirectory(dataPath("filing"), zip)
        Return zip
    End Function

End Class
