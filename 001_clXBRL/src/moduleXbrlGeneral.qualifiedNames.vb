' Converts between XML qualified-name forms: XmlQualifiedName, XName, the module's qName,
' "prefix:local" strings and "namespace#local" hrefs. It also reads and writes QName-valued
' attributes, collects linkbase references from schemas, renders calculation arcs as signed
' formula strings, and derives fiscal-year date ranges from dei facts. Prefixes are resolved
' through either an XmlNamespaceManager or a classXbrlNameManager, and the throwException flags
' choose between raising a conversion exception and returning Nothing or False. The fiscal-year
' functions form a chain: tryGetDeiContext picks a context, tryGetFiscalYearDatePair turns it into
' one start/end pair, and tryGetFiscalYearEndDatePairs extends that pair through adjoining
' contexts.
Imports System.Net.Http.Headers
Imports libCommon
Imports System.Xml
Imports System.Xml.Schema
Imports System.Xml.XPath
Imports System.Xml.Linq
Imports clXBRL.XBRLDataTypes
Imports clXBRL.Logger
Imports System.IO.Compression


Partial Public Module moduleXbrlGeneral


#Region "XmlQualifiedName"
    ''' <summary>
    ''' Builds "prefix:local" by asking the manager for the prefix bound to the namespace URI. For
    ''' example, a namespace bound to "us-gaap" with the name "Assets" gives "us-gaap:Assets". An
    ''' empty prefix counts as failure, and LookupPrefix returns one for the default namespace, so
    ''' default-namespace names cannot be written this way.
    ''' </summary>
    Public Function getXmlQualifiedNameValue(ByVal xmlQualifiedName As XmlQualifiedName, ByVal xmlNamespaceManager As XmlNamespaceManager, Optional ByVal throwException As Boolean = True) As String

        Dim prefix As String = xmlNamespaceManager.LookupPrefix(xmlQualifiedName.Namespace)
        If String.IsNullOrEmpty(prefix) Then
            If throwException Then
                Throw New XmlQualifiedNameConversionException(xmlQualifiedName.Namespace)
            Else
                Return Nothing
            End If
        Else
            Return prefix & ":" & xmlQualifiedName.Name
        End If

    End Function

    ''' <summary>
    ''' Returns True only when a non-empty "prefix:local" string was produced. With throwException
    ''' left True, an unbound namespace raises an exception instead of returning False.
    ''' </summary>
    Public Function tryGetXmlQualifiedNameValue(ByRef value As String, ByVal xName As XName, ByVal xmlNamespaceManager As XmlNamespaceManager, Optional ByVal throwException As Boolean = True) As Boolean

        value = getXmlQualifiedNameValue(xName, xmlNamespaceManager, throwException)
        Return Not (String.IsNullOrEmpty(value))

    End Function

    ''' <summary>
    ''' Works like the XmlQualifiedName overload, but reads NamespaceName and LocalName from a LINQ
    ''' XName.
    ''' </summary>
    Public Function getXmlQualifiedNameValue(ByVal xName As XName, ByVal xmlNamespaceManager As XmlNamespaceManager, Optional ByVal throwException As Boolean = True) As String

        Dim prefix As String = xmlNamespaceManager.LookupPrefix(xName.NamespaceName)
        If String.IsNullOrEmpty(prefix) Then
            If throwException Then
                Throw New XmlQualifiedNameConversionException(xName.NamespaceName)
            Else
                Return Nothing
            End If
        Else
            Return prefix & ":" & xName.LocalName
        End If

    End Function
#End Region

    ''' <summary>
    ''' Convert a qname to an xml name
    ''' </summary>
    ''' <param name="qname">The qname to be converted</param>
    ''' <returns>The xml name</returns>
    Public Function qNameToXName(ByVal qname As qName) As XName

        ' The CType turns the namespace string into an XNamespace, so + yields an XName in the
        ' {namespace}local form.
        Return CType(qname.namespaceName, XNamespace) + qname.localName

    End Function

    ''' <summary>
    ''' Joins the parts with an underscore, so "us-gaap" and "Assets" give "us-gaap_Assets". Both
    ''' parameters are ByRef but neither is reassigned.
    ''' </summary>
    Public Function xbrlHrefFromPrefixAndNamex(ByRef prefix As String, ByRef name As String) As String
        Return prefix & "_" & name
    End Function

    Public Function xNameToHref(ByVal xName As XName) As String
        Return xName.NamespaceName & "#" & xName.LocalName
    End Function

    ''' <param name="title">Entity identified name or label</param>
    Public Function xbrlTitleProcess(ByVal title As String, ByVal abstract As Boolean) As String

        ' Only abstract titles are trimmed, and everything from the marker onward is cut. "Assets
        ' [Abstract]" becomes "Assets " with the space before the marker kept.
        If abstract Then
            Dim index As Integer = title.IndexOf("[Abstract]")
            If index > -1 Then title = title.Substring(0, index)
        End If

        Return title

    End Function

    ''' <summary>
    ''' Takes an xml qname and converts it to a LINQ XName
    ''' </summary>
    Public Function getLXName(ByVal qName As String) As XName

        ' Splits at the first colon and uses the text before it directly as the namespace name,
        ' not as a prefix to resolve. "ns:Foo" yields {ns}Foo, and a string without a colon
        ' becomes a name in no namespace.
        Dim index As Integer = qName.IndexOf(":")
        If index > -1 Then
            Dim ns As XNamespace = qName.Substring(0, index)
            Dim ln As String = qName.Substring(index + 1)
            Return ns + ln
        Else
            Return qName
        End If

    End Function

    ''' <remarks>
    ''' Best practices dictate that the prefix be tied to the location - the xml file where the namespace was encountered.
    ''' Messy real-world xml files do not abide by best practices or other rules.
    ''' </remarks>
    Public Function guessPrefix(ByVal uri As Uri, ByVal xNamespace As XNamespace, Optional ByVal nameManager As classXbrlNameManager = Nothing) As String

        Dim rtn As String = Nothing

        ' When a name manager is supplied, its prefix for the document URI is tried first, and any
        ' answer it gives is returned unchanged.
        If nameManager IsNot Nothing Then
            rtn = Nothing
            If nameManager.tryGetPrefixByUri(rtn, uri, True, False) Then Return rtn
        End If

        Dim xbrlOrgPart As String() = xNamespace.NamespaceName.Split("/")
        Select Case uri.Host
            Case "xbrl.fasb.org", "xbrl.sec.gov"
                If xbrlOrgPart.Count > 2 Then rtn = xbrlOrgPart(xbrlOrgPart.Count - 2)
            Case "www.xbrl.org", "xbrl.org"
                If xbrlOrgPart.Count > 1 Then rtn = xbrlOrgPart(xbrlOrgPart.Count - 1)
            Case Else
                ' Takes the last segment, so a namespace ending in "/" yields an empty string.
                rtn = xbrlOrgPart(xbrlOrgPart.Count - 1)
        End Select


        Return rtn

    End Function

    Public Function tryGetDataType(ByVal xmlQualifiedName As XmlQualifiedName) As Type

    End Function

    ''' <summary>
    ''' Produces space-separated namespace/location pairs covering every schema in the set, e.g.
    ''' "nsA locA nsB locB".
    ''' </summary>
    Public Function getSchemaLocationValue(ByVal xmlSchemaSet As XmlSchemaSet, Optional ByVal parentUri As Uri = Nothing, Optional ByVal throwException As Boolean = True)

        Dim value As String = ""
        For Each schema As XmlSchema In xmlSchemaSet.Schemas()
            Dim targetNamespace As String = schema.TargetNamespace
            Dim sourceUri As String = schema.SourceUri
            ' Requests a relative URI kind when no parent is given and an absolute kind otherwise;
            ' the shared getUri helper does the resolution.
            Dim kind As UriKind = If(parentUri Is Nothing, UriKind.Relative, UriKind.Absolute)
            Dim schemaUri As Uri = libCommon.moduleSysGeneral.getUri(sourceUri, parentUri, kind, throwException)
            If value.Length > 0 Then value &= " "
            value &= targetNamespace & " " & schemaUri.ToString

        Next

        ' An empty schema set returns Nothing rather than an empty string.
        If String.IsNullOrEmpty(value) Then
            Return Nothing
        Else
            Return value
        End If

    End Function
#Region "Classic linkbase"

    ''' <summary>
    ''' Each linkbase reference's href is passed to New Uri, which throws if the href is not an
    ''' absolute URI.
    ''' </summary>
    Public Function getSchemaLinkbaseUris(ByVal xmlSchema As XmlSchema, ByVal xmlSchemaSetManager As xmlSchemaSetManager) As List(Of Uri)
        Dim linkbaseRefs As List(Of classXbrlSchema.classAnnotation.classAppInfo.classLinkbaseRef) = getSchemaLinkbaseRefs(xmlSchema, xmlSchemaSetManager)
        Return (From linkbaseRef In linkbaseRefs Select New Uri(linkbaseRef.href)).ToList
    End Function

    Public Function getSchemaLinkbaseRefs(ByVal xmlSchema As XmlSchema, ByVal xmlSchemaSetManager As xmlSchemaSetManager) As List(Of classXbrlSchema.classAnnotation.classAppInfo.classLinkbaseRef)

        Dim rtn As New List(Of classXbrlSchema.classAnnotation.classAppInfo.classLinkbaseRef)
        ' Each tuple pairs the schema that holds a linkbaseRef element with that element. The
        ' schema's URI becomes the base stored in the reference.
        For Each linkbaseRefElement As Tuple(Of XmlSchema, XmlElement) In xmlSchemaSetManager.getSchemaLinkbaseRefElements(xmlSchema, Nothing)
            Dim schemaUri As Uri = Nothing
            ' A schema without a SourceUri passes Nothing as the base instead of failing.
            If Not String.IsNullOrEmpty(linkbaseRefElement.Item1.SourceUri) Then schemaUri = New Uri(linkbaseRefElement.Item1.SourceUri)
            rtn.Add(New classXbrlSchema.classAnnotation.classAppInfo.classLinkbaseRef(schemaUri, linkbaseRefElement.Item2))
        Next

        Return rtn
    End Function

    Public Function getSchemaSetLinkbaseUris(ByVal xmlSchemaSetManager As xmlSchemaSetManager, Optional ByVal role As String = Nothing, Optional ByVal unique As Boolean = True) As List(Of Uri)
        Dim linkbaseRefs As List(Of classXbrlSchema.classAnnotation.classAppInfo.classLinkbaseRef) = getSchemaSetLinkbaseRefs(xmlSchemaSetManager, role, unique)
        Return (From linkbaseRef In linkbaseRefs Select New Uri(linkbaseRef.href)).ToList
    End Function

    Public Function getSchemaSetLinkbaseRefs(ByVal xmlSchemaSetManager As xmlSchemaSetManager, Optional ByVal role As String = Nothing, Optional ByVal unique As Boolean = True) As List(Of classXbrlSchema.classAnnotation.classAppInfo.classLinkbaseRef)
        Dim rtn As New List(Of classXbrlSchema.classAnnotation.classAppInfo.classLinkbaseRef)
        Dim list As List(Of Tuple(Of XmlSchema, XmlElement)) = xmlSchemaSetManager.getSchemaSetLinkbaseRefElements(role)
        For Each linkbaseRefElement As Tuple(Of XmlSchema, XmlElement) In list
            ' SourceUri goes straight to New Uri here, so every schema contributing an element
            ' needs a usable SourceUri.
            Dim schemaUri As Uri = New Uri(linkbaseRefElement.Item1.SourceUri)
            rtn.Add(New classXbrlSchema.classAnnotation.classAppInfo.classLinkbaseRef(schemaUri, linkbaseRefElement.Item2))
        Next

        If unique Then
            ' Duplicates are removed according to the linkbaseRef class's own equality, and the
            ' first occurrence keeps its position.
            rtn = rtn.Distinct.ToList
        End If

        Return rtn

    End Function


    ''' <summary>
    ''' Formats the children of a classic linkbase element as a string.
    ''' </summary>
    ''' <param name="calLink">The CalLink object containing the elements referred to by the argument arc.</param>
    ''' <param name="arc">The parent arc whose children are to be converted to a string.</param>
    ''' <returns>The formate string of children of the argeument arc</returns>
    ''' <remarks>
    ''' The string has the following format:
    ''' +{bar}-{foo}
    ''' Should only be called for summation arcs (are arc which contains child arcs)
    ''' </remarks>
    Public Function getCalculation(ByVal calLink As classXbrlLinkbase.classXbrlLink, ByVal arc As classXbrlLinkbase.classXbrlLink.classXbrlArc) As String
        Dim rtn As String = ""

        ' A leaf arc with no children yields an empty string.
        If Not IsNothing(arc.children) Then
            ' Sorting is done in place, so the arc's own child list stays in sorted order for
            ' later callers.
            arc.children.Sort()
            For Each childArc As classXbrlLinkbase.classXbrlLink.classXbrlArc In arc.children
                ' A weight of 1 renders "+", -1 renders "-", and any other weight renders "?". For
                ' example, children A (weight 1) and B (weight -1) give "+{hrefA}-{hrefB}".
                If childArc.weight = 1 Then
                    rtn &= "+"
                ElseIf childArc.weight = -1 Then
                    rtn &= "-"
                Else
                    rtn &= "?"
                End If
                Dim href As String = Nothing
                ' Each child's target label is resolved through the link's locators, and an
                ' unresolved label renders as "{missing}".
                If Not calLink.locs.tryGetHref(href, childArc.to) Then
                    href = "{missing}"
                End If
                rtn &= "{" & href & "}"
            Next
        End If

        Return rtn

    End Function

    ''' <summary>
    ''' Formats the children of a classic linkbase element as a string.
    ''' </summary>
    ''' <param name="calLink">The CalLink object containing the elements referred to by the argument arc.</param>
    ''' <param name="arc">The parent arc whose children are to be converted to a string.</param>
    ''' <returns>The formate string of children of the argeument arc</returns>
    ''' <remarks>
    ''' The string has the following format:
    ''' (+{bar}-{foo})
    ''' </remarks>
    Public Function getCalculationRecursive(ByVal calLink As classXbrlLinkbase.classXbrlLink, ByVal arc As classXbrlLinkbase.classXbrlLink.classXbrlArc) As String
        Dim rtn As String = ""

        ' A leaf renders its own target. An inner arc renders only its children, never its own
        ' target.
        If IsNothing(arc.children) Then
            Dim href As String = Nothing
            If Not calLink.locs.tryGetHref(href, arc.to) Then
                href = "{missing}"
            End If
            rtn = "{" & href & "}"
        Else
            ' Sorts the children in place, as the non-recursive version does, before descending
            ' into each child.
            arc.children.Sort()
            For Each childArc As classXbrlLinkbase.classXbrlLink.classXbrlArc In arc.children
                rtn &= getCalculationRecursive(calLink, childArc)
            Next
            ' Parentheses are added only when there are two or more children. A single child is
            ' inlined, so +[+X] becomes "++{X}".
            If arc.children.Count > 1 Then
                rtn = "(" & rtn & ")"
            End If
        End If

        ' The arc's own sign is applied after its body is built. A root with weight 1 whose leaf
        ' children are X (weight 1) and Y (weight -1) gives "+(+{X}-{Y})".
        If arc.weight = 1 Then
            rtn = "+" & rtn
        ElseIf arc.weight = -1 Then
            rtn = "-" & rtn
        Else
            rtn = "?" & rtn
        End If

        Return rtn

    End Function

#End Region

    Public Function getSchemaLocationValue(ByVal xbrlSchema As classXbrlSchema, Optional ByVal parentUri As Uri = Nothing, Optional ByVal throwException As Boolean = True)

        ' Relativizes the schema's absolute URI against parentUri through getUri. OriginalString
        ' keeps exactly the form getUri produced rather than a normalized one.
        Dim schemaUri As Uri = libCommon.moduleSysGeneral.getUri(xbrlSchema.uri.AbsoluteUri, parentUri, UriKind.Relative, throwException)
        Return xbrlSchema.targetNamespace.NamespaceName & " " & schemaUri.OriginalString

    End Function

#Region "XmlGetQname"

    ''' <summary>
    ''' As an extension method it can be called on an attribute. A missing attribute returns the
    ''' default without using the manager; otherwise the qName constructor parses the value against
    ''' the manager.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Function xmlGetAttributeQName(ByVal a As XAttribute, ByVal xmlNamespaceManager As XmlNamespaceManager, Optional ByVal [default] As qName = Nothing) As qName

        If a Is Nothing Then
            Return [default]
        Else
            Return New qName(a.Value, xmlNamespaceManager)
        End If

    End Function
#End Region

#Region "GetXmlQualifiedName"
    Public Function tryXmlGetAttributeXmlQualifiedName(ByRef xmlQualifedName As XmlQualifiedName, ByVal a As XAttribute, ByVal XmlNamespaceManager As XmlNamespaceManager, Optional ByVal [default] As XmlQualifiedName = Nothing, Optional ByVal throwException As Boolean = True) As Boolean
        ' This placeholder is what the exception reports when the attribute was absent and the
        ' default could not be used.
        Dim value As String = "{missing}"
        If a Is Nothing Then
            xmlQualifedName = [default]
        Else
            value = a.Value
            xmlQualifedName = getXmlQualifiedName(a.Value, XmlNamespaceManager, Nothing)

        End If
        ' Success requires a non-empty namespace, so a Nothing default, or a value that resolves
        ' to no namespace, counts as failure.
        If xmlQualifedName Is Nothing OrElse String.IsNullOrEmpty(xmlQualifedName.Namespace) Then
            If throwException Then
                Throw New XmlQualifiedNameConversionException(value)
            Else
                Return False
            End If
        Else
            Return True
        End If

    End Function


    Public Function xmlGetAttributeXmlQualifiedName(ByVal a As XAttribute, ByVal xmlNamespaceManager As XmlNamespaceManager, Optional ByVal [default] As XmlQualifiedName = Nothing, Optional ByVal throwException As Boolean = True) As XmlQualifiedName
        Dim rtn As XmlQualifiedName = Nothing
        Dim value As String = "{missing}"

        If a Is Nothing Then
            rtn = [default]
        Else
            value = a.Value
            rtn = getXmlQualifiedName(a.Value, xmlNamespaceManager, Nothing)

        End If

        ' Applies the same namespace check as the try version, but when throwException is False
        ' the result is returned as is, even with no namespace.
        If throwException Then
            If rtn Is Nothing OrElse String.IsNullOrEmpty(rtn.Namespace) Then Throw New XmlQualifiedNameConversionException(value)
        End If

        Return rtn

    End Function

    Public Function xmlGetAttributeXmlQualifiedName(ByVal a As XAttribute, ByVal nameManager As classXbrlNameManager, Optional ByVal [default] As XmlQualifiedName = Nothing, Optional ByVal throwException As Boolean = True) As XmlQualifiedName

        Dim rtn As XmlQualifiedName = Nothing
        ' throwException is never consulted here: a missing attribute and a failed lookup both
        ' fall back to the default.
        If a Is Nothing OrElse Not nameManager.tryGetXmlQualifiedName(rtn, a.Value) Then
            rtn = [default]
        End If
        Return rtn

    End Function
#End Region


#Region "getFiscalYearDatePair"

    Public Function tryGetDeiContext(ByRef context As classXbrlContext, ByVal xbrl As classXbrl) As Boolean
        Dim ds As XNamespace = xbrlSpec.getXNamespace("dei")
        Dim rtn As Boolean = False

        ' Tries the four dei facts in a fixed order, DocumentType first. A fact that is present
        ' but whose contextRef is not in dicContexts makes the next fact be tried.
        If tryGetElementContext(context, xbrl, ds + "DocumentType") Then
            rtn = True
        ElseIf tryGetElementContext(context, xbrl, ds + "DocumentFiscalPeriodFocus") Then
            rtn = True
        ElseIf tryGetElementContext(context, xbrl, ds + "DocumentFiscalYearFocus") Then
            rtn = True
        ElseIf tryGetElementContext(context, xbrl, ds + "DocumentPeriodEndDate") Then
            rtn = True
        End If

        Return rtn
    End Function

    Private Function tryGetElementContext(ByRef context As classXbrlContext, ByVal xbrl As classXbrl, ByVal xName As XName) As Boolean

        ' Only the first fact with the given name is checked, even when the same name appears in
        ' other contexts.
        Dim xe As classXbrl.classXbrlElement = (From e In xbrl.elements Where e.xName = xName).FirstOrDefault
        If xe Is Nothing Then
            Return False
        Else
            Return xbrl.dicContexts.TryGetValue(xe.contextRef, context)
        End If

    End Function

    Public Function tryGetFiscalYearDatePair(ByRef datePair As classDatePair, ByVal xbrl As classXbrl) As Boolean

        Dim context As classXbrlContext = Nothing
        If Not tryGetDeiContext(context, xbrl) Then
            Return False
        End If

        Dim ds As XNamespace = xbrlSpec.getXNamespace("dei")
        Dim fdStr As String = xbrl.getElementValue(ds + "CurrentFiscalYearEndDate", context.id)
        Dim fieGMonthDay As xbrliGMonthDayItemType = New xbrliGMonthDayItemType(xbrl.getElementValue(ds + "CurrentFiscalYearEndDate", context.id))
        Dim fiePeriodFocus As deiFiscalPeriodItemType = New deiFiscalPeriodItemType(xbrl.getElementValue(ds + "DocumentFiscalPeriodFocus", context.id))
        Dim fieGYear As xbrliGYearItemType = New xbrliGYearItemType(xbrl.getElementValue(ds + "DocumentFiscalYearFocus", context.id))
        Dim peDate As xbrliDateItemType = New xbrliDateItemType(xbrl.getElementValue(ds + "DocumentPeriodEndDate", context.id))
        Dim st As New deiSubmissionTypeItemType(xbrl.getElementValue(ds + "DocumentType", context.id))

        ' An "FY" focus means the dei context itself spans the fiscal year, so its period is
        ' returned unchanged.
        If fiePeriodFocus.valid AndAlso fiePeriodFocus.equalsString("FY") Then
            datePair = New classDatePair(context.period.startDate, context.period.endDate, False)
            Return True
        End If

        ' Otherwise the month-day year-end is combined with the fiscal-year focus to make a full
        ' year-end date.
        If fieGMonthDay.valid AndAlso fieGYear.valid Then
            Dim fiedDate As Date?
            If xbrliGMonthDayItemType.tryGetDate(fieGMonthDay, fieGYear.year, fiedDate) Then
                ' For quarter, half and third focuses, the pair is accepted only when
                ' guessPeriodSpan reads the span from the context start to the year-end as a year.
                If fiePeriodFocus.valid AndAlso Array.IndexOf({"Q1", "Q2", "Q3", "Q4", "H1", "H2", "T1", "T2", "T3"}, fiePeriodFocus.value) > -1 Then
                    ' For these focuses, each has an associated end date that must be determined by comparing quarters to the fiscal year end date
                    Dim startDate As Date? = context.period.startDate
                    If guessPeriodSpan(startDate, fiedDate) = enumPeriodSpan.year Then
                        datePair = New classDatePair(startDate, fiedDate, False)
                        Return True
                    End If
                End If
            End If
            ' This is also reached when tryGetDate failed. In that case there is no year-end date
            ' and the function gives up.
            If Not fiedDate.HasValue Then Return False
            ' The fallback start is one year before the year-end plus one day, so a 31 December
            ' year-end gives 1 January. It is accepted only if some context starts exactly on that
            ' day.
            Dim tryStartDate As Date? = DateAdd("yyyy", -1, fiedDate)
            tryStartDate = DateAdd("d", 1, tryStartDate)
            If xbrl.dicContexts.Values.Where(Function(cntxt) cntxt.period.startDate = tryStartDate).Count > 0 Then
                datePair = New classDatePair(tryStartDate, fiedDate, False)
                Return True
            End If
        End If

        Return False

    End Function

    ''' <summary>
    ''' Generates a list of all of the fiscalYearEndDates which are before the dei:DocumentPeriodEndDate value.
    ''' </summary>
    ''' <remarks>
    ''' Calculated as the period on which focus equals either year or period and year or quarter and year and decrementing the year until it is either unchanged or there is no matching contexts. 
    ''' </remarks>
    Public Function tryGetFiscalYearEndDatePairs(ByRef l As List(Of classDatePair), ByVal xbrl As classXbrl) As Boolean

        ' A Nothing instance is the only case that returns False, and it leaves the list
        ' unassigned.
        If xbrl Is Nothing Then Return False

        l = New List(Of classDatePair)
        ' When there are no contexts, or no fiscal year can be derived, the result is True with an
        ' empty list.
        If xbrl.dicContexts Is Nothing Then Return True

        Dim fyDatePair As classDatePair = Nothing
        If Not tryGetFiscalYearDatePair(fyDatePair, xbrl) Then Return True

        l.Add(fyDatePair)

        Dim nextStartDate As DateTime = Nothing
        ' Walks backward from the day before the fiscal start, adding each context that ends on
        ' the current boundary and moving the boundary before its start. The walk stops at the
        ' first gap.
        Dim prevEndDate As DateTime = DateAdd("d", -1, fyDatePair.startDate)

        While True
            ' When several contexts end on the same day, such as a quarter and a year,
            ' FirstOrDefault takes whichever comes first in dicContexts' enumeration.
            Dim xc As classXbrlContext = xbrl.dicContexts.Values.Where(Function(cntxt) cntxt.period.endDate = prevEndDate).FirstOrDefault
            If xc Is Nothing Then Exit While
            l.Add(New classDatePair(xc.period.startDate, xc.period.endDate, False))
            prevEndDate = DateAdd("d", -1, xc.period.startDate)
        End While

        ' Then walks forward from the day after the fiscal-year end. The list ends up as: the
        ' fiscal pair, then earlier periods newest first, then later periods oldest first.
        nextStartDate = DateAdd("d", 1, fyDatePair.endDate)

        While True
            Dim xc As classXbrlContext = xbrl.dicContexts.Values.Where(Function(cntxt) cntxt.period.startDate = nextStartDate).FirstOrDefault
            If xc Is Nothing Then Exit While
            l.Add(New classDatePair(xc.period.startDate, xc.period.endDate, False))
            nextStartDate = DateAdd("d", 1, xc.period.endDate)
        End While

        Return True

    End Function
#End Region

#Region "xmlGetAttributeQName"

    Public Function xmlGetAttributeQName(ByVal xe As XElement, ByVal attributeXName As XName, ByVal xmlNamespaceManager As XmlNamespaceManager, Optional ByVal [default] As qName = Nothing) As qName

        ' Looks up the attribute on the element and defers to the XAttribute overload, so a
        ' missing attribute returns the default.
        Return xmlGetAttributeQName(xe.Attribute(attributeXName), xmlNamespaceManager, [default])

    End Function

    Public Function xmlGetAttributeQName(ByVal xe As XElement, ByVal attributeXName As XName, ByVal nameManager As classXbrlNameManager, Optional ByVal [default] As qName = Nothing) As qName

        Dim rtn As qName

        Dim a As XAttribute = xe.Attribute(attributeXName)
        ' The default is assigned first and then handed to tryGetQName, so it is what is returned
        ' when the attribute is missing.
        rtn = [default]
        If a IsNot Nothing Then nameManager.tryGetQName(rtn, a.Value)

        Return rtn

    End Function
#End Region

#Region "xmlSetAttributeQName"
    <System.Runtime.CompilerServices.Extension()>
    Public Sub xmlSetAttributeQName(ByVal xe As XElement, ByVal attributeXName As XName, ByVal qName As qName, ByVal xmlNamespaceManager As XmlNamespaceManager, Optional ByVal throwException As Boolean = True)

        ' If the value passed to SetAttributeValue is Nothing, XElement removes the attribute
        ' instead of writing it.
        xe.SetAttributeValue(attributeXName, qName.getValue(xmlNamespaceManager, throwException))

    End Sub

    <System.Runtime.CompilerServices.Extension()>
    Public Sub xmlSetAttributeQName(ByVal xe As XElement, ByVal attributeXName As XName, ByVal qName As qName, ByVal nameManager As classXbrlNameManager, Optional ByVal throwException As Boolean = True)
        Dim value As String = Nothing
        ' When the lookup fails and throwException is False, the element is left unchanged.
        If nameManager.tryGetQNameValue(value, qName) Then
            xmlSetAttributeString(xe, attributeXName, value, "")
        Else
            If throwException Then Throw New qnameConversionException(qName)
        End If

    End Sub

#End Region

End Module
