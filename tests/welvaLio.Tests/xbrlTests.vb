Imports clXBRL
Imports clXBRL.moduleXbrlGeneral
Imports libCommon

' 001_clXBRL: the specification the start refreshes, the names and the instance documents the
' import jobs read.
Public Class xbrlTests

    ''' <summary>
    ''' The instance holds a duration context and an instant context, with three facts: a numeric
    ''' fact with decimals of -3, a nil fact and a text fact in the instant context.
    ''' </summary>
    Private Const instanceText As String =
        "<xbrli:xbrl xmlns:xbrli='http://www.xbrl.org/2003/instance' xmlns:link='http://www.xbrl.org/2003/linkbase' xmlns:xlink='http://www.w3.org/1999/xlink' xmlns:xsi='http://www.w3.org/2001/XMLSchema-instance' xmlns:t='http://example.com/t'>" &
        "<link:schemaRef xlink:type='simple' xlink:href='t.xsd'/>" &
        "<xbrli:context id='FY2019'><xbrli:entity><xbrli:identifier scheme='http://www.sec.gov/CIK'>0000012345</xbrli:identifier></xbrli:entity>" &
        "<xbrli:period><xbrli:startDate>2019-01-01</xbrli:startDate><xbrli:endDate>2019-12-31</xbrli:endDate></xbrli:period></xbrli:context>" &
        "<xbrli:context id='I2019'><xbrli:entity><xbrli:identifier scheme='http://www.sec.gov/CIK'>0000012345</xbrli:identifier></xbrli:entity>" &
        "<xbrli:period><xbrli:instant>2019-12-31</xbrli:instant></xbrli:period></xbrli:context>" &
        "<t:Revenues id='f1' contextRef='FY2019' decimals='-3'>1000000</t:Revenues>" &
        "<t:Note contextRef='FY2019' xsi:nil='true'/>" &
        "<t:EntityName contextRef='I2019'>Example Corp</t:EntityName></xbrli:xbrl>"

    <Fact>
    Public Sub refreshedSpecificationMapsPrefixesToNamespaces()
        initializeProgramGlobals()
        ' The specification is shared, so it is refreshed first to undo any merge an earlier test
        ' made.
        xbrlSpec.refresh()
        Assert.Equal("http://www.xbrl.org/2003/instance", xbrlSpec.getXNamespace("xbrli").NamespaceName)
        Assert.Equal("http://www.xbrl.org/2003/linkbase", xbrlSpec.link.NamespaceName)
        ' An unknown prefix gives Nothing instead of an exception.
        Assert.Null(xbrlSpec.getXNamespace("nope"))
        ' a newer dei namespace in a document moves the specification; refresh resets it
        xbrlSpec.merge(XDocument.Parse("<x xmlns:dei='http://xbrl.sec.gov/dei/2019-01-31'/>"))
        Assert.Equal("http://xbrl.sec.gov/dei/2019-01-31", xbrlSpec.dei.NamespaceName)
        xbrlSpec.refresh()
        Assert.NotEqual("http://xbrl.sec.gov/dei/2019-01-31", xbrlSpec.dei.NamespaceName)
    End Sub

    <Fact>
    Public Sub instanceDocumentGivesItsContextsAndFactsBack()
        initializeProgramGlobals()
        Dim xd = XDocument.Parse(instanceText)
        Dim x As New classXbrl
        x.load(New Uri("file:///tmp/instance.xml"), xd, moduleXML.getXmlNamespaceManager(xd))
        Assert.Equal(2, x.dicContexts.Count)
        ' The nil fact is counted with the others, so three facts are loaded.
        Assert.Equal(3, x.elements.Count)
        Dim c As classXbrlContext = Nothing
        Assert.True(x.tryGetContext("FY2019", c))
        Assert.Equal(#1/1/2019#, c.period.startDate.Value)
        Assert.Equal(#12/31/2019#, c.period.endDate.Value)
        Dim t As XNamespace = "http://example.com/t"
        Assert.Equal("1000000", x.getElementValue(t + "Revenues", "FY2019"))
        ' The decimals attribute is parsed as a number, -3.
        Assert.Equal(-3.0, x.getElement(t + "Revenues", "FY2019").decimals)
        Assert.True(x.getElement(t + "Note", "FY2019").nil)
        Dim v As String = Nothing
        ' Revenues exists only in the duration context, so a lookup with the instant context
        ' returns False.
        Assert.False(x.tryGetElementValue(v, t + "Revenues", "I2019"))

        ' an inline document: its facts and, through its relationships, their footnotes
        Dim inline = XDocument.Parse(
            "<html xmlns='http://www.w3.org/1999/xhtml' xmlns:ix='http://www.xbrl.org/2013/inlineXBRL' xmlns:xbrli='http://www.xbrl.org/2003/instance' xmlns:link='http://www.xbrl.org/2003/linkbase' xmlns:xlink='http://www.w3.org/1999/xlink' xmlns:t='http://example.com/t'><body>" &
            "<ix:header><ix:references><link:schemaRef xlink:type='simple' xlink:href='t.xsd'/></ix:references><ix:resources>" &
            "<xbrli:context id='FY2019'><xbrli:entity><xbrli:identifier scheme='http://www.sec.gov/CIK'>0000012345</xbrli:identifier></xbrli:entity><xbrli:period><xbrli:startDate>2019-01-01</xbrli:startDate><xbrli:endDate>2019-12-31</xbrli:endDate></xbrli:period></xbrli:context>" &
            "</ix:resources></ix:header>" &
            "<p><ix:nonNumeric name='t:Note' id='f1' contextRef='FY2019'>Revised</ix:nonNumeric></p>" &
            "<ix:footnote id='fn1' xml:lang='en'>Restated</ix:footnote>" &
            "<ix:relationship arcrole='http://www.xbrl.org/2003/arcrole/fact-footnote' fromRefs='f1' toRefs='fn1'/></body></html>")
        Dim ix As New classXbrl
        ix.load(New Uri("file:///tmp/instance.htm"), inline, moduleXML.getXmlNamespaceManager(inline))
        ' The inline document has one fact, the nonNumeric note.
        Assert.Single(ix.elements)
        Dim footnote = ix.footnotes.dicResourceByKey.Single
        ' The footnote's key is the fact's href, built from the document's URI, "#" and the fact
        ' id. Its label is the footnote id and its value is the footnote's text.
        Assert.Equal({"file:///tmp/instance.htm#f1", "fn1", "Restated"}, {footnote.Key.href, footnote.Value.label, footnote.Value.value})
    End Sub

    ' The role definition an import makes a statement's sheet title of.
    <Fact>
    Public Sub roleDefinitionGivesNumberTypeAndTheWholeTitle()
        Dim type As moduleSysEnums.enumPresentationType
        Dim number As Integer
        Dim title As String = Nothing
        ' The definition splits on " - ": "0004" gives the number 4, "Disclosure" gives the type,
        ' and the rest is the title.
        classXbrlRoleTypeDefinition.parse("0004 - Disclosure - Long-term Debt", type, number, title)
        Assert.Equal(4, number)
        Assert.Equal(moduleSysEnums.enumPresentationType.disclosure, type)
        Assert.Equal("Long-term Debt", title)
    End Sub

    <Fact>
    Public Sub qualifiedNameOfAnUnmappedNamespaceIsRefused()
        initializeProgramGlobals()
        ' The name manager starts from no element, so it knows only the names that add registers.
        Dim nm As New classXbrlNameManager(CType(Nothing, XElement))
        nm.add("us-gaap", "http://fasb.org/us-gaap/2019-01-31", New Uri("http://xbrl.fasb.org/us-gaap/2019/elts/us-gaap-2019-01-31.xsd"))
        Dim qv As String = Nothing
        ' A qName in a registered namespace comes back as prefix:local, here "us-gaap:Assets".
        Assert.True(nm.tryGetQNameValue(qv, New qName("http://fasb.org/us-gaap/2019-01-31", "Assets")))
        Assert.Equal("us-gaap:Assets", qv)
        Assert.False(nm.tryGetQNameValue(qv, New qName("http://example.com/unmapped", "Assets")))
        Dim xn As XName = Nothing
        ' An unknown prefix in a qualified name throws, instead of returning False like the
        ' unmapped namespace above.
        Assert.Throws(Of clXBRL.prefixNotFoundException)(Function() nm.tryGetXNameFromQNameValue(xn, "nope:Assets"))
        ' With throwException False, an unmapped namespace gives False instead of an exception.
        Assert.False(nm.tryGetXNameFromXName(xn, XName.Get("Assets", "http://example.com/unmapped"), throwException:=False))
        ' a qName of an XName or an href holds the namespace
        Dim q As qName = Nothing
        Assert.True(nm.tryGetQName(q, XName.Get("Assets", "http://fasb.org/us-gaap/2019-01-31")))
        Assert.True(nm.tryGetQNameValue(qv, q))
        ' The href's schema location is matched to the registered schema, and the qName takes that
        ' schema's namespace.
        Assert.True(nm.tryGetQName(q, New classHref("http://xbrl.fasb.org/us-gaap/2019/elts/us-gaap-2019-01-31.xsd#us-gaap_Assets")))
        Assert.Equal("http://fasb.org/us-gaap/2019-01-31", q.namespaceName)
        ' not strictly, an href into another release of a registered taxonomy finds the registered one
        Dim uri As Uri = Nothing
        ' With strict False, an href into another release's schema resolves to the registered
        ' schema and keeps its fragment.
        Assert.True(nm.tryGetUri(uri, "http://xbrl.fasb.org/us-gaap/2020/elts/us-gaap-2020-01-31.xsd#us-gaap_Assets", strict:=False))
        Assert.Equal("http://xbrl.fasb.org/us-gaap/2019/elts/us-gaap-2019-01-31.xsd#us-gaap_Assets", uri.AbsoluteUri)
    End Sub

End Class
