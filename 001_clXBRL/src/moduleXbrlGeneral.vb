Imports System.Xml
Imports System.Xml.Schema
Imports libCommon
Imports libCommon.moduleExtensions
Imports libCommon.moduleXML
Imports libCommon.moduleSysGeneral

Partial Public Module moduleXbrlGeneral
	Public xbrlSpec As classXbrlSpecification
    Private _xbrlTaxonomy As classXbrlTaxonomy = New classXbrlTaxonomy
	''' <summary>
	''' deiDefaultPeriods and deiDefaultPeriodTitles are parallel: the code at each index is titled
	''' by the entry at the same index, so an addition goes into both at the same position.
	''' </summary>
	Public deiDefaultPeriods() As String = {"FY", "Q1", "Q2", "Q3", "Q4", "H1", "H2", "M9", "T1", "T2", "T3", "M8", "CY"}
	Public deiDefaultPeriodTitles() As String = {"Fiscal Year", "First Quarter", "Second Quarter", "Third Quarter", "Fourth Quarter", "First Half Year", "Second Half Year", "Month 9", "First Third of Year", "Second Third of Year", "Last Third of Year", "Month 8", "Calendar Year"}

	Public xbrlDefaultPeriodTypes() As String = {"FY", "Q", "H", "M", "T", "W", "D", "CY"}

	Public TAXONOMY_PREFIX As String = "us-gaap"
	Public APPLICATION_PREFIX As String = "app"

    Public Const DEFAULT_LABEL_LROLE As String = "label"
    Public measureRegistry As classXbrlMeasures
    Public dataTypeRegistry As classXbrlDataTypeRegistry
    Public ENTITY_PREFIX As String = "entity"
    Public ENTITY_NAMESPACE As XNamespace = applicationNamespace.NamespaceName & "/entity"
    ''' <summary>
    ''' Module fields are initialised in textual order. ENTITY_URI is built from ENTITY_NAMESPACE
    ''' and must stay declared after it.
    ''' </summary>
    Public ENTITY_URI As Uri = New Uri(ENTITY_NAMESPACE.NamespaceName)
    Public ENTITY_INSTANCE_PREFIX As String = "entityInstance"

    Public Property xbrlTaxonomy As classXbrlTaxonomy
        Get
            Return _xbrlTaxonomy
        End Get
        Set(value As classXbrlTaxonomy)
            ' Module members are shared, so replacing the taxonomy affects every caller.
            _xbrlTaxonomy = value
        End Set
    End Property

    Public Sub Main()
    End Sub

	Public Function fontToHTML(ByVal f As System.Drawing.Font) As String
		' Point size is converted to pixels at the screen's horizontal dpi. For example, 12pt at
		' 96 dpi gives 16px, and at 120 dpi gives 20px.
		Return "font:" & Math.Round(f.SizeInPoints / 72 * dpi.X, 2).ToString & "px " & f.FontFamily.Name & ";"
	End Function

	Public Function fontToHTMLClass(ByVal f As System.Drawing.Font) As String
		Dim sb As String = "font-family:'" & f.FontFamily.Name & "';"

		If f.Bold Then sb &= " font-weight: bold; "
		If f.Italic Then sb &= " font-style: italic; "
		If f.Underline Or f.Strikeout Then sb &= " text-decoration:" & If(f.Underline, " underline", "") & If(f.Strikeout, " line-through", "") & "; "

        ' A fixed 96 dpi is used here, so the class output does not change with the screen; 12pt
        ' always gives 16px.
        sb &= " font-size: " & Math.Round(f.SizeInPoints / 72 * 96, 2).ToString & "px;"

        Return sb

	End Function

	Public Function fontToInlineHTML(ByVal f As System.Drawing.Font) As String
		Return "font-family:" & f.FontFamily.Name & "; font-size:" & Math.Round(f.SizeInPoints / 72 * dpi.X, 2).ToString & "px;"
	End Function

	Public Function htmlGetFirstLine(ByVal html As String) As String
		Dim result As String = Nothing
		Dim sLine As String

		' Each tag becomes a line break, so text held in separate tags lands on separate lines.
		' The lazy match ends each tag at its first ">". &nbsp; is then dropped so that a line
		' holding only spaces reads as blank.
		html = Text.RegularExpressions.Regex.Replace(html, "<.*?>", vbCrLf)
		html = html.Replace("&nbsp;", "")

		Dim rdr As New System.IO.StringReader(html)

		sLine = rdr.ReadLine
		' Returns the first non-blank line untrimmed, or Nothing when every line is blank.
		Do Until sLine Is Nothing
			If sLine.Trim <> "" Then
				result = sLine
				Exit Do
			End If
			sLine = rdr.ReadLine
		Loop
		Return result

	End Function

	Public Function htmlToText(ByVal HTMLCode As String) As String
		HTMLCode = HTMLCode.Replace("\n", " ")
		HTMLCode = HTMLCode.Replace("\t", " ")
		HTMLCode = System.Text.RegularExpressions.Regex.Replace(HTMLCode, "\s+", " " & ChrW(160))
		' Singleline lets the lazy match run across line breaks, so a head or script block spread
		' over many lines is removed whole.
		HTMLCode = System.Text.RegularExpressions.Regex.Replace(HTMLCode, "<head.*?</head>", "", System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.Singleline)
		HTMLCode = System.Text.RegularExpressions.Regex.Replace(HTMLCode, "<script.*?</script>", "", System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.Singleline)

		Dim objStringBuilder As New Text.StringBuilder(HTMLCode)
		' entities and replacements are parallel arrays. The entity at each index is replaced by the text at
		' the same index, so both must keep the same length and order.
		Dim entities() As String = {"&nbsp;", "&amp;", "&quot;", "&lt;", "&gt;", "&reg;", "&copy;", "&bull;", "&trade;"}
		Dim replacements() As String = {" ", "&", """", "<", ">", "Â®", "Â©", "â€¢", "â„¢"}

		For iCounter As Integer = 0 To entities.Length - 1
			objStringBuilder.Replace(entities(iCounter), replacements(iCounter))
		Next

		' A marker goes in front of each <br and <p tag so that their position can still be seen
		' after the last step strips every tag.
		objStringBuilder.Replace("<br>", "\n<br>")
		objStringBuilder.Replace("<br ", "\n<br ")
		objStringBuilder.Replace("<p ", "\n<p ")
		Return System.Text.RegularExpressions.Regex.Replace(objStringBuilder.ToString, "<[^>]*>", "")

	End Function

    Public Function xmlGetCOMTypeFromXMLDataType(ByVal xmlTypeCode As XmlTypeCode) As Type
        'Returns the variable type of a xmlTypeCode (new enum in framework 2.0)
        Dim vt As Type
        Select Case xmlTypeCode
            Case XmlTypeCode.None
                vt = GetType(String)
            Case XmlTypeCode.Item
                vt = GetType(Object)
            Case XmlTypeCode.Node
                vt = GetType(Object)
            Case XmlTypeCode.Document
                vt = GetType(XmlDocument)
            Case XmlTypeCode.Element
                vt = GetType(XmlElement)
            Case XmlTypeCode.Attribute
                vt = GetType(XmlAttribute)
            Case XmlTypeCode.Namespace
                vt = GetType(XNamespace)
            Case XmlTypeCode.ProcessingInstruction
                vt = GetType(Object)
            Case XmlTypeCode.Comment
                vt = GetType(String)
            Case XmlTypeCode.Text
                vt = GetType(String)
            Case XmlTypeCode.AnyAtomicType
                vt = GetType(Object)
            Case XmlTypeCode.UntypedAtomic
                vt = GetType(Object)
            Case XmlTypeCode.String
                vt = GetType(String)
            Case XmlTypeCode.Boolean
                vt = GetType(Boolean)
            Case XmlTypeCode.Decimal
                vt = GetType(Double)
            Case XmlTypeCode.Float
                vt = GetType(Double)
            Case XmlTypeCode.Double
                vt = GetType(Double)
            Case XmlTypeCode.Duration
                vt = GetType(TimeSpan)
            Case XmlTypeCode.DateTime
                vt = GetType(DateTime)
            Case XmlTypeCode.Time
                vt = GetType(DateTime)
            Case XmlTypeCode.Date
                vt = GetType(DateTime)
            Case XmlTypeCode.GYearMonth
                vt = GetType(DateTime)
            Case XmlTypeCode.GYear
            Case XmlTypeCode.GMonthDay
            Case XmlTypeCode.GDay
            Case XmlTypeCode.GMonth
            Case XmlTypeCode.HexBinary
            Case XmlTypeCode.Base64Binary
            Case XmlTypeCode.AnyUri
            Case XmlTypeCode.QName
            Case XmlTypeCode.Notation
            Case XmlTypeCode.NormalizedString
            Case XmlTypeCode.Token
            Case XmlTypeCode.Language
            Case XmlTypeCode.NmToken
            Case XmlTypeCode.Name
            Case XmlTypeCode.NCName
            Case XmlTypeCode.Id
            Case XmlTypeCode.Idref
            Case XmlTypeCode.Entity
            Case XmlTypeCode.Integer
            Case XmlTypeCode.NonPositiveInteger
            Case XmlTypeCode.NegativeInteger
            Case XmlTypeCode.Long
            Case XmlTypeCode.Int
            Case XmlTypeCode.Short
            Case XmlTypeCode.Byte
            Case XmlTypeCode.NonNegativeInteger
            Case XmlTypeCode.UnsignedLong
            Case XmlTypeCode.UnsignedInt
            Case XmlTypeCode.UnsignedShort
            Case XmlTypeCode.UnsignedByte
            Case XmlTypeCode.PositiveInteger
            Case XmlTypeCode.YearMonthDuration
            Case XmlTypeCode.DayTimeDuration
        End Select
        ' The codes without a case above take the value type of their built-in schema type.
        If vt Is Nothing Then vt = XmlSchemaType.GetBuiltInSimpleType(xmlTypeCode)?.Datatype.ValueType

        Return vt
    End Function

    Public Function getXmlnsXAttributes(ByVal xmlNamespaceManager As XmlNamespaceManager) As List(Of XAttribute)

        Dim namespaces As IDictionary(Of String, String)
        namespaces = getNamespaceManagerNamespaces(xmlNamespaceManager, XmlNamespaceScope.All)

        ' Each prefix becomes an xmlns attribute, with the key as local name and the namespace URI
        ' as value.
        Dim result As IEnumerable(Of XAttribute) = namespaces.Select(Function(item) New XAttribute(xbrlSpec.getXNamespace("xmlns") + item.Key, item.Value))

        Return result.ToList
    End Function
	Public Function tryGuessInstanceZipEntry(ByRef zipArchiveEntry As IO.Compression.ZipArchiveEntry, ByVal zipArchive As System.IO.Compression.ZipArchive) As Boolean
		zipArchiveEntry = guessInstanceZipEntry(zipArchive)
		Return Not IsNothing(zipArchiveEntry)
	End Function

	Public Function guessInstanceZipEntry(ByVal zipArchive As System.IO.Compression.ZipArchive) As IO.Compression.ZipArchiveEntry
		Dim result As IO.Compression.ZipArchiveEntry = Nothing

		' The first .htm entry in archive order wins over any .xml. The extension check is
		' lowercased, so ".HTM" matches while ".html" does not.
		result = (From entry As IO.Compression.ZipArchiveEntry In zipArchive.Entries Where IO.Path.GetExtension(entry.Name).ToLower = ".htm").FirstOrDefault
		If IsNothing(result) Then
			'Try getting xsd and look for corresponding .xml file
			Dim zipEntrySchema As IO.Compression.ZipArchiveEntry

			zipEntrySchema = (From entry As IO.Compression.ZipArchiveEntry In zipArchive.Entries Where IO.Path.GetExtension(entry.Name).ToLower = ".xsd").FirstOrDefault

			If Not IsNothing(zipEntrySchema) Then
				' Otherwise the instance is taken to be the .xml at the same path as the first
				' .xsd. The result stays Nothing when either file is absent.
				Dim xmlInstanceEntryName As String = IO.Path.ChangeExtension(zipEntrySchema.FullName, ".xml")
				result = zipArchive.GetEntry(xmlInstanceEntryName)
			End If
		End If
		Return result
	End Function

	Public Function tryGuessSchemaZipEntry(ByRef zipArchiveEntry As IO.Compression.ZipArchiveEntry, ByVal zipArchive As System.IO.Compression.ZipArchive) As Boolean
		zipArchiveEntry = guessSchemaZipEntry(zipArchive)
		Return Not IsNothing(zipArchiveEntry)
	End Function

	Public Function guessSchemaZipEntry(ByVal zipArchive As System.IO.Compression.ZipArchive) As IO.Compression.ZipArchiveEntry
		Return (From entry As IO.Compression.ZipArchiveEntry In zipArchive.Entries Where IO.Path.GetExtension(entry.Name).ToLower = ".xsd").FirstOrDefault

	End Function

	Public Function xbrlGetQNameLocalName(ByVal s As String) As String
		' IndexOf gives -1 when there is no colon, so the whole string is returned.
		' "us-gaap:Assets" gives "Assets".
		Return s.Substring(s.IndexOf(":") + 1)
	End Function

	Public Function tryXbrlGetDate(ByVal s As String, ByRef xbrlDate As String) As Boolean
		's -- must be ISO Date format or some format that supports the Parse function such as DateValue
		'xbrlDate -- return value is in the format YYYY-MM-DD
		Dim dt As DateTime

		' Parsing follows the current culture, and any time part is dropped. On failure, xbrlDate
		' keeps whatever it held.
		If DateTime.TryParse(s, dt) Then
			xbrlDate = dt.Year.ToString("0000") & "-" & dt.Month.ToString("00") & "-" & dt.Day.ToString("00")
			Return True
		Else
			Return False
		End If
	End Function

	''' <summary>
	''' Values are not checked against a calendar. The year is padded to four digits, so year 5
	''' gives "0005".
	''' </summary>
	Public Function xbrlGetDate(ByVal year As Integer, ByVal month As Integer, ByVal day As Integer) As String
		'Returns an Xbrl Date string
		Return year.ToString("0000") & "-" & month.ToString("00") & "-" & day.ToString("00")
	End Function

    Public Function maxPeriodType(ByVal periodTypes As libCommon.moduleEnumExtensions.enumPeriodType) As libCommon.moduleEnumExtensions.enumPeriodType
        'Documentation says to return the "maximum" period
        Dim result As libCommon.moduleEnumExtensions.enumPeriodType

        ' Flags are tested in a fixed priority: instant, then duration, then forever. Only the
        ' first one set is returned, so instant Or duration gives instant. If none of the three
        ' bits is set the result is unknown.
        result = periodTypes And libCommon.moduleEnumExtensions.enumPeriodType.instant
        If result = moduleEnumExtensions.enumPeriodType.unknown Then result = periodTypes And moduleEnumExtensions.enumPeriodType.duration
        If result = moduleEnumExtensions.enumPeriodType.unknown Then result = periodTypes And moduleEnumExtensions.enumPeriodType.forever

        Return result
    End Function

    Public Function periodCompare(ByVal xPeriodType As libCommon.moduleEnumExtensions.enumPeriodType, ByVal xStartDate As System.Nullable(Of Date), ByVal xEndDate As System.Nullable(Of Date), ByVal yPeriodType As libCommon.moduleEnumExtensions.enumPeriodType, ByVal yStartDate As System.Nullable(Of Date), ByVal yEndDate As System.Nullable(Of Date)) As Integer
        '-1 x precedes y, 0 are equal, +1 y precedes x
        'x --> compare item
        'y --> against item
        Dim result As Integer = 0

        ' An instant x sorts after any y that is not an instant; two instants are equal. Any period
        ' type other than instant, duration or forever throws periodTypeException.
        If xPeriodType = moduleEnumExtensions.enumPeriodType.instant Then
            If yPeriodType <> moduleEnumExtensions.enumPeriodType.instant Then result = +1
        ElseIf xPeriodType = moduleEnumExtensions.enumPeriodType.duration Then
            If yPeriodType = moduleEnumExtensions.enumPeriodType.instant Then
                result = -1
            ElseIf yPeriodType = moduleEnumExtensions.enumPeriodType.duration Then
                ' Durations are ordered by end date, earlier end first. On equal ends the start
                ' dates are compared in reverse, so the shorter period comes first. With x running
                ' a full year and y only its last quarter, y's later start gives +1 and y precedes
                ' x.
                result = xEndDate.compareTo(yEndDate)
                If result = 0 Then result = yStartDate.compareTo(xStartDate)
            ElseIf yPeriodType = moduleEnumExtensions.enumPeriodType.forever Then
                result = xEndDate.compareTo(yEndDate)
            Else
                Throw New periodTypeException(yPeriodType)
            End If
        ElseIf xPeriodType = moduleEnumExtensions.enumPeriodType.forever Then
            If yPeriodType = moduleEnumExtensions.enumPeriodType.instant Then
                result = -1
            ElseIf yPeriodType = moduleEnumExtensions.enumPeriodType.duration Then
                result = xEndDate.compareTo(yEndDate) ' currently, duration ends are always not null, but may change in the future
                ' A forever x that ends together with a duration y is placed before it.
                If result = 0 Then result = -1 'period of item starts on or after period of compare
            ElseIf yPeriodType = moduleEnumExtensions.enumPeriodType.forever Then
                result = xEndDate.compareTo(yEndDate)
            Else
                Throw New periodTypeException(yPeriodType)
            End If
        Else
            Throw New periodTypeException(xPeriodType)
        End If

        Return result

    End Function

    Public Function xElementParseLoose(ByVal s As String) As XElement
        Dim result As XElement = Nothing
        ' Nothing or an empty string yields Nothing. Any other text must be well-formed XML, or
        ' XElement.Parse throws.
        If s <> "" Then
            result = XElement.Parse(s)

        End If
        Return result

    End Function

    Public Function tryGetSchemaByPrefix(ByRef xmlSchema As XmlSchema, ByVal xmlSchemas As List(Of XmlSchema), ByVal prefix As String) As Boolean
        Dim success As Boolean = False

        ' The first schema whose guessed prefix matches wins. xmlSchema is left unchanged when
        ' none does.
        For Each schema As XmlSchema In xmlSchemas
            If classXbrlNameManager.guessPrefix(schema.TargetNamespace, Nothing, Nothing) = prefix Then
                xmlSchema = schema
                success = True
                Exit For
            End If
        Next

        Return success
    End Function

    Public Function getUriFileName(ByVal s As String, Optional includeExtension As Boolean = True) As String
        Dim index As Integer
        Dim result As String

        ' Takes the text after the last "/", or the whole string when there is none. Without the
        ' extension, "dir/file.v1.xsd" gives "file.v1", since only the part after the last dot is
        ' cut.
        index = s.LastIndexOf("/")
        result = s.Substring(index + 1)

        If Not includeExtension Then
            'strip off extension
            index = result.LastIndexOf(".")
            If index > -1 Then
                result = result.Substring(0, index)
            End If
        End If
        Return result

    End Function

    Public Function getUriFileName(ByVal uri As Uri, Optional includeExtension As Boolean = True) As String
        'Combines absoluteUri and getUriFilename(string) functions
        'Uses uses .OriginalString if Not uri.isAbsoluteUri

        If uri.IsAbsoluteUri Then
            ' AbsoluteUri is the escaped form, so a space appears as %20. Relative URIs keep their
            ' text as written.
            Return getUriFileName(uri.AbsoluteUri, includeExtension)
        Else
            Return getUriFileName(uri.OriginalString, includeExtension)
        End If

    End Function

    Public Function xbrlGetRootNamespaceName(ByVal xDoc As XDocument, ByVal localName As String, Optional ByVal defaultName As XName = Nothing) As XName
        'return the xml namespace name of the local name or null if not defined
        Dim xAttribute As XAttribute
        Dim result As XName

        ' Only declarations on the root element are read. For xmlns:dei="X" the result is the name
        ' dei in namespace X.
        xAttribute = xDoc.Root.Attribute(xbrlSpec.getXNamespace("xmlns") + localName)
        If xAttribute IsNot Nothing Then
            result = XName.Get(localName, xAttribute.Value)
        Else
            'not sure this is right as default namespace may not match this prefix.
            result = defaultName
        End If

        Return result
    End Function

    Public Function getXDocumentDefault() As XDocument
        ' This creates only the declaration; the document has no root until one is added.
        Return New XDocument(New XDeclaration("1.0", "us-ascii", Nothing))
    End Function

    Public Sub loadDocumentComments(ByRef xDoc As XDocument, ByVal documentType As String)
        'Inserts comments up front

        xDoc.AddFirst(New XComment("Created on:" & Now.ToShortDateString & " " & Now.ToShortTimeString))
        Dim s As String = "Copyright " & System.Windows.Forms.Application.CompanyName & " c. 2016 - " & Now.ToString("yyyy")

        xDoc.AddFirst(New XComment(s))

        s = "Generated by " & System.Windows.Forms.Application.ProductName & " Version " & System.Windows.Forms.Application.ProductVersion & " Content:" & documentType
        'certain sequences are not permitted to be within a comment and must be replaced
        s = s.Replace("--", "  ")

        xDoc.AddFirst(New XComment(s))

    End Sub

    Public Function getDefaultLinkbasetXElement() As XElement
        'Creates and returns an empty standard linkbase XElement

        Dim xNamespaceLink, xNamespaceXlink, xNamespaceXsi, xNamespaceXmlns As XNamespace
        Dim uriLinkbase As Uri

        xNamespaceLink = xbrlSpec.getXNamespace("link")
        xNamespaceXlink = xbrlSpec.getXNamespace("xlink")
        xNamespaceXsi = xbrlSpec.getXNamespace("xsi")
        xNamespaceXmlns = xbrlSpec.getXNamespace("xmlns")
        uriLinkbase = xbrlSpec.getUri("link") 'all type of linkbases use the same schema uri. Not sure if this is valid.

        Dim xe As XElement

        xe = New XElement(xNamespaceLink + "linkbase")
        ' schemaLocation holds a space-separated pair of namespace and schema location. Declaring
        ' the prefixes on the root makes child elements serialise with the link, xlink and xsi
        ' prefixes rather than generated ones.
        xe.Add(New XAttribute(xNamespaceXsi + "schemaLocation", xNamespaceLink.NamespaceName & " " & uriLinkbase.AbsoluteUri))
        xe.Add(New XAttribute(xNamespaceXmlns + "link", xNamespaceLink.NamespaceName))
        xe.Add(New XAttribute(xNamespaceXmlns + "xlink", xNamespaceXlink.NamespaceName))
        xe.Add(New XAttribute(xNamespaceXmlns + "xsi", xNamespaceXsi.NamespaceName))

        Return xe
    End Function

    Public Function xbrlSegmentValueToHref(ByVal segmentValue As String) As String
        Dim index As Integer
        Dim result As String = Nothing

        index = segmentValue.IndexOf(":")
        If index > -1 Then
            segmentValue.Substring(0, index)
            segmentValue.Substring(index + 1)
        End If

        Return result

    End Function

    Public Function xbrlGetXElementByAttribute(ByVal xDoc As XDocument, ByVal elementName As XName, ByVal attributeName As XName, ByVal attributeValue As String) As XElement
        'Returns the first element in the XDocument of the element name with the attributeName=attributeValue

        ' Searches all descendants and skips elements that lack the attribute. The first match in
        ' document order is returned.
        Return (From elem As XElement In xDoc.Descendants(elementName)
                Where elem.Attribute(attributeName) IsNot Nothing AndAlso elem.Attribute(attributeName).Value = attributeValue).FirstOrDefault
    End Function

    Public Function xbrlGetXElementFromXElementByAttribute(ByVal xe As XElement, ByVal elementName As String, ByVal attributeName As String, ByVal attributeValue As String) As XElement
        'Returns the first element in the XElement container of the element name with the attributeName=attributeValue

        ' Only direct children are searched. Every child with that name must carry the attribute,
        ' since its Value is read without a check.
        Return (From prop As XElement In xe.Elements(elementName)
                Where prop.Attribute(attributeName).Value = attributeValue).FirstOrDefault

    End Function

    Public Function xmlGetXElementValue(ByVal xe As XElement, Optional defaultValue As String = "") As String
        'Simply returns xe.value but handles when xe is nothing

        Dim result As String
        If xe Is Nothing Then
            result = defaultValue
        Else
            result = xe.Value
        End If
        Return result
    End Function

    Public Function getObjectPropertiesXelement(ByVal elementName As String, ByVal obj As Object) As XElement
        'Create xElement representing properties and values of obj
        'Assumes all properties are available to read

        Dim objProperties() As System.Reflection.PropertyInfo
        Dim xeLayoutElement As XElement

        objProperties = obj.GetType.GetProperties
        xeLayoutElement = New XElement(elementName)

        ' Every property must be readable, take no index and hold a value other than Nothing,
        ' since ToString is called on it directly.
        For Each p As System.Reflection.PropertyInfo In objProperties
            'Note: This is done manually because the p.GetValue is required, which doesn't exist in framework 4 for PropertyInfo
            xeLayoutElement.Add(New XAttribute(p.Name, p.GetValue(obj).ToString))
        Next

        Return xeLayoutElement
    End Function

    Public Function getObjectPropertiesXelement(ByVal elementName As String, ByVal objects As IEnumerable(Of Object)) As List(Of XElement)
    'Iterates through objects and returns a list XElement using the names and elements of the properties

        Dim objProperties() As System.Reflection.PropertyInfo
        Dim xeLayoutElement As XElement
        Dim result As New List(Of XElement)

        If objects IsNot Nothing AndAlso objects.Count > 0 Then
            ' Properties come from the runtime type of the first object, so every object must be
            ' of that type or derive from it. The sequence is enumerated more than once and must
            ' yield the same items each time.
            objProperties = objects(0).GetType.GetProperties 'if not IEnumerable, could use  objects.GetType.GetProperties
            For Each obj In objects
                xeLayoutElement = New XElement(elementName)

	            For Each p As System.Reflection.PropertyInfo In objProperties
		            'Note: This is done manually because the p.GetValue is required, which doesn't exist in framework 4 for PropertyInfo
		            xeLayoutElement.Add(New XAttribute(p.Name, p.GetValue(obj).ToString))
	            Next

	            result.Add(xeLayoutElement)
	            
            Next
            
        End If

        Return result
    End Function

    Public Function getListOfUniqueUnitRefs(ByVal xc As XContainer) As List(Of String)
        'Iterates through elements, gets the unitRef attribute, and inserts it into the list if not there.

	    Dim count As Integer = 0
	    Dim result As New List(Of String)

        ' Unit references are collected in first-appearance document order and compared
        ' case-sensitively. Elements without a unitRef, or with an empty one, are skipped.
        For Each e As XElement In xc.Descendants
            Dim unitRef As String

            unitRef = xmlGetAttributeString(e.Attribute("unitRef"), "")

	        If unitRef <> "" Then
                count += 1
                If result.Find(Function(item) item = unitRef) Is Nothing Then
                    result.Add(unitRef)
                End If
            End If

        Next

        Return result

    End Function

    Public Sub xbrlGetSchemaLocationFromString(ByVal s As String, ByRef namespaceName As String, ByRef URI As String, Optional defaultString As String = Nothing)
        Dim index As Integer

        ' The string is split at the first space only. With several pairs, everything after the
        ' first namespace goes into URI. For "ns1 a.xsd" the result is "ns1" and "a.xsd".
        index = s.IndexOf(" ")
        ' Without a space, both ByRef arguments are left untouched unless defaultString is given;
        ' in that case defaultString is parsed once instead.
        If index = -1 Then
	        If defaultString IsNot Nothing Then
		        xbrlGetSchemaLocationFromString(defaultString, namespaceName, URI, Nothing)
	        End If
	        
        Else
            namespaceName = s.Substring(0, index)
            URI = s.Substring(index + 1)

        End If

    End Sub

    Public Function xbrlGetNamespaceOfPrefix(ByVal xdoc As XDocument, ByVal localName As String, Optional defaultNamespace As XNamespace = Nothing) As XNamespace
        'Returns the xml namespace of the local name (e.g. xsi), null if not defined, or default value
        Dim result As XNamespace

        ' Only the root's own declarations can match, since the root has no ancestors; otherwise
        ' the default is returned.
        result = xdoc.Root.GetNamespaceOfPrefix(localName)
        If result Is Nothing Then result = defaultNamespace

        Return result
    End Function

    Public Function getNamespaceFromDictionary(ByVal key As String, ByVal dicNamespace As Dictionary(Of String, XNamespace), Optional defaultNamespace As XNamespace = Nothing) As XNamespace
        'Retrieves the namespace given a key or returns the default Value
        Dim result As XNamespace

        Dim value As XNamespace = Nothing

        ' A key of Nothing makes TryGetValue throw ArgumentNullException.
        If dicNamespace.TryGetValue(key, value) Then
            result = value
        Else
            result = defaultNamespace
        End If

        Return result
    End Function

    Public Function qNamesToString(ByVal qNames As List(Of qName), Optional ByVal namespaceManager As XmlNamespaceManager = Nothing) As List(Of String)
        Return Nothing
    End Function

    Public Function getQNameLocalName(ByVal qName As String) As String
	    Dim index As Integer
	    Dim result As String
	    
        index = qName.IndexOf(":")
        If index > -1 Then
            result = qName.Substring(index + 1)
        Else
            result = qName
        End If
        
        Return result
    End Function

    Public Function tryGetXmlQualifiedNameValue(ByRef value As String, ByVal xmlQualifiedName As XmlQualifiedName, ByVal xmlNamespaceManager As XmlNamespaceManager, Optional throwException As Boolean = True) As Boolean

        value = getXmlQualifiedNameValue(xmlQualifiedName, xmlNamespaceManager, throwException)
        ' An empty or Nothing value counts as failure.
        Return Not String.IsNullOrEmpty(value)

    End Function

End Module
