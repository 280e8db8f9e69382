' Holds a table of XBRL-related namespaces, keyed by prefix. Each entry has an optional schema Uri
' and a pattern saying which segments of its namespace name may vary. refresh must run first: it
' builds the table from the built-in item list, caches the common namespaces in properties through
' refreshCommon, and creates new fiscal-period and entity-scheme objects. merge then swaps in the
' namespace versions that a loaded document declares, and updateXbrlSpecification takes schema
' Uris from the absolute import locations of a schema. Matching works one segment at a time on the
' lower-cased name split at '/', with one pattern character per segment.
Imports System.Globalization
Imports System.Xml
Imports System.Xml.Linq
Imports System.Xml.Schema
Imports libCommon.moduleXML
Imports libCommon.moduleLibrary

Public Class classXbrlSpecification
    ''' <summary>
    ''' Keyed by prefix and Nothing until refresh runs, so every lookup below needs refresh first.
    ''' merge and updateXbrlSpecification change items in place and never add or remove keys.
    ''' </summary>
    Private dic As Dictionary(Of String, classItem)

    ''' <summary>
    ''' Both fields get new instances on every refresh.
    ''' </summary>
    Public xbrlFiscalPeriods As classXBRLFiscalPeriods
    Public xbrlEntityIdentifierSchemes As classXbrlEntityIdentifierSchemes

    ''' <summary>
    ''' One namespace entry, loaded only through the setter of the xElement property, which the
    ''' constructor calls.
    ''' </summary>
    Public Class classItem
        Public Property prefix As String
        Public Property xNamespace As XNamespace
        Public Property uri As Uri
        Public Property namespacePattern As String
        ''' <summary>
        ''' Missing prefix or namespacePattern attributes become empty strings, and missing
        ''' namespace or uri attributes become Nothing.
        ''' </summary>
        Public WriteOnly Property xElement As XElement
            Set(xe As XElement)
                prefix = xmlGetAttributeString(xe.Attribute("prefix"), "")
                xNamespace = xmlGetAttributeXNamespace(xe.Attribute("namespace"), Nothing)
                uri = xmlGetAttributeUri(xe.Attribute("uri"), Nothing)
                namespacePattern = xmlGetAttributeString(xe.Attribute("namespacePattern"), "")
            End Set
        End Property

        Public Sub New(xElement As XElement)
            Me.xElement = xElement
        End Sub

        ''' <summary>
        ''' Find out if this namespace equals to the given namespace base on this namespace parttern definition
        ''' </summary>
        Public Function namespaceEquals(obj As Object) As Boolean
            ' Nothing or any object that is not a classItem gives False. Only this item's pattern
            ' is applied, so a.namespaceEquals(b) can differ from b.namespaceEquals(a) when their
            ' patterns differ.
            Dim item As classItem = TryCast(obj, classItem)
            If IsNothing(item) Then Return False
            Return equalsNamespaceNames(Me.xNamespace.NamespaceName, item.xNamespace.NamespaceName, Me.namespacePattern)
        End Function
    End Class

    Public Property link As XNamespace
    Public Property xlink As XNamespace
    Public Property xsd As XNamespace
    Public Property xsi As XNamespace
    Public Property xbrli As XNamespace
    Public Property xbrldi As XNamespace
    Public Property xml As XNamespace
    Public Property xmlns As XNamespace
    Public Property dei As XNamespace
    Public Property ix As XNamespace
    Public Property dtr As XNamespace

    ''' <summary>
    ''' Built from the xlink namespace of xbrlSpec rather than this instance, so the names follow
    ''' whatever that instance last refreshed or merged.
    ''' </summary>
    Public ReadOnly Property requiredArcAttributeNames As XName()
        Get
            Return {xbrlSpec.xlink + "from", xbrlSpec.xlink + "to", xbrlSpec.xlink + "arcrole"}
        End Get
    End Property

    Public ReadOnly Property requiredResourceAttributeName As XName
        Get
            Return xbrlSpec.xlink + "label"
        End Get
    End Property

    Public Sub refresh()
        ' ToDictionary throws on a repeated prefix, so every built-in item needs a distinct
        ' prefix. Rebuilding the items discards any merged namespaces or updated Uris.
        dic = getDefaultXelement.Elements.Select(Function(xe) New classItem(xe)).ToDictionary(Function(x) x.prefix, Function(x) x)
        ' Must come after the table is rebuilt, since it reads from it.
        refreshCommon()

        xbrlFiscalPeriods = New classXBRLFiscalPeriods
        xbrlEntityIdentifierSchemes = New classXbrlEntityIdentifierSchemes
    End Sub

    ''' <summary>
    ''' Re-reads the cached namespace properties from the table, so it must run again after any
    ''' change to the items, as merge does.
    ''' </summary>
    Private Sub refreshCommon()
        link = getXNamespace("link")
        xlink = getXNamespace("xlink")
        xsd = getXNamespace("xsd")
        xsi = getXNamespace("xsi")
        xbrli = getXNamespace("xbrli")
        xbrldi = getXNamespace("xbrldi")
        xml = getXNamespace("xml")
        xmlns = getXNamespace("xmlns")
        dei = getXNamespace("dei")
        ix = getXNamespace("ix")
        dtr = getXNamespace("dtr")
    End Sub

    ''' <summary>
    ''' Builds a new list on each call, using the ix namespace of xbrlSpec.
    ''' </summary>
    Public Function getIXbrlElementNames() As List(Of XName)
        Return New List(Of XName) From {
            xbrlSpec.ix + "nonNumeric",
            xbrlSpec.ix + "nonFraction",
            xbrlSpec.ix + "continuation",
            xbrlSpec.ix + "fraction",
            xbrlSpec.ix + "numerator",
            xbrlSpec.ix + "denominator",
            xbrlSpec.ix + "footnote",
            xbrlSpec.ix + "exclude",
            xbrlSpec.ix + "header",
            xbrlSpec.ix + "hidden",
            xbrlSpec.ix + "references",
            xbrlSpec.ix + "relationship",
            xbrlSpec.ix + "resources",
            xbrlSpec.ix + "tuple"
    }
    End Function

    ''' <summary>
    ''' Facts are Elements who have a unitRef and contextRef attribute.
    ''' Elements who are Fact has names defined in following list.
    ''' </summary>
    Public Function getIXbrlFactElementNames() As List(Of XName)
        ' Four of the fourteen names returned by getIXbrlElementNames.
        Return New List(Of XName) From {
            xbrlSpec.ix + "nonFraction",
            xbrlSpec.ix + "nonNumeric",
            xbrlSpec.ix + "fraction",
            xbrlSpec.ix + "tuple"
        }
    End Function

    ''' <summary>
    ''' Gives Nothing for an unknown prefix. tryGetXNamespace tells an unknown prefix apart from an
    ''' item whose namespace is Nothing.
    ''' </summary>
    Public Function getXNamespace(prefix As String) As XNamespace
        Dim item As classItem = Nothing
        If dic.TryGetValue(prefix, item) Then
            Return item.xNamespace
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' The ByRef argument is left untouched when the prefix is unknown.
    ''' </summary>
    Public Function tryGetXNamespace(ByRef xNamespace As XNamespace, prefix As String) As Boolean
        Dim item As classItem = Nothing
        If dic.TryGetValue(prefix, item) Then
            xNamespace = item.xNamespace
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Many built-in items have no uri attribute, so known prefixes such as ix also give Nothing.
    ''' </summary>
    Public Function getUri(prefix As String) As Uri
        Dim item As classItem = Nothing
        If dic.TryGetValue(prefix, item) Then
            Return item.uri
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Returns True for a known prefix even when its Uri is Nothing.
    ''' </summary>
    Public Function tryGetUri(ByRef uri As Uri, prefix As String) As Boolean
        Dim item As classItem = Nothing
        If dic.TryGetValue(prefix, item) Then
            uri = item.uri
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Update xbrlSpecification by merging given XDocument's namespace with the same XBRL namespace and different version.
    ''' For example, link "http://www.xbrl.org/2003/linkbase" and "http://www.xbrl.org/2003/linkbase/bar" have the same namespacePattern.
    ''' This function will replace "http://www.xbrl.org/2003/linkbase" to "http://www.xbrl.org/2003/linkbase/bar"
    ''' </summary>
    Public Sub merge(xDoc As XDocument)
        Dim attrs = getXDocumentNamespaceAttributes(xDoc)
        ' Every declared namespace is tested against every item. When several declarations match
        ' one item, the last one in attribute order wins, because each replacement still matches
        ' the same pattern.
        For Each attr In attrs
            For Each classItem In dic.Values
                If equalsNamespaceNames(classItem.xNamespace.NamespaceName, attr.Value, classItem.namespacePattern) AndAlso
                    Not Object.Equals(classItem.xNamespace.NamespaceName, attr.Value) Then

                    ' The string converts implicitly to an XNamespace. The item's prefix, Uri and
                    ' pattern stay as they were.
                    classItem.xNamespace = attr.Value
                End If
            Next
        Next
        ' Lets link, xlink, dei and the other cached properties pick up the replaced namespaces.
        refreshCommon()
    End Sub

    Public Function getDefaultCultureLang() As String
        ' Name of the current thread's culture, such as 'en-US', or an empty string for the
        ' invariant culture.
        Return System.Globalization.CultureInfo.CurrentCulture.Name
    End Function

    Public Sub updateXbrlSpecification(xbrl As clXBRL.classXbrl)
        Dim [imports] As List(Of XmlSchemaImport) = Nothing
        ' Nothing changes when the schema has no imports for its own target namespace.
        If xbrl.xbrlSchema.tryGetImports([imports], xbrl.xbrlSchema.targetNamespace) Then
            ' Keys on the items' current namespaces, so imports of merged versions match only if
            ' merge ran first. Add throws if two items share one namespace.
            Dim dicUri As New Dictionary(Of XNamespace, classItem)
            For Each value In dic.Values
                dicUri.Add(value.xNamespace, value)
            Next

            For Each import As XmlSchemaImport In [imports]
                ' Only an absolute SchemaLocation is used; an import with a relative, empty or
                ' missing one is skipped.
                Dim uri As Uri = Nothing
                If Not Uri.TryCreate(import.SchemaLocation, UriKind.Absolute, uri) Then Continue For
                Dim ns As XNamespace = import.Namespace
                ' Imports whose namespace has no entry in the table are ignored.
                tryUpdateUri(ns, uri, dicUri)
            Next
        End If
    End Sub

    ''' <summary>
    ''' The map holds the same item objects as dic, so setting the Uri here changes what getUri and
    ''' tryGetUri return.
    ''' </summary>
    Private Function tryUpdateUri(ns As XNamespace, uri As Uri, dicUri As Dictionary(Of XNamespace, classItem)) As Boolean
        If dicUri.ContainsKey(ns) Then
            dicUri.Item(ns).uri = uri
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Each child item becomes one classItem in refresh, with its attributes read as in the
    ''' xElement setter.
    ''' </summary>
    Private Function getDefaultXelement() As XElement
        Return <items>
                       <item prefix="rolePresentationLinkbaseRef" namespace="http://www.xbrl.org/2003/role/presentationLinkbaseRef" namespacePattern="HX=Y=="/>
                       <item prefix="roleCalculationLinkbaseRef" namespace="http://www.xbrl.org/2003/role/calculationLinkbaseRef" namespacePattern="HX=Y=="/>
                       <item prefix="roleDefinitionLinkbaseRef" namespace="http://www.xbrl.org/2003/role/definitionLinkbaseRef" namespacePattern="HX=Y=="/>
                       <item prefix="roleLabelLinkbaseRef" namespace="http://www.xbrl.org/2003/role/labelLinkbaseRef" namespacePattern="HX=Y=="/>
                       <item prefix="roleFootnoteLinkbaseRef" namespace="http://www.xbrl.org/2003/role/footnoteLinkbaseRef" namespacePattern="HX=Y=="/>
                       <item prefix="roleReferenceLinkbaseRef" namespace="http://www.xbrl.org/2003/role/referenceLinkbaseRef" namespacePattern="HX=Y=="/>

                       <item prefix="roleDocumentation" namespace="http://www.xbrl.org/2003/role/documentation" namespacePattern="HX=Y=="/>
                       <item prefix="roleDeprecatedLabel" namespace="http://www.xbrl.org/2009/role/deprecatedLabel" namespacePattern="HX=Y=="/>
                       <item prefix="roleDeprecatedDateLabel" namespace="http://www.xbrl.org/2009/role/deprecatedDateLabel" namespacePattern="HX=Y=="/>
                       <item prefix="role" namespace="http://www.xbrl.org/2003/role" namespacePattern="HX=Y=" uri="http://www.xbrl.org/2003/xbrl-role-2003-07-31.xsd"/>
                       <item prefix="lrr" namespace="http://www.xbrl.org/2005/lrr" namespacePattern="HX=Y=" uri="https://www.xbrl.org/lrr/lrr.xml"/>
                       <item prefix="roleLabel" namespace="http://www.xbrl.org/2003/role/label" namespacePattern="HX=Y=="/>
                       <item prefix="roleTerseLabel" namespace="http://www.xbrl.org/2003/role/terseLabel" namespacePattern="HX=Y=="/>
                       <item prefix="roleFootnote" namespace="http://www.xbrl.org/2003/role/footnote" namespacePattern="HX=Y=="/>
                       <item prefix="arcroleParentChild" namespace="http://www.xbrl.org/2003/arcrole/parent-child" namespacePattern="HX=Y=="/>
                       <item prefix="arcroleFactFootnote" namespace="http://www.xbrl.org/2003/arcrole/fact-footnote" namespacePattern="HX=Y=="/>

                       <item prefix="xsd" namespace="http://www.w3.org/2001/XMLSchema" namespacePattern="HX=Y=" uri="https://www.w3.org/2009/XMLSchema/XMLSchema.xsd"/>
                       <item prefix="xmlns" namespace="http://www.w3.org/2000/xmlns" namespacePattern="HX=Y=="/>
                       <item prefix="roleLink" namespace="http://www.xbrl.org/2003/role/link" namespacePattern="HX=Y=="/>
                       <item prefix="xsi" namespace="http://www.w3.org/2001/XMLSchema-instance" namespacePattern="HX=Y=="/>
                       <item prefix="xml" namespace="http://www.w3.org/XML/1998/namespace" namespacePattern="HX=Y=="/>
                       <item prefix="link" namespace="http://www.xbrl.org/2003/linkbase" namespacePattern="HX=Y=" uri="http://www.xbrl.org/2003/xbrl-linkbase-2003-12-31.xsd"/>
                       <item prefix="xlink" namespace="http://www.w3.org/1999/xlink" namespacePattern="HX=Y=" uri="https://www.w3.org/1999/xlink.xsd"/>
                       <item prefix="xbrli" namespace="http://www.xbrl.org/2003/instance" namespacePattern="HX=Y=" uri="http://www.xbrl.org/2003/xbrl-instance-2003-12-31.xsd"/>
                       <item prefix="xbrldi" namespace="http://xbrl.org/2006/xbrldi" namespacePattern="HX=Y=="/>
                       <item prefix="xbrldt" namespace="http://xbrl.org/2005/xbrldt" namespacePattern="HX=Y==" uri="http://www.xbrl.org/2005/xbrldt-2005.xsd"/>
                       <item prefix="dei" namespace="http://xbrl.sec.gov/dei/2014-01-31" namespacePattern="HX==D" uri="http://xbrl.sec.gov/dei/2014/dei-2014-01-31.xsd"/>
                       <item prefix="utr" namespace="http://www.xbrl.org/2009/utr" namespacePattern="HX=Y=" uri="http://www.xbrl.org/utr/2013-05-17/utr.xml"/>
                       <item prefix="dtr" namespace="http://www.xbrl.org/2009/dtr" namespacePattern="HX=Y=" uri="http://www.xbrl.org/dtr/2013-03-31/dtr.xml"/>
                       <item prefix="ix" namespace="http://www.xbrl.org/2013/inlineXBRL" namespacePattern="HX=Y="/>
                       <item prefix="ixt" namespace="http://www.xbrl.org/inlineXBRL/transformation/2015-02-26" namespacePattern="HX===D"/>
                       <item prefix="iso4217" namespace="http://www.xbrl.org/2003/iso4217" namespacePattern="HX=Y=" uri="https://www.xbrl.org/2003/iso4217-2003-05-16.xsd"/>
                       <item prefix="xhtml" namespace="http://www.w3.org/1999/xhtml" namespacePattern="HX=Y="/>
                       <item prefix="wip" namespace="http://xbrl.us/wip/2016-01-31" namespacePattern="HX=Y=" uri="http://taxonomies.xbrl.us/wip/2016/elts/wip-2016-01-31.xsd"/>
                       <%= "/>" & vbLf %>
                   </items>
    End Function

    Public Shared Function equalsNamespaceNames(item As String, base As String, namespacePattern As String) As Boolean
        Dim result As Boolean = False
        Dim patterns = namespacePattern.ToCharArray
        Dim itemParts = item.ToLower.Split("/"c)
        Dim baseParts = base.ToLower.Split("/"c)
        If itemParts.Count = baseParts.Count AndAlso baseParts.Count = patterns.Count Then
            For i = 0 To itemParts.Count - 1
                If compareNamespaceNamesMatch(patterns(i), itemParts(i), baseParts(i)) Then
                    result = True
                Else
                    result = False
                    Exit For
                End If
            Next
        End If
        Return result
    End Function

    ''' <summary>
    ''' Checks one segment pair under one pattern character. Only '=' compares x with y; Y, D, H and
    ''' X look at x alone, and '*' accepts anything.
    ''' </summary>
    Private Shared Function compareNamespaceNamesMatch(matchType As Char, x As String, y As String) As Boolean
        Select Case matchType
            Case "="c : Return Object.Equals(x, y)
            Case "*"c : Return True
            ' The segment must parse as an integer that between accepts against 1999 and the
            ' current year, so the accepted range moves with the system clock.
            Case "Y"c : Dim n As Integer : Return IsNumeric(x) AndAlso Integer.TryParse(x, n) AndAlso between(n, 1999, Now.Year)
            ' Needs an exact yyyy-MM-dd date such as 2014-01-31, parsed with the invariant
            ' culture.
            Case "D"c : Dim dt As DateTime : Return DateTime.TryParseExact(x, "yyyy-MM-dd", CultureInfo.InvariantCulture, DateTimeStyles.None, dt)
            ' Lets the scheme differ between http and https while the rest of the name still has
            ' to match.
            Case "H"c : Return Object.Equals(x, "http:") OrElse Object.Equals(x, "https:")
            ' Matches the empty segment left between the two slashes after the scheme.
            Case "X"c : Return String.IsNullOrEmpty(x)
            ' Any other pattern character throws, so patterns may use only =, *, Y, D, H and X.
            Case Else : Throw New MissingFieldException
        End Select
    End Function

    ''' <summary>
    ''' Loads a document from a fixed local path and merges its namespace declarations into the
    ''' table.
    ''' </summary>
    Sub test1()
        Dim xDoc = XDocument.Load("c:\temp\pepsico201910-k.htm")
        merge(xDoc)
    End Sub
End Class
