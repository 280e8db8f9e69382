' Maps a linkbase reference role to the link, arc and resource element names, and loads lookup
' tables of entity identifier schemes and fiscal period definitions from XML. The XML is either
' supplied or built as a default document in the application namespace. Each table's constructor
' passes an element to a write-only xElement property that rebuilds its dictionary keyed by id;
' the xDocument property just forwards its root. classFiscalPeriodItemType checks strings such as
' "Q3" against the definitions reached through xbrlSpec.xbrlFiscalPeriods, so that table must be
' set before any item is parsed. Two exception types carry the values that caused them.
Imports libCommon
Imports System.Text.RegularExpressions
Public Module moduleXBRLSpecification
    ''' <summary>
    ''' Results come back through the three ByRef parameters rather than a return value. Callers
    ''' read them only after the call returns without an exception.
    ''' </summary>
    Public Sub setLinkbaseXNames(ByVal refRole As String, ByRef nLink As XName, ByRef nArc As XName, ByRef nResource As XName)
        Dim xNamespaceLinkbase As XNamespace = xbrlSpec.getXNamespace("link")

        ' refRole is compared against the namespace names that xbrlSpec holds for each linkbase
        ' reference role, and the first case that matches wins.
        Select Case refRole
            Case xbrlSpec.getXNamespace("roleCalculationLinkbaseRef").NamespaceName

                nLink = xNamespaceLinkbase + "calculationLink"
                nArc = xNamespaceLinkbase + "calculationArc"
                nResource = xNamespaceLinkbase + "calculation"

            Case xbrlSpec.getXNamespace("roleDefinitionLinkbaseRef").NamespaceName
                nLink = xNamespaceLinkbase + "definitionLink"
                nArc = xNamespaceLinkbase + "definitionArc"
                nResource = xNamespaceLinkbase + "definition"

            Case xbrlSpec.getXNamespace("roleLabelLinkbaseRef").NamespaceName
                nLink = xNamespaceLinkbase + "labelLink"
                nArc = xNamespaceLinkbase + "labelArc"
                nResource = xNamespaceLinkbase + "label"

            Case xbrlSpec.getXNamespace("rolePresentationLinkbaseRef").NamespaceName
                nLink = xNamespaceLinkbase + "presentationLink"
                nArc = xNamespaceLinkbase + "presentationArc"
            Case xbrlSpec.getXNamespace("roleReferenceLinkbaseRef").NamespaceName
                nLink = xNamespaceLinkbase + "referenceLink"
                nArc = xNamespaceLinkbase + "referenceArc"
                nResource = xNamespaceLinkbase + "reference"
            Case Else
                ' An unrecognised role throws, and the ByRef outputs keep whatever the caller
                ' passed in.
                Throw New Exception("roleRefNotFound")
        End Select
    End Sub
End Module
''' <summary>
''' List of Entity Identifier Schemes
''' </summary>
Public Class classXbrlEntityIdentifierSchemes
    ''' <summary>
    ''' Loads the schemes from a caller-supplied element whose identifierScheme children become
    ''' entries.
    ''' </summary>
    Sub New(ByVal newXElement As XElement)
        Me.xElement = newXElement
    End Sub
    ''' <summary>
    ''' Without an argument the list is filled from the built-in default document.
    ''' </summary>
    Sub New()
        Me.xDocument = getDefaultIdentifierSchemes()
    End Sub
    ''' <summary>
    ''' An unknown id returns Nothing instead of throwing, because TryGetValue leaves the variable
    ''' at Nothing; a Nothing id makes the dictionary throw ArgumentNullException.
    ''' </summary>
    Public Function getXbrlEntityIdentifierScheme(ByVal id As String) As classXbrlEntityIdentifierScheme
        Dim identifierScheme As classXbrlEntityIdentifierScheme = Nothing
        dicIdentifierScheme.TryGetValue(id, identifierScheme)
        Return identifierScheme
    End Function
    ''' <summary>
    ''' Scans every scheme in turn, unlike the keyed lookup by id, and returns the first whose
    ''' namespace name equals the argument, or Nothing if none does.
    ''' </summary>
    Public Function getXbrlEntityIdentifierSchemeByNamespaceName(ByVal namespaceName As String) As classXbrlEntityIdentifierScheme

        Return (From entityIdentifier As classXbrlEntityIdentifierScheme In dicIdentifierScheme.Values
                Where entityIdentifier.xNamespace.NamespaceName = namespaceName).FirstOrDefault
    End Function
    ''' <summary>
    ''' Keyed by scheme id and replaced wholesale each time xElement is assigned.
    ''' </summary>
    Dim dicIdentifierScheme As Dictionary(Of String, classXbrlEntityIdentifierScheme)
    Public WriteOnly Property xDocument As XDocument
        Set(ByVal value As XDocument)
            Me.xElement = value.Root
        End Set
    End Property
    ''' <summary>
    ''' Only direct identifierScheme children in the application namespace are read. Dictionary.Add
    ''' throws on a repeated id, so a list with duplicate ids fails to load part way, after the
    ''' earlier entries have been added.
    ''' </summary>
    Public WriteOnly Property xElement As XElement
        Set(ByVal value As XElement)
            dicIdentifierScheme = New Dictionary(Of String, classXbrlEntityIdentifierScheme)
            For Each xElement As XElement In value.Elements(applicationNamespace + "identifierScheme")
                Dim identifierScheme As New classXbrlEntityIdentifierScheme(xElement)
                dicIdentifierScheme.Add(identifierScheme.id, identifierScheme)
            Next
        End Set
    End Property
    ''' <summary>
    ''' The function name acts as the result variable and is returned implicitly at End Function.
    ''' The root entityIdentifiers element has no namespace, and the xmlns attribute declares the
    ''' application prefix so the children serialise with it. Five schemes are added, each with
    ''' empty text.
    ''' </summary>
    Private Function getDefaultIdentifierSchemes() As XDocument
        getDefaultIdentifierSchemes = moduleXbrlGeneral.getXDocumentDefault()
        loadDocumentComments(getDefaultIdentifierSchemes, "Entity Identifiers")
        getDefaultIdentifierSchemes.Add(New XElement("entityIdentifiers"))
        getDefaultIdentifierSchemes.Root.SetAttributeValue(xbrlSpec.xmlns + applicationNamespacePrefix, applicationNamespace.NamespaceName)
        getDefaultIdentifierSchemes.Root.Add(getIdentifierSchemeXElement(getDefaultIdentifierSchemes, "cik", "http://www.sec.gov/CIK", ""))
        getDefaultIdentifierSchemes.Root.Add(getIdentifierSchemeXElement(getDefaultIdentifierSchemes, "federalTaxId", "http://entities.example/entityIdentifiers/federalTaxId", ""))
        getDefaultIdentifierSchemes.Root.Add(getIdentifierSchemeXElement(getDefaultIdentifierSchemes, "stateTaxId", "http://entities.example/entityIdentifiers/stateTaxId", ""))
        getDefaultIdentifierSchemes.Root.Add(getIdentifierSchemeXElement(getDefaultIdentifierSchemes, "duns", "http://entities.example/entityIdentifiers/duns", ""))
        getDefaultIdentifierSchemes.Root.Add(getIdentifierSchemeXElement(getDefaultIdentifierSchemes, "other", "http://entities.example/entityIdentifiers/other", ""))
    End Function

    ''' <summary>
    ''' Writes id and namespaceName as application-namespace attributes and puts the optional value
    ''' into the element's text.
    ''' </summary>
    Private Function getIdentifierSchemeXElement(ByVal xDoc As XDocument, ByVal id As String, ByVal xNamespace As XNamespace, Optional ByVal value As String = "") As XElement

        getIdentifierSchemeXElement = New XElement(applicationNamespace + "identifierScheme")
        getIdentifierSchemeXElement.SetAttributeValue(applicationNamespace + "id", id)
        getIdentifierSchemeXElement.SetAttributeValue(applicationNamespace + "namespaceName", xNamespace.NamespaceName)
        getIdentifierSchemeXElement.Value = value

    End Function

    ''' <summary>
    ''' One scheme read back from an identifierScheme element, which is the same shape that
    ''' getIdentifierSchemeXElement writes.
    ''' </summary>
    Public Class classXbrlEntityIdentifierScheme
        Sub New(ByVal newXElement As XElement)
            Me.xElement = newXElement
        End Sub

        Public WriteOnly Property xElement As XElement
            Set(value As XElement)
                ' Missing attributes fall back to the defaults passed here: an empty id and a
                ' Nothing namespace.
                Me.id = xmlGetAttributeString(value.Attribute(applicationNamespace + "id"), "")
                Me.xNamespace = xmlGetAttributeXNamespace(value.Attribute(applicationNamespace + "namespaceName"), Nothing)
                Me.value = value.Value
            End Set
        End Property

        Public id As String
        Public xNamespace As XNamespace
        Public value As String

    End Class

End Class
Public Class classXBRLFiscalPeriods
    Private myXDocument As XDocument

    ''' <summary>
    ''' Public, keyed by period id such as "Q" or "FY", and rebuilt whenever xElement is assigned.
    ''' </summary>
    Public dicFiscalPeriod As Dictionary(Of String, classXBRLFiscalPeriod)
    Public WriteOnly Property xDocument As XDocument
        Set(ByVal value As XDocument)
            Me.xElement = value.Root
        End Set
    End Property
    ''' <summary>
    ''' Follows the same pattern as the identifier schemes: fiscalPeriod children only, and a
    ''' duplicate id throws from Add.
    ''' </summary>
    Public WriteOnly Property xElement As XElement
        Set(ByVal value As XElement)
            dicFiscalPeriod = New Dictionary(Of String, classXBRLFiscalPeriod)
            For Each xElement As XElement In value.Elements(applicationNamespace + "fiscalPeriod")
                Dim period As New classXBRLFiscalPeriod(xElement)
                dicFiscalPeriod.Add(period.id, period)
            Next
        End Set
    End Property
    Sub New(ByVal newXElement As XElement)
        Me.xElement = newXElement
    End Sub
    Sub New()
        Me.xDocument = getDefaultFiscalPeriods()
    End Sub
    Public Function getFiscalPeriod(ByVal id As String) As classXBRLFiscalPeriod
        Dim period As classXBRLFiscalPeriod = Nothing
        dicFiscalPeriod.TryGetValue(id, period)
        Return period
    End Function

    ''' <summary>
    ''' Builds the built-in definitions. For example, "Q" allows period numbers 1 to 4 and at most
    ''' 70 days. "FY" and "CY" pass False for displayPeriodIndex, so they are written without a
    ''' number.
    ''' </summary>
    Private Function getDefaultFiscalPeriods() As XDocument
        getDefaultFiscalPeriods = moduleXbrlGeneral.getXDocumentDefault()
        loadDocumentComments(getDefaultFiscalPeriods, "Fiscal periods")
        getDefaultFiscalPeriods.Add(New XElement("fiscalPeriodTypes"))
        getDefaultFiscalPeriods.Root.SetAttributeValue(xbrlSpec.xmlns + applicationNamespacePrefix, applicationNamespace.NamespaceName)
        getDefaultFiscalPeriods.Root.Add(getFiscalPeriodXElement(getDefaultFiscalPeriods, "FY", "Fiscal Year", 1, 1, 1, 390, False))
        getDefaultFiscalPeriods.Root.Add(getFiscalPeriodXElement(getDefaultFiscalPeriods, "CY", "Calendar Year", 1, 1, 1, 390, False))
        getDefaultFiscalPeriods.Root.Add(getFiscalPeriodXElement(getDefaultFiscalPeriods, "H", "Half Year", 1, 2, 1, 195))
        getDefaultFiscalPeriods.Root.Add(getFiscalPeriodXElement(getDefaultFiscalPeriods, "T", "Tertile", 1, 3, 1, 130))
        getDefaultFiscalPeriods.Root.Add(getFiscalPeriodXElement(getDefaultFiscalPeriods, "Q", "Quarter", 1, 4, 1, 70))
        getDefaultFiscalPeriods.Root.Add(getFiscalPeriodXElement(getDefaultFiscalPeriods, "M", "Month", 1, 13, 1, 35))
        getDefaultFiscalPeriods.Root.Add(getFiscalPeriodXElement(getDefaultFiscalPeriods, "W", "Week", 1, 53, 1, 8))
        getDefaultFiscalPeriods.Root.Add(getFiscalPeriodXElement(getDefaultFiscalPeriods, "D", "Days", 1, 390, 1, 390))
        Return getDefaultFiscalPeriods
    End Function
    ''' <summary>
    ''' displayPeriodIndex defaults to True, so only the two year types in the defaults opt out of
    ''' showing an index.
    ''' </summary>
    Private Function getFiscalPeriodXElement(ByVal xDoc As XDocument, ByVal id As String, ByVal title As String, ByVal minPeriodCount As Integer, ByVal maxPeriodCount As Integer, ByVal minDayCount As Integer, ByVal maxDayCount As Integer, Optional ByVal displayPeriodIndex As Boolean = True) As XElement
        Dim periodElement As New XElement(applicationNamespace + "fiscalPeriod")
        periodElement.SetAttributeValue(applicationNamespace + "id", id)
        periodElement.SetAttributeValue(applicationNamespace + "title", title)
        periodElement.SetAttributeValue(applicationNamespace + "minPeriodCount", minPeriodCount)
        periodElement.SetAttributeValue(applicationNamespace + "maxPeriodCount", maxPeriodCount)
        periodElement.SetAttributeValue(applicationNamespace + "minDayCount", minDayCount)
        periodElement.SetAttributeValue(applicationNamespace + "maxDayCount", maxDayCount)
        periodElement.SetAttributeValue(applicationNamespace + "displayPeriodIndex", displayPeriodIndex)
        Return periodElement
    End Function

    ''' <summary>
    ''' Holds one fiscal period definition. setValues uses its period count range and its
    ''' displayPeriodIndex flag.
    ''' </summary>
    Public Class classXBRLFiscalPeriod
        Public id As String
        Public title As String
        Public minPeriodCount As Integer
        Public maxPeriodCount As Integer
        Public maxDayCount As Integer
        Public displayPeriodIndex As Boolean


        Sub New(ByVal newXElement As XElement)
            Me.xElement = newXElement
        End Sub

        Public WriteOnly Property xElement As XElement
            Set(value As XElement)
                ' Missing attributes become "", 0 or False. A definition without an id therefore
                ' gets the empty id, which is also the type parsed from an empty or non-matching
                ' string.
                Me.id = xmlGetAttributeString(value.Attribute(applicationNamespace + "id"), "")
                Me.title = xmlGetAttributeString(value.Attribute(applicationNamespace + "title"), "")
                Me.minPeriodCount = xmlGetAttributeInteger(value.Attribute(applicationNamespace + "minPeriodCount"), 0)
                Me.maxPeriodCount = xmlGetAttributeInteger(value.Attribute(applicationNamespace + "maxPeriodCount"), 0)
                Me.maxDayCount = xmlGetAttributeInteger(value.Attribute(applicationNamespace + "maxDayCount"), 0)
                Me.displayPeriodIndex = xmlGetAttributeBoolean(value.Attribute(applicationNamespace + "displayPeriodIndex"), False)
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Each fiscal period item is either valid or invalid
    ''' </summary>
    Public Class classFiscalPeriodItemType
        ''' <summary>
        ''' <c>True</c> if fiscalPeriodTyp 
        ''' </summary>
        Private myValid As Boolean
        Public ReadOnly Property valid As Boolean
            Get
                Return myValid
            End Get
        End Property

        Private myFiscalPeriod As String
        ''' <summary>
        ''' Assigning reparses the whole string. On invalid input only valid changes to False, while
        ''' fiscalPeriod, fiscalPeriodType and fiscalPeriodNumber keep their earlier values.
        ''' </summary>
        Public Property fiscalPeriod As String
            Get
                Return myFiscalPeriod
            End Get
            Set(ByVal value As String)
                setValues(value)
            End Set
        End Property
        Public fiscalPeriodType As String
        Public fiscalPeriodNumber As Integer

        ''' <summary>
        ''' The default empty string parses to an empty type, so the item is invalid unless some
        ''' definition has an empty id.
        ''' </summary>
        Sub New(Optional ByVal newFiscalPeriod As String = "")
            setValues(newFiscalPeriod)
        End Sub
        Private Sub setValues(ByVal newFiscalPeriod As String)
            Dim regexFiscalPeriod As Regex
            Dim match As Match
            Dim lFiscalPeriodType As String
            Dim lPeriodNumber As Integer
            Dim periodDefinition As classXBRLFiscalPeriod

            ' Both groups use *, so an empty string still matches, and the anchors make the whole
            ' string match or nothing. "Q3" gives type Q and number 3, "FY" gives type FY and no
            ' number, and lowercase "q3" gives an empty type that no definition has.
            regexFiscalPeriod = New Regex("^(?<periodType>[A-Z]*)(?<periodNumber>[0-9]*)$")
            ' A string that does not match, such as "Q3a", leaves both groups empty, so it is
            ' handled like an empty string.
            match = regexFiscalPeriod.Match(newFiscalPeriod)
            lFiscalPeriodType = match.Groups("periodType").Value
            ' Reads the shared fiscal period table through xbrlSpec, so parsing depends on that
            ' table being loaded.
            periodDefinition = xbrlSpec.xbrlFiscalPeriods.getFiscalPeriod(lFiscalPeriodType)
            ' valid is reset first, so any path that skips the checks below ends invalid.
            myValid = False
            If periodDefinition IsNot Nothing Then
                ' TryParse fails both when there are no digits and when the digits overflow
                ' Integer. An overflowing number such as "Q99999999999" then misses the ElseIf,
                ' because its digit group is not empty, and stays invalid.
                If Integer.TryParse(match.Groups("periodNumber").Value, lPeriodNumber) Then
                    ' The number must fall within the definition's period counts; with the
                    ' defaults, "Q5" fails because Quarter allows 1 to 4.
                    If between(lPeriodNumber, periodDefinition.minPeriodCount, periodDefinition.maxPeriodCount) Then
                        ' The stored text is rebuilt from the parsed parts, so "Q03" is normalised
                        ' to "Q3". "FY1" is stored as "FY" with number 1, because FY hides its
                        ' index.
                        If periodDefinition.displayPeriodIndex Then
                            myFiscalPeriod = lFiscalPeriodType & lPeriodNumber.ToString
                        Else
                            myFiscalPeriod = lFiscalPeriodType
                        End If
                        fiscalPeriodType = lFiscalPeriodType
                        fiscalPeriodNumber = lPeriodNumber
                        myValid = True
                    End If
                ElseIf match.Groups("periodNumber").Value.Length = 0 Then
                    If Not periodDefinition.displayPeriodIndex Then
                        myFiscalPeriod = lFiscalPeriodType
                        lPeriodNumber = 1
                        fiscalPeriodType = lFiscalPeriodType
                        fiscalPeriodNumber = lPeriodNumber
                        myValid = True
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' When invalid, the fixed text "fiscal period invalid" is returned instead of the stored
        ''' period.
        ''' </summary>
        Public Overrides Function toString() As String
            If myValid Then
                Return myFiscalPeriod
            Else
                Return "fiscal period invalid"
            End If
        End Function

    End Class

End Class

''' <summary>
''' Carries the period type and number that were out of range. No message is passed to the base
''' Exception.
''' </summary>
Public Class periodNumberOutOfRangeException
    Inherits Exception
    Public periodType As String
    Public periodNumber As Integer
    Sub New(ByVal newPeriodType As String, ByVal newPeriodNumber As Integer)
        Me.periodNumber = newPeriodNumber
        Me.periodType = newPeriodType
    End Sub
End Class

''' <summary>
''' Carries the label role that could not be found.
''' </summary>
Public Class labelLRoleNotFoundException
    Inherits Exception
    Public role As String
    Sub New(ByVal newRole As String)
        Me.role = newRole
    End Sub
End Class

''' <summary>
''' Declares no members.
''' </summary>
Public Class classDataTypeRegistry
End Class
