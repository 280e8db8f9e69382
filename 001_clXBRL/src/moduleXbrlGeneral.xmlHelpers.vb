' Shared helpers for the XBRL library: classifying period lengths, finding or loading entries
' inside zip archives, XML serialization, small XElement builders, mapping linkbase roles, color
' encoding, collecting linkbase references from schemas, validating single facts, and formatting
' qualified names. The functions keep no state of their own. Several overloads reduce to one core
' version: the period guesses end in the start/end date version, fact validation by id finds the
' element and then validates it, and the schema-set linkbase lookup loops over the single-schema
' version. The only shared state is the caller's validation logger, which each validation call
' either clears first or keeps adding to.
Imports System.Drawing
Imports System.IO
Imports System.IO.Compression
Imports System.Text
Imports System.Xml
Imports System.Xml.Schema
Imports System.Xml.Serialization
Imports libCommon.moduleEnumExtensions
Imports libCommon.moduleSysGeneral

Partial Public Module moduleXbrlGeneral

    ''' <summary>
    ''' Sometimes a period is categorized as a Instant but actually is a Duration.
    ''' Even though the period is Duration in type it might not actually span a Year or a Quarter.
    ''' This function tries to figure out if the period is a Year, a Six Month Half Year, a Quarter, a Month, etc.
    ''' </summary>
    Public Function guessPeriodSpan(period As clXBRL.classXbrlContext.classPeriod) As enumPeriodSpan
        ' Only a duration carries both dates, so only that branch measures a span. Instants map
        ' straight to a moment, and forever or any other type maps to unknown.
        Select Case period.periodType
            Case enumPeriodType.duration
                ' Both dates are read with .Value, so a duration period must have both of them set
                ' before it reaches this branch.
                Return guessPeriodSpan(period.startDate.Value, period.endDate.Value)
            Case enumPeriodType.instant
                Return enumPeriodSpan.moment
            Case enumPeriodType.forever
                Return enumPeriodSpan.unknown
            Case Else
                Return enumPeriodSpan.unknown
        End Select
    End Function

    ''' <summary>
    ''' The pair's dates are passed straight on, so a missing start date is classified the same way
    ''' as in the nullable version below.
    ''' </summary>
    Public Function guessPeriodSpan(datePair As libCommon.classDatePair) As enumPeriodSpan
        Return guessPeriodSpan(datePair.startDate, datePair.endDate)
    End Function

    ''' <summary>
    ''' Sometimes a period is categorized as a Instant but actually is a Duration.
    ''' Even though the period is Duration in type it might not actually span a Year or a Quarter.
    ''' This function tries to figure out if the period is a Year, a Six Month Half Year, a Quarter, a Month, etc.
    ''' </summary>
    Public Function guessPeriodSpan(startDate As Date?, endDate As Date?) As enumPeriodSpan

        ' With no start date, the period is a moment if an end date exists and unknown if
        ' neither date exists.
        If IsNothing(startDate) Then
            ' An end date with no start date is a point in time, which is why it counts as a
            ' moment rather than unknown.
            If IsNothing(endDate) Then
                Return enumPeriodSpan.unknown
            Else
                Return enumPeriodSpan.moment
            End If
        Else
            ' The count includes both ends. Start and end dates 89 days apart give 90, which falls
            ' in 65 to 115 and returns quarter. Equal dates give 1, which matches no range and
            ' returns moment.
            Dim myDayForDateCount As Long = DateDiff(DateInterval.Day, startDate.Value, endDate.Value) + 1

            ' Counts outside every range below return moment. That covers 1 to 6, 8 to 20, 35 to
            ' 46, 148 to 154, 206 to 248, 300 to 339 and above 390.
            Select Case myDayForDateCount
                Case 7
                    Return enumPeriodSpan.week
                Case 21 To 34
                    Return enumPeriodSpan.month
                Case 65 To 115
                    Return enumPeriodSpan.quarter
                ' Select Case takes the first matching branch, so the ranges overlap by
                ' design. 97 to 115 days is already caught as a quarter above, which leaves
                ' tertile only 116 to 147 days.
                Case 97 To 147
                    Return enumPeriodSpan.tertile
                Case 155 To 205
                    Return enumPeriodSpan.half
                Case 340 To 390
                    Return enumPeriodSpan.year
                ' A count of 249 to 299 days, roughly nine months, is also reported as quarter.
                Case 249 To 299
                    Return enumPeriodSpan.quarter
                ' This range is reached only for 47 to 64 days, because 65 to 68 is already taken
                ' by the quarter branch. A two-month span such as 60 days therefore returns month.
                Case 47 To 68
                    Return enumPeriodSpan.month
                Case Else
                    Return enumPeriodSpan.moment
            End Select

        End If

    End Function

    ''' <summary>
    ''' The result is a plain ratio, not multiplied by 100. A divisor of 4 and a dividend of 1 give
    ''' 0.25, and a zero divisor gives 0 instead of a division error.
    ''' </summary>
    Public Function getPercent(divisor As Decimal, dividend As Decimal) As Single
        If divisor = 0 Then
            Return 0.0
        Else
            Return dividend / divisor
        End If
    End Function

    ''' <summary>
    ''' The XmlSerializer is built from the declared type T, not from the runtime type of obj.
    ''' </summary>
    Public Function xmlSerialize(Of T)(obj As T) As String
        Dim x As New XmlSerializer(GetType(T))
        Dim xmlSerializerNamespaces As New XmlSerializerNamespaces
        ' Mapping the empty prefix to the empty namespace stops the serializer from writing its
        ' default xsi and xsd namespace declarations on the root element.
        xmlSerializerNamespaces.Add("", "")

        Dim w As New StringWriter()
        x.Serialize(w, obj, xmlSerializerNamespaces)
        If Not w Is Nothing Then
            Return w.ToString
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' entryName is set only when a match is found; otherwise it keeps whatever value the caller
    ''' passed in. Entries are checked in archive order, and the first match ends the search.
    ''' </summary>
    Public Function tryGetXbrlEntryName(ByRef entryName As String, zipFilename As String, Optional ByVal throwException As Boolean = True) As Boolean

        ' Stays False unless an entry's root element matches, so any error swallowed by the outer
        ' handler also leads to False.
        Dim isXbrlFile As Boolean = False

        Try
            ' The archive is opened read-only, and each entry stream below is disposed before the
            ' next entry is examined.
            Using archive As ZipArchive = ZipFile.OpenRead(zipFilename)
                'Loop through entries of archive
                For Each zipArchiveEntry As ZipArchiveEntry In archive.Entries

                    'Is xml file...
                    Dim file As New classEntryFileInfo(zipArchiveEntry.FullName)
                    ' The extension test ignores letter case, so both .xml and .XML entries are
                    ' read.
                    If file.fileExtension.ToLower = ".xml" Then

                        Using fileStream As StreamReader = New StreamReader(zipArchiveEntry.Open, Encoding.UTF8)
                            Using reader As XmlReader = XmlReader.Create(fileStream)
                                ' Only the first element, the document root, is inspected, because
                                ' both branches leave the loop at once. For a large instance this
                                ' means reading stops right after the root tag.
                                Do While reader.Read
                                    If reader.NodeType = XmlNodeType.Element Then
                                        ' The namespace is compared through XNamespace objects, so
                                        ' the root must be named xbrl and sit in the namespace
                                        ' that xbrlSpec registers under the key xbrli.
                                        If XNamespace.Get(reader.NamespaceURI) <> xbrlSpec.getXNamespace("xbrli") OrElse reader.LocalName <> "xbrl" Then
                                            Exit Do
                                        Else
                                            entryName = file.entryName
                                            isXbrlFile = True
                                            Exit Do
                                        End If
                                    End If
                                Loop
                            End Using
                        End Using

                    End If
                    ' Once an .xml entry matches, the .htm test below is skipped and no more
                    ' entries are read.
                    If isXbrlFile Then Exit For

                    'Is html file...
                    If file.fileExtension.ToLower = ".htm" Then
                        ' A plain HTML page is no XML: it is passed over, and the search goes on.
                        Try
                        Using fileStream As StreamReader = New StreamReader(zipArchiveEntry.Open, Encoding.UTF8)
                            Using reader As XmlReader = XmlReader.Create(fileStream)
                                Do While reader.Read
                                    If reader.NodeType = XmlNodeType.Element Then
                                        ' An .htm entry counts as a match when its root is an html
                                        ' element in the namespace xbrlSpec registers as xhtml,
                                        ' which is the shape of an inline XBRL document.
                                        If XNamespace.Get(reader.NamespaceURI) <> xbrlSpec.getXNamespace("xhtml") OrElse reader.LocalName <> "html" Then
                                            Exit Do
                                        Else
                                            entryName = file.entryName
                                            isXbrlFile = True
                                            Exit Do
                                        End If
                                    End If
                                Loop
                            End Using
                        End Using
                        Catch ex As XmlException
                        End Try
                    End If
                    ' An XmlException from an .xml entry is not caught inside the loop. It reaches
                    ' the outer handler and ends the search for all later entries.
                    If isXbrlFile Then Exit For
                Next
            End Using
        Catch ex As Exception
            ' With throwException False, any error becomes a False result and hides the cause.
            ' With True, the exception is passed on to the caller.
            If throwException Then
                Throw ex
            End If
        End Try
        Return isXbrlFile
    End Function

    ''' <summary>
    ''' The entry is matched on the fileName property of classEntryFileInfo and compared with =,
    ''' which is case-sensitive. The first entry with that name wins, and Nothing is returned when
    ''' no entry matches.
    ''' </summary>
    Public Function getZipArchiveEntryXDocument(zipFilename As String, schemaName As String) As XDocument
        Dim myZipArchiveEntryXDocument As XDocument = Nothing
        Using archive As ZipArchive = ZipFile.OpenRead(zipFilename)
            'Loop through entries of archive
            For Each zipArchiveEntry As ZipArchiveEntry In archive.Entries
                Dim file As New classEntryFileInfo(zipArchiveEntry.FullName)
                If file.fileName = schemaName Then
                    Using reader As New StreamReader(zipArchiveEntry.Open, Encoding.UTF8)
                        ' The document is fully loaded while the archive is still open, so the
                        ' XDocument that is returned does not depend on the archive after it is
                        ' closed.
                        myZipArchiveEntryXDocument = XDocument.Load(reader)
                    End Using
                    Exit For
                End If
            Next
        End Using
        Return myZipArchiveEntryXDocument
    End Function

    ''' <summary>
    ''' Unlike the search above, this looks the entry up by its full path within the archive through
    ''' GetEntry. A name without its folder path will not match an entry stored in a folder.
    ''' </summary>
    Public Function getZipArchiveEntryXDocumentSpecific(zipFilename As String, schemaFileName As String) As XDocument
        Dim xDocument As XDocument = Nothing
        Dim zipArchiveEntry As ZipArchiveEntry
        Using archive As ZipArchive = ZipFile.OpenRead(zipFilename)
            ' GetEntry returns Nothing for a path that is not in the archive, and the Open call on
            ' the next line then fails with an exception.
            zipArchiveEntry = archive.GetEntry(schemaFileName)
            Using reader As New StreamReader(zipArchiveEntry.Open, Encoding.UTF8)
                xDocument = XDocument.Load(reader)
            End Using
        End Using
        Return xDocument
    End Function

    ''' <summary>
    ''' This reverses xmlSerialize: the same type T must be used, and the root element must match
    ''' what XmlSerializer expects for T.
    ''' </summary>
    Public Function xmlDeserialize(Of T)(serializedXml As String) As T
        Dim mySerializer As New XmlSerializer(GetType(T))
        Dim myStringReader As New StringReader(serializedXml)
        ' Deserialize returns Object, which is converted to T on return.
        Return mySerializer.Deserialize(myStringReader)
    End Function

    ''' <summary>
    ''' The reader is disposed when the Return leaves the Using block, after Load has read the whole
    ''' file into memory.
    ''' </summary>
    Public Function xmlGetXdocument(fileName As String) As XDocument
        Using sr As New StreamReader(fileName)
            Return XDocument.Load(sr)
        End Using
    End Function

    ''' <summary>
    ''' The query is lazy. It runs only when the result is enumerated, so changes made to xDoc in
    ''' between are reflected in the results.
    ''' </summary>
    Public Function xmlFindElementsByAttribute(xDoc As XDocument, elementName As String, attributeName As String, attributeValue As Object) As IEnumerable(Of XElement)
        ' The string elementName becomes an XName with no namespace unless it is written in
        ' {namespace}local form. The value is compared as text after CStr, so a number 5 matches
        ' an attribute value "5".
        Return From element In xDoc.Descendants(elementName)
               Where element.Attribute(attributeName) IsNot Nothing AndAlso element.Attribute(attributeName).Value = CStr(attributeValue)
    End Function

    ''' <summary>
    ''' A Nothing font gives a Nothing element, so callers can pass the result straight to Add,
    ''' which ignores Nothing content.
    ''' </summary>
    Public Function xmlGetFontXElement(name As String, f As Font) As XElement
        If f Is Nothing Then Return Nothing
        Dim myContainer As New XElement(name)
        myContainer.SetAttributeValue("fontName", f.Name)
        ' Size is in the font's own unit, which is not stored, so rebuilding the font from this
        ' element assumes a default unit.
        myContainer.SetAttributeValue("fontSize", f.Size)
        myContainer.SetAttributeValue("fontBold", f.Bold)
        myContainer.SetAttributeValue("fontUnderline", f.Underline)
        myContainer.SetAttributeValue("fontStrikeout", f.Strikeout)
        myContainer.SetAttributeValue("fontItalic", f.Italic)
        Return myContainer
    End Function

    ''' <summary>
    ''' Builds the attributes container from stored XML text. Malformed text makes XElement.Parse
    ''' throw, unlike xbrlGetAttrbutes below.
    ''' </summary>
    Public Function stringToAttributeElement(s As String) As XElement
        ' In VB a Nothing string is equal to "", so Nothing also takes this branch.
        If s = "" Then
            Dim retVal As New XElement(XName.Get("attributes", ""))
            ' Adding empty text makes the element write both a start and an end tag instead of a
            ' self-closing tag.
            retVal.Add("")
            Return retVal
        Else
            Return XElement.Parse(s)
        End If
    End Function

    ''' <summary>
    ''' This is the forgiving form of stringToAttributeElement. Any failure to parse, malformed text
    ''' included, falls back to an empty attributes element instead of throwing.
    ''' </summary>
    Public Function xbrlGetAttrbutes(attributes As String) As XElement
        Try
            Return XElement.Parse(attributes)

        Catch
            ' The fallback has the same shape as the empty case of stringToAttributeElement, so
            ' both functions produce identical empty containers.
            Dim myXelement As New XElement(XName.Get("attributes", ""))

            myXelement.Add("")
            Return myXelement
        End Try
    End Function

    ''' <summary>
    ''' From the documentation on "COMPUTING THE ACCURACY OF A VALUE WHEN GIVEN A PRECISION"
    ''' http://www.xbrl.org/WGN/XBRL-precision-inferring-decimals/WGN-2011-09-19/XBRL-precision-inferring-decimals-WGN-2011-09-19.zip 
    ''' </summary>
    Public Function decimalsFromPrecision(value As Decimal, precision As Integer) As Integer

        'In a value with accuracy of 2 the smallness of number that #2 is accurate to is 0.01.
        'Said another way #2 is accurate to 2 digits after the decimal point.
        ' 1.26 => 0.01

        'In a value with accuracy of 8 the smallness of number that #8 is accurate to is 100,000,000.
        'Said another way #8 is accurate to negative 8 digits after the decimal point.

        Return precision - Int(Math.Floor(Math.Log10(Convert.ToDouble(Math.Abs(value))))) - 1
    End Function

    ''' <summary>
    ''' Get linkbase type from href role.
    ''' </summary>
    Public Function getLinkbaseNameFromRole(roleRef As String) As String
        ' Select Case compares XNamespace objects, so the href role must match the registered
        ' namespace text exactly. Any other role returns unknownLink instead of failing.
        Select Case XNamespace.Get(roleRef)
            Case xbrlSpec.getXNamespace("rolePresentationLinkbaseRef")
                Return "presentationLink"
            Case xbrlSpec.getXNamespace("roleCalculationLinkbaseRef")
                Return "calculationLink"
            Case xbrlSpec.getXNamespace("roleDefinitionLinkbaseRef")
                Return "definitionLink"
            Case xbrlSpec.getXNamespace("roleLabelLinkbaseRef")
                Return "labelLink"
            Case xbrlSpec.getXNamespace("roleFootnoteLinkbaseRef")
                Return "footnoteLink"
            Case xbrlSpec.getXNamespace("roleReferenceLinkbaseRef")
                Return "referenceLink"
            Case Else
                Return "unknownLink"
        End Select
    End Function

    ''' <summary>
    ''' Reverses colorToString: the Base64 text is decoded to four bytes, read as one ARGB integer,
    ''' and rebuilt as an unnamed color. Named-color information is therefore not kept through a
    ''' round trip.
    ''' </summary>
    Private Function colorFromString(colorString As String) As Drawing.Color
        Return Drawing.Color.FromArgb(BitConverter.ToInt32(Convert.FromBase64String(colorString), 0))
    End Function

    ''' <summary>
    ''' Four ARGB bytes always encode to eight Base64 characters. Opaque red, ARGB FFFF0000, is
    ''' stored little-endian as 00 00 FF FF and gives AAD//w==.
    ''' </summary>
    Public Function colorToString(myColor As System.Drawing.Color) As String
        Return Convert.ToBase64String(colorToBytes(myColor))
    End Function

    Public Function colorToBytes(myColor As System.Drawing.Color) As Byte()
        ' BitConverter uses the machine's byte order, so the stored bytes are only read back
        ' correctly on a machine with the same byte order.
        Return BitConverter.GetBytes(myColor.ToArgb)
    End Function

    Public Function getXmlSchemaLinkbaseRefs(xmlSchema As XmlSchema) As List(Of classXbrlSchema.classAnnotation.classAppInfo.classLinkbaseRef)
        ' SourceUri must be an absolute URI, or the Uri constructor throws. It is handed to each
        ' classLinkbaseRef together with its node.
        Dim myUri As New Uri(xmlSchema.SourceUri)
        Dim xmlSchemaLinkbaseRefs As New List(Of classXbrlSchema.classAnnotation.classAppInfo.classLinkbaseRef)

        'XmlSchemaAnnotation
        For Each schemaAnnotation As XmlSchemaAnnotation In (From item In xmlSchema.Items Where item.GetType Is GetType(XmlSchemaAnnotation) Select CType(item, XmlSchemaAnnotation))
            'XmlSchemaAppInfo
            For Each schemaAppInfo As XmlSchemaAppInfo In (From item In schemaAnnotation.Items Where item.GetType Is GetType(XmlSchemaAppInfo) Select CType(item, XmlSchemaAppInfo))
                'XmlNode
                xmlSchemaLinkbaseRefs.AddRange(From node In schemaAppInfo.Markup Where node.Name = "link:linkbaseRef" Select New classXbrlSchema.classAnnotation.classAppInfo.classLinkbaseRef(myUri, node))
            Next
        Next
        ' Items are matched by exact type with GetType Is, so subclasses of the annotation and
        ' appinfo types are skipped. Markup nodes are matched by the literal name
        ' link:linkbaseRef, so a linkbaseRef written with another prefix is not collected.
        Return xmlSchemaLinkbaseRefs
    End Function

    Public Function getXmlSchemaLinkbaseRefs(xmlSchemaSet As XmlSchemaSet) As List(Of classXbrlSchema.classAnnotation.classAppInfo.classLinkbaseRef)
        Dim xmlSchemaLinkbaseRefs As New List(Of classXbrlSchema.classAnnotation.classAppInfo.classLinkbaseRef)
        ' Results are appended in the order the set lists its schemas, and duplicate refs from
        ' different schemas are kept.
        For Each xmlschema As XmlSchema In xmlSchemaSet.Schemas
            xmlSchemaLinkbaseRefs.AddRange(getXmlSchemaLinkbaseRefs(xmlschema))
        Next
        Return xmlSchemaLinkbaseRefs
    End Function

    Public Function GetAxesData() As String
        ' The result is a tab-separated table with one header row, one row per rule, and rows
        ' ending in CRLF. Each row holds ten fields; an empty field shows as two tabs in a row.
        ' The last row ends with a tab and no CRLF, so a line splitter sees no empty line at the
        ' end.
        Return "Rule_element_ID" & vbTab &
            "Rule_Applies_to:" & vbTab &
            "Namespace" & vbTab &
            "Axis_Name" & vbTab &
            "Label" & vbTab &
            "Members_defined_in_standard_taxonomy" & vbTab &
            "Members_on_additional_UGT_axes" & vbTab &
            "Additional_UGT_members" & vbTab &
            "Extensions_Allowed" & vbTab &
            "Extensions_allowed" & vbCrLf &
            "DQC_0001.51" & vbTab &
            "All Taxonomies" & vbTab &
            "us-gaap" & vbTab &
            "FairValueByFairValueHierarchyLevelAxis" & vbTab &
            "Fair Value, Hierarchy [Axis]" & vbTab &
            "Yes" & vbTab &
            vbTab &
            vbTab &
            "Limited" & vbTab &
            "FairValueInputsLevel1AndLevel2Member, FairValueInputsLevel2AndLevel3Member, InvestmentsNetAssetValueMember" & vbCrLf &
            "DQC_0001.52" & vbTab &
            "All Taxonomies" & vbTab &
            "us-gaap" & vbTab &
            "ReclassificationOutOfAccumulatedOtherComprehensiveIncomeAxis" & vbTab &
            "Reclassification out of Accumulated Other Comprehensive Income [Axis]" & vbTab &
            "Yes" & vbTab &
            vbTab &
            vbTab &
            "No" & vbTab &
            vbCrLf &
            "DQC_0001.53" & vbTab &
            "All Taxonomies" & vbTab &
            "us-gaap" & vbTab &
            "OtherOwnershipInterestsByNameAxis" & vbTab &
            "Other Ownership Interests Name [Axis]" & vbTab &
            "None" & vbTab &
            vbTab &
            vbTab &
            "Yes" & vbTab &
            vbCrLf &
            "DQC_0001.54" & vbTab &
            "All Taxonomies" & vbTab &
            "dei" & vbTab &
            "LegalEntityAxis" & vbTab &
            "Legal Entity [Axis]" & vbTab &
            "Yes" & vbTab &
            "FederalHomeLoanBankAdvancesBranchOfFHLBBankAxis" & vbTab &
            "PredecessorMember, CoVenturerMember, SpinOffMember, PartnershipMember, LimitedLiabilityCompanyMember, TrustForBenefitOfEmployeesMember" & vbTab &
            "Yes" & vbTab &
            vbCrLf &
            "DQC_0001.56" & vbTab &
            "All Taxonomies" & vbTab &
            "us-gaap" & vbTab &
            "NoncashOrPartNoncashDivestituresByUniqueNameAxis" & vbTab &
            "Unique Name [Axis]" & vbTab &
            "None" & vbTab &
            vbTab &
            vbTab &
            "Yes" & vbTab &
            vbCrLf &
            "DQC_0001.57" & vbTab &
            "All Taxonomies" & vbTab &
            "us-gaap:Prior to 2018, srt: 2018 and after" & vbTab &
            "ScheduleOfEquityMethodInvestmentEquityMethodInvesteeNameAxis" & vbTab &
            "Investment, Name [Axis]" & vbTab &
            "None" & vbTab &
            vbTab &
            vbTab &
            "Yes" & vbTab &
            vbCrLf &
            "DQC_0001.58" & vbTab &
            "All Taxonomies" & vbTab &
            "us-gaap:Prior to 2018, srt: 2018 and after" & vbTab &
            "CounterpartyNameAxis" & vbTab &
            "Counterparty Name [Axis]" & vbTab &
            "None" & vbTab &
            vbTab &
            "AffiliatedEntityMember, InvestorMember, VariableInterestEntityNotPrimaryBeneficiaryMember, ChiefFinancialOfficerMember, IndividualMember, GovernmentMember, GuarantorSubsidiariesMember, SubsidiaryIssuerMember, DirectorMember, ChiefExecutiveOfficerMember,  ChiefOperatingOfficerMember, GeneralPartnerMember, CorporateJointVentureMember, SubsidiaryOfCommonParentMember, " & vbTab &
            "Yes" & vbTab &
            vbCrLf &
            "DQC_0001.59" & vbTab &
            "All Taxonomies" & vbTab &
            "us-gaap" & vbTab &
            "PlanNameAxis" & vbTab &
            "Plan Name [Axis]" & vbTab &
            "None" & vbTab &
            vbTab &
            vbTab &
            "Yes" & vbTab &
            vbCrLf &
            "DQC_0001.60" & vbTab &
            "All to 2016" & vbTab &
            "us-gaap" & vbTab &
            "DefinedContributionPlanNameAxis" & vbTab &
            "Defined Contribution Plan Name [Axis]" & vbTab &
            "None" & vbTab &
            vbTab &
            vbTab &
            "Yes" & vbTab &
            vbCrLf &
            "DQC_0001.62" & vbTab &
            "All Taxonomies" & vbTab &
            "us-gaap:Prior to 2018, srt: 2018 and after" & vbTab &
            "CurrencyAxis" & vbTab &
            "Currency [Axis]" & vbTab &
            "Yes" & vbTab &
            vbTab &
            vbTab &
            "Limited" & vbTab &
            "SICAD1Member, SICAD2Member, OtherCurrencyMember, NonUSDollarMember, CENCOEXMember, SICADMember, SIMADIMember, DIPROMember, DICOMMember" & vbCrLf &
            "DQC_0001.63" & vbTab &
            "All Taxonomies" & vbTab &
            "us-gaap" & vbTab &
            "PositionAxis" & vbTab &
            "Position [Axis]" & vbTab &
            "Yes" & vbTab &
            vbTab &
            vbTab &
            "Limited" & vbTab &
            "NetLongPositionMember, NetShortPositionMember" & vbCrLf &
            "DQC_0001.64" & vbTab &
            "All Taxonomies" & vbTab &
            "us-gaap" & vbTab &
            "FairValueByMeasurementFrequencyAxis" & vbTab &
            "Measurement Frequency [Axis]" & vbTab &
            "Yes" & vbTab &
            vbTab &
            vbTab &
            "No" & vbTab &
            vbCrLf &
            "DQC_0001.65" & vbTab &
            "All Taxonomies" & vbTab &
            "us-gaap" & vbTab &
            "FairValueByMeasurementBasisAxis" & vbTab &
            "Measurement Basis [Axis]" & vbTab &
            "Yes" & vbTab &
            vbTab &
            vbTab &
            "No" & vbTab &
            vbCrLf &
            "DQC_0001.66" & vbTab &
            "All Taxonomies" & vbTab &
            "us-gaap" & vbTab &
            "HedgingDesignationAxis" & vbTab &
            "Hedging Designation [Axis]" & vbTab &
            "Yes" & vbTab &
            vbTab &
            vbTab &
            "Limited" & vbTab &
            "NotDesignatedAsHedgingInstrumentEconomicHedgesMember, NotDesignatedAsHedgingInstrumentTradingMember (PRIOR TO 2017)" & vbCrLf &
            "DQC_0001.69" & vbTab &
            "All Taxonomies" & vbTab &
            "us-gaap:Prior to 2018, srt: 2018 and after" & vbTab &
            "ProductOrServiceAxis" & vbTab &
            "Products and Services [Axis]" & vbTab &
            "Yes" & vbTab &
            "ReinsurancePremiumsForInsuranceCompaniesByProductSegmentAxis, ScheduleOfMalpracticeInsuranceTypeAndTierIdentifierAxis, AircraftTypeAxis, PublicUtilitiesInventoryAxis" & vbTab &
            "AuctionRateSecuritiesMember, AutomobileLoanMember, CommercialLoanMember, CommercialRealEstateMember, ConstructionLoansMember, ConsumerLoanMember, CrudeOilMember, FuelMember, GeneralLiabilityMember, HeatingOilMember, HomeEquityLoanMember, HomeEquityMember, LetterOfCreditMember, LineOfCreditMember, LoansMember, MortgageLoansOnRealEstateMember, NaturalGasLiquidsReservesMember, NaturalGasReservesMember, OilReservesMember, ProfessionalMalpracticeLiabilityMember, RealEstateLoanMember, ResidentialMortgageMember, SyntheticOilMember, PublicUtilitiesInventoryWaterMember, PublicUtilitiesInventoryPropaneMember, ResidentialRealEstateMember, RealEstateMember, AutomobilesMember" & vbTab &
            "Yes" & vbTab &
            vbCrLf &
            "DQC_0001.70" & vbTab &
            "All Taxonomies" & vbTab &
            "us-gaap:Prior to 2018, srt: 2018 and after" & vbTab &
            "ConsolidationItemsAxis" & vbTab &
            "Consolidation Items [Axis]" & vbTab &
            "Yes" & vbTab &
            vbTab &
            vbTab &
            "Limited" & vbTab &
            "'CorporateReconcilingItemsAndEliminationsMember, CorporateAndReconcilingItemsMember, CorporateAndEliminationsMember, EliminationsAndReconcilingItemsMember, OperatingSegmentsAndCorporateNonSegmentMember" & vbCrLf &
            "DQC_0001.71" & vbTab &
            "All Taxonomies" & vbTab &
            "us-gaap" & vbTab &
            "DefinedBenefitPlanByPlanAssetCategoriesAxis" & vbTab &
            "Defined Benefit Plan, Asset Categories [Axis]" & vbTab &
            "Yes" & vbTab &
            "All - except members on DefinedBenefitPlansDisclosuresDefinedBenefitPlansAxis (Not applicable after 2016);  All - except members on: RetirementPlanTypeAxis, RetirementPlanSponsorLocationAxis, RetirementPlanTaxStatusAxis, RetirementPlanFundingStatusAxis, RetirementPlanNameAxis (After 2016)" & vbTab &
            vbTab &
            "Yes" & vbTab &
            vbCrLf &
            "DQC_0001.72" & vbTab &
            "All Taxonomies" & vbTab &
            "us-gaap" & vbTab &
            "AwardDateAxis" & vbTab &
            "Award Date [Axis]" & vbTab &
            "None" & vbTab &
            vbTab &
            vbTab &
            "Yes" & vbTab &
            vbCrLf &
            "DQC_0001.74" & vbTab &
            "All Taxonomies" & vbTab &
            "us-gaap" & vbTab &
            "SubsequentEventTypeAxis" & vbTab &
            "Subsequent Event Type [Axis]" & vbTab &
            "Yes" & vbTab &
            vbTab &
            vbTab &
            "No" & vbTab &
            vbCrLf &
            "DQC_0001.75" & vbTab &
            "All Taxonomies" & vbTab &
            "us-gaap" & vbTab &
            "StatementEquityComponentsAxis" & vbTab &
            "Equity Components [Axis]" & vbTab &
            "Yes" & vbTab &
            vbTab &
            "WarrantsNotSettleableInCashMember, ContingentConsiderationClassifiedAsEquityMember, EquityIssuedInBusinessCombinationMember, TrustForBenefitOfEmployeesMember" & vbTab &
            "Yes" & vbTab &
            vbCrLf &
            "DQC_0001.76" & vbTab &
            "All Taxonomies" & vbTab &
            "us-gaap" & vbTab &
            "StatementScenarioAxis" & vbTab &
            "Scenario [Axis]" & vbTab &
            "Yes" & vbTab &
            vbTab &
            vbTab &
            "Yes" & vbTab &
            vbCrLf &
            "DQC_0001.61" & vbTab &
            "All Taxonomies" & vbTab &
            "us-gaap:Prior to 2018, srt: 2018 and after" & vbTab &
            "RangeAxis" & vbTab &
            "Range [Axis]" & vbTab &
            "Yes" & vbTab &
            vbTab &
            vbTab &
            "No" & vbTab
    End Function

    ''' <summary>
    ''' Check to see if the fact has a valid context and unit reference for this xbrl instance.
    ''' Typically you would loop thru each fact to validate each one in the instance.
    ''' </summary>
    Public Function validateFact(xDocument As XDocument, xmlSchemaSet As XmlSchemaSet, factXName As XName, id As String, validationEventLogger As libCommon.xmlValidationEventLogger, Optional clearLogger As Boolean = True, Optional throwException As Boolean = True) As Boolean
        ' Clearing first makes isOk report only this fact. Passing False lets results add up
        ' across a loop over many facts.
        If clearLogger Then validationEventLogger.clear()
        ' Only direct children of the root are searched, so a fact nested inside a tuple is not
        ' found. If more than one child has the id, the first one is used.
        Dim xeFact As XElement = (From item As XElement In xDocument.Root.Elements(factXName) Where item.Attribute("id") IsNot Nothing AndAlso item.Attribute("id").Value = id).FirstOrDefault
        ' When no fact matches and throwException is False, nothing is returned explicitly, so the
        ' function returns its default, False.
        If xeFact Is Nothing Then
            If throwException Then Throw New factIdNotFoundException(id)
        Else
            ' The logger is already cleared here when clearLogger is True, so a second clear in
            ' the called overload drops nothing new.
            Return validateFact(xeFact, xmlSchemaSet, validationEventLogger, clearLogger, True)
        End If
    End Function

    ''' <summary>
    ''' The result is read from the logger, so it reflects every event the handler has recorded
    ''' since the last clear, not only those from this call.
    ''' </summary>
    Public Function validateFact(xeFact As XElement, xmlSchemaSet As XmlSchemaSet, validationEventLogger As libCommon.xmlValidationEventLogger, Optional clearLogger As Boolean = True, Optional throwException As Boolean = True) As Boolean
        If clearLogger Then validationEventLogger.clear()
        ' Built from the element's own namespace and local name, so the fact is validated against
        ' the global declaration that has its exact qualified name.
        Dim myXmlQualifiedName As New XmlQualifiedName(xeFact.Name.LocalName, xeFact.Name.NamespaceName)
        ' GlobalElements is populated only after the set is compiled. It returns Nothing when
        ' the fact's element is not declared globally; a detached copy is then validated as a
        ' document root, so the missing declaration is reported to the handler.
        Dim schemaObject As XmlSchemaObject = xmlSchemaSet.GlobalElements(myXmlQualifiedName)
        If schemaObject Is Nothing Then
            ' The copy constructor makes a deep copy, so validating it as a document root leaves
            ' the original fact and its tree unchanged.
            Dim xdCopy As New XDocument(New XElement(xeFact))
            xdCopy.Validate(xmlSchemaSet, validationEventLogger.validationEventHandler)
            Return validationEventLogger.isOk
        End If
        ' Validates the element in place against its declaration. Problems go to the logger's
        ' handler instead of being thrown, which is why the result comes from isOk.
        xeFact.Validate(schemaObject, xmlSchemaSet, validationEventLogger.validationEventHandler)
        Return validationEventLogger.isOk
    End Function

    ''' <summary>
    ''' A missing attribute returns the given default, which is Nothing unless the caller passes
    ''' one. A present attribute is always wrapped in a new classHref, even when its value is empty.
    ''' </summary>
    Public Function xmlGetAttributeHref(a As XAttribute, Optional ByVal [default] As classHref = Nothing) As classHref
        If a Is Nothing Then
            Return [default]
        Else
            Return New classHref(a.Value)
        End If
    End Function

    ''' <summary>
    ''' This only fetches the attribute by name and hands it to the overload above, so the default
    ''' rule is the same.
    ''' </summary>
    Public Function xmlGetAttributeHref(xe As XElement, attributeXName As XName, Optional ByVal [default] As classHref = Nothing) As classHref
        Return xmlGetAttributeHref(xe.Attribute(attributeXName), [default])
    End Function

    Public Sub xmlSetAttributeXmlQualifiedName(ByRef ex As XElement, attributeName As XName, value As XmlQualifiedName, Optional nameManager As classXbrlNameManager = Nothing, Optional setThisValueToNothing As XmlQualifiedName = Nothing)
        ' Using a sentinel lets a caller leave out attributes that hold a default value. When
        ' objectsEqual matches value to setThisValueToNothing, SetAttributeValue with Nothing
        ' removes the attribute.
        If objectsEqual(value, setThisValueToNothing) Then
            ex.SetAttributeValue(attributeName, Nothing)
        Else
            ex.SetAttributeValue(attributeName, xmlQualifiedNameToString(value, nameManager))
        End If
    End Sub

    Public Function xmlQualifiedNameToString(xmlQualifiedName As XmlQualifiedName, Optional nameManager As classXbrlNameManager = Nothing) As String
        ' Without a name manager, XmlQualifiedName.ToString writes the namespace URI, not a
        ' prefix. A name Assets in namespace urn:a becomes urn:a:Assets, and a name with no
        ' namespace is written bare.
        If nameManager Is Nothing Then
            Return xmlQualifiedName.ToString
        Else
            Dim thePrefix As String = Nothing
            ' When the manager knows a prefix for the namespace, the result is a normal prefixed
            ' name. With prefix ex registered for urn:a, Assets becomes ex:Assets.
            If nameManager.tryGetPrefixByXNamespace(thePrefix, xmlQualifiedName.Namespace, False) Then
                Return thePrefix & ":" & xmlQualifiedName.Name
            Else
                ' An unregistered namespace falls back to the URI form, so the output can mix
                ' prefixed and URI-qualified names.
                Return xmlQualifiedName.ToString
            End If
        End If
    End Function
End Module
