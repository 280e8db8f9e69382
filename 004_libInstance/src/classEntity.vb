' Stores a reporting entity's identity, formatting and numbering settings, and converts them to
' and from a single application XML element. The entity's xElement getter writes the inherited dei
' values and its own options as attributes. It then nests address, SIC, NAICS and contact lists,
' each built from the nested class's own xElement. The setter reads the same names back and
' rebuilds those lists through the nested constructors, passing the entity along where a nested
' object needs it. loadDeiValues instead fills the dei values from the owning instance's facts in
' its "forever" era. The primary-classification helpers take the Yes flag off the current primary
' SIC or NAICS before giving it to another entry.
Imports libCommon
Imports libCommon.moduleSysEnums
Imports libCommon.moduleEnumExtensions
Imports libCommon.moduleSysGeneral
Imports libCommon.moduleExtensions
Imports libCommon.moduleXML
Imports clXBRL
Imports clXBRL.XBRLDataTypes
Imports clXBRL.moduleXbrlGeneral
Imports clXBRL.moduleXbrlGeneral.xbrlSpec

Imports System.ComponentModel
Imports System.Drawing
Imports System.Xml
''' <summary>
''' The dei-named members used below, such as EntityRegistrantName and EntityFilerCategory, are not
''' declared in this class; they are written, read and loaded here through this inheritance from
''' classEntityBase.
''' </summary>
Public Class classEntity
    Inherits classEntityBase

    ''' <summary>
    ''' NaN marks an indent that was never set, and the indent getter then returns
    ''' defaultIndentInTwips. The serializer writes this raw field rather than the property, so an
    ''' unset indent is saved as NaN and stays unset after a save and reload instead of freezing the
    ''' current default.
    ''' </summary>
    Private _indent As Double = Double.NaN
    ''' <summary>
    ''' Same NaN convention as the indent field: NaN means "use defaultMarginInTwips". The margin
    ''' getter substitutes that default, while the serializer and loader work with this raw value.
    ''' </summary>
    Private _margin As Double = Double.NaN

    ''' <summary>
    ''' A BindingList, so bound views are told about added and removed items. The XML loader empties
    ''' it in place with Clear, which keeps an existing binding attached. clear() instead replaces
    ''' it with a new instance, and any code still holding the old list keeps seeing the old items.
    ''' </summary>
    Public addresses As New BindingList(Of classEntityAddress)
    ''' <summary>
    ''' Written under a sics element and rebuilt from sic children on load. getPrimarySic returns
    ''' the first entry whose Yes/No value converts to True, and the primary setters move that flag
    ''' between entries.
    ''' </summary>
    Public sics As New List(Of classEntitySectorIndustryClassification)
    ''' <summary>
    ''' Counterpart of the SIC list for NAICS entries, written under a naicss element of naics
    ''' children and handled by the NAICS variants of the same lookup and primary-flag methods.
    ''' </summary>
    Public naicss As New List(Of classEntityNorthAmericanIndustryClassification)

#Disable Warning IDE0044 ' Add readonly modifier
    ''' <summary>
    ''' This field has no initializer, so it stays Nothing until clear() runs. It is not part of the
    ''' entity XML, and getStats counts Nothing as zero.
    ''' </summary>
    Public phoneNumbers As List(Of classEntityPhoneFaxNumber)
#Enable Warning IDE0044 ' Add readonly modifier

#Disable Warning IDE0044 ' Add readonly modifier
    ''' <summary>
    ''' Like the phone list, this starts as Nothing, is only created by clear(), and is neither
    ''' written nor read by the xElement property.
    ''' </summary>
    Public listings As List(Of classEntityListing)
#Enable Warning IDE0044 ' Add readonly modifier

#Disable Warning IDE0044 ' Add readonly modifier
    ''' <summary>
    ''' Starts as Nothing, is only created by clear(), and is not part of the entity XML.
    ''' </summary>
    Public locations As List(Of classEntityLocation)
#Enable Warning IDE0044 ' Add readonly modifier

    ''' <summary>
    ''' A flat list loaded straight from the contacts element in file order. Parent and child links
    ''' and sorting are only built by setContacts, which returns a separate tree and leaves this
    ''' list unchanged.
    ''' </summary>
    Public contacts As New List(Of classEntityContactPersonnel)

#Disable Warning BC42105 ' Function doesn't return a value on all code paths
    ''' <summary>
    ''' Turns a contacts element into a tree and returns only its roots, sorted at every level by
    ''' order. Each contact element becomes a classEntityContactPersonnel owned by this entity. Each
    ''' contact with a guid is appended to the children of the contact whose guid equals its
    ''' parentGuid. A missing parent clears that parentGuid so the contact becomes a root. The roots
    ''' are then sorted recursively through sortContacts. Example: A(guid a), B(guid b, parent a)
    ''' and C(guid c, parent z) give roots A and C, and B ends up under A.
    ''' </summary>
    Public Function setContacts(xeContacts As XElement) As List(Of classEntityContactPersonnel)
#Enable Warning BC42105 ' Function doesn't return a value on all code paths

        ' This local list hides the contacts field of the same name, so the entity's own flat list
        ' is not touched by this method.
        Dim contacts As New List(Of classEntityContactPersonnel)

        ' When the element is Nothing, the loop below runs over an empty list and the method
        ' returns an empty list rather than failing.
        If xeContacts IsNot Nothing Then
            For Each xeContact In xeContacts.Elements(applicationNamespace + "contact")
                contacts.Add(New classEntityContactPersonnel(Me, xeContact))
            Next
        End If

        For Each contact In contacts
            ' Only contacts with a guid take part in linking. A contact with an empty guid is
            ' neither attached to a parent nor has its parentGuid cleared, so it is among the
            ' returned roots only if its parentGuid is already empty.
            If String.IsNullOrEmpty(contact.guid) = False Then
                ' The parent is searched for within the same batch only. If several contacts share
                ' the guid, FirstOrDefault attaches the child to the first one in element order.
                Dim parent = contacts.FindAll(Function(x) x.guid = contact.parentGuid).FirstOrDefault
                If parent IsNot Nothing Then
                    ' children stays Nothing for leaves. It is created only when the first child
                    ' is attached, and sortContacts relies on Nothing to stop recursing.
                    If parent.children Is Nothing Then parent.children = New List(Of classEntityContactPersonnel)
                    parent.children.Add(contact)
                Else
                    ' A parentGuid that matches no contact in the batch is cleared, which promotes
                    ' the contact to the top level instead of losing it. Example: a parentGuid of
                    ' "p9" when no contact has guid "p9" makes that contact a root.
                    contact.parentGuid = Nothing
                End If
            End If
        Next

        ' Roots are the contacts whose parentGuid is empty or Nothing after the orphan pass above.
        ' Attached contacts are reachable only through their parents' children lists.
        Dim toplevelcontacts = contacts.Where(Function(x) String.IsNullOrEmpty(x.parentGuid)).ToList
        ' The list is sorted in place, then each level below it is sorted by the recursion inside
        ' sortContacts.
        sortContacts(toplevelcontacts)

        Return toplevelcontacts

    End Function

    ''' <summary>
    ''' Sorts one level with List.Sort, which uses CompareTo and so compares order values, then
    ''' recurses into each contact's children. A Nothing list, such as the children of a leaf, ends
    ''' the recursion. List.Sort is not stable, so contacts with equal order may appear in either
    ''' relative order.
    ''' </summary>
    Private Sub sortContacts(ByRef contacts As List(Of classEntityContactPersonnel))
        If contacts IsNot Nothing Then
            contacts.Sort()
            For Each contact In contacts
                sortContacts(contact.children)
            Next
        End If
    End Sub

#Disable Warning IDE0044 ' Add readonly modifier
    ''' <summary>
    ''' Starts as en-US. It is not written to or read from the entity XML, so a loaded entity keeps
    ''' whatever value it already had.
    ''' </summary>
    Private _cultureInfo As System.Globalization.CultureInfo = New System.Globalization.CultureInfo("en-US")

    Public Property cultureInfo As System.Globalization.CultureInfo
        Get
            Return _cultureInfo
        End Get
        Set(value As System.Globalization.CultureInfo)
            _cultureInfo = value
        End Set
    End Property

#Disable Warning IDE0044 ' Add readonly modifier
    ''' <summary>
    ''' Written as an attribute. On load, a missing attribute falls back to ENTITY_NAMESPACE. The
    ''' namespace constructor sets it from its argument before setDefault runs.
    ''' </summary>
    Private _xNamespace As XNamespace

    Public Property xNamespace As XNamespace
        Get
            Return _xNamespace
        End Get
        Set(value As XNamespace)
            _xNamespace = value
        End Set
    End Property

#Disable Warning IDE0044 ' Add readonly modifier
    ''' <summary>
    ''' Not part of the entity XML. Inside getUniqueIdentifier the parameter named prefix hides this
    ''' property, so that method never reads this value.
    ''' </summary>
    Private _prefix As String = ""

    Public Property prefix As String
        Get
            Return _prefix
        End Get
        Set(value As String)
            _prefix = value
        End Set
    End Property

#Disable Warning IDE0044 ' Add readonly modifier
    ''' <summary>
    ''' Starts as an empty item object rather than Nothing, so calling toObject during serialization
    ''' does not fail on a new entity. The loader replaces it with whatever the attribute helper
    ''' builds.
    ''' </summary>
    Private _stateEIN As xbrlStateEINItemType = New xbrlStateEINItemType()

    Public Property stateEIN As xbrlStateEINItemType
        Get
            Return _stateEIN
        End Get
        Set(value As xbrlStateEINItemType)
            _stateEIN = value
        End Set
    End Property

#Disable Warning IDE0044 ' Add readonly modifier
    ''' <summary>
    ''' Starts as an empty item object so serialization can call toObject on it. It is saved as an
    ''' application attribute and rebuilt from that attribute on load.
    ''' </summary>
    Private _socialSecurityNumber As xbrlSocialSecurityNumberItemType = New xbrlSocialSecurityNumberItemType()

    Public Property socialSecurityNumber As xbrlSocialSecurityNumberItemType
        Get
            Return _socialSecurityNumber
        End Get
        Set(value As xbrlSocialSecurityNumberItemType)
            _socialSecurityNumber = value
        End Set
    End Property

#Disable Warning IDE0044 ' Add readonly modifier
    ''' <summary>
    ''' Starts as an empty string item. It is written through toObject and read back as a string
    ''' item under the application namespace.
    ''' </summary>
    Private _entityNamespaceName As XBRLDataTypes.xbrliStringItemType = New XBRLDataTypes.xbrliStringItemType("")

    Public Property entityNamespaceName As XBRLDataTypes.xbrliStringItemType
        Get
            Return _entityNamespaceName
        End Get
        Set(value As XBRLDataTypes.xbrliStringItemType)
            _entityNamespaceName = value
        End Set
    End Property


    ''' <summary>
    ''' A plain public field that is not serialized, so it keeps its default False after a load
    ''' unless set elsewhere.
    ''' </summary>
    Public contextPeriodPeriodTypesEnabled As Boolean

#Disable Warning IDE0044 ' Add readonly modifier
    ''' <summary>
    ''' Backing field for financialRangeGroupTabWidth. The XML loader assigns this field directly,
    ''' so loading a saved width does not raise financialsSettingsChanged, while the public setter
    ''' does.
    ''' </summary>
    Private _financialRangeGroupTabWidth As Integer
#Enable Warning IDE0044 ' Add readonly modifier

#Disable Warning IDE0044 ' Add readonly modifier
    ''' <summary>
    ''' setDefault sets "SIC", and the industry-code methods recognise "SIC" and "NAICS" as type
    ''' names. The value is saved as a string attribute and loaded with an empty-string fallback.
    ''' </summary>
    Private _defaultIndustryClassificationType As String

    Public Property defaultIndustryClassificationType As String
        Get
            Return _defaultIndustryClassificationType
        End Get
        Set(value As String)
            _defaultIndustryClassificationType = value
        End Set
    End Property

#Disable Warning IDE0044 ' Add readonly modifier
    ''' <summary>
    ''' Saved as an integer attribute with fallback 0 on load. setDefault sets other, and
    ''' loadDeiValues may overwrite it depending on which identifier facts it finds.
    ''' </summary>
    Private _defaultIdentifierScheme As enumIdentifierSchemeType

    Public Property defaultIdentifierScheme As enumIdentifierSchemeType
        Get
            Return _defaultIdentifierScheme
        End Get
        Set(value As enumIdentifierSchemeType)
            _defaultIdentifierScheme = value
        End Set
    End Property

    ''' <summary>
    ''' Computed, not stored. Reading returns the name of the first SIC flagged Yes, or "" when none
    ''' is. Writing takes the Yes flag off the current primary and gives it to the SIC with that
    ''' name, adding a new primary entry if no SIC has that name.
    ''' </summary>
    Public Property defaultPrimaryEntitySectorIndustryClassification As String
        Get
            Return getPrimaryEntitySectorIndustryClassificationName()
        End Get
        Set(value As String)
            setPrimaryEntitySectorIndustryClassification(value)
        End Set
    End Property

    ''' <summary>
    ''' Computed over naicss exactly as the SIC counterpart is over sics: reading gives the first
    ''' primary name or "", and writing moves or creates the primary entry.
    ''' </summary>
    Public Property defaultPrimaryEntityNorthAmericanIndustryClassification As String
        Get
            Return getPrimaryEntityNorthAmericanIndustryClassificationName()
        End Get
        Set(value As String)
            setPrimaryEntityNorthAmericanIndustryClassification(value)
        End Set
    End Property

#Disable Warning IDE0044 ' Add readonly modifier
    ''' <summary>
    ''' Not part of the entity XML, so a loaded or cloned entity does not carry it over.
    ''' </summary>
    Private _externalCertificateSerialNumber As String
#Enable Warning IDE0044 ' Add readonly modifier

    Public Property externalCertificateSerialNumber As String
        Get
            Return _externalCertificateSerialNumber
        End Get
        Set(value As String)
            _externalCertificateSerialNumber = value
        End Set
    End Property

#Disable Warning IDE0044 ' Add readonly modifier
    ''' <summary>
    ''' Saved by its enum name and loaded with uid as the fallback. getUniqueIdentifier passes it to
    ''' getUniqueIdentifierBody to choose how the middle part of an identifier is formed.
    ''' </summary>
    Private _uniqueIdentifierMethod As enumUniqueIdentifierMethod

    Public Property uniqueIdentifierMethod As enumUniqueIdentifierMethod
        Get
            Return _uniqueIdentifierMethod
        End Get
        Set(value As enumUniqueIdentifierMethod)
            _uniqueIdentifierMethod = value
        End Set
    End Property

#Disable Warning IDE0044 ' Add readonly modifier
    ''' <summary>
    ''' setDefault turns this on, but the XML fallback is False. An element saved without the
    ''' attribute therefore loads with this flag off, not at the setDefault value.
    ''' </summary>
    Private _useDisplayFontToPrint As Boolean
#Enable Warning IDE0044 ' Add readonly modifier
    Public Property useDisplayFontToPrint As Boolean
        Get
            Return _useDisplayFontToPrint
        End Get
        Set(value As Boolean)
            _useDisplayFontToPrint = value
        End Set
    End Property

#Disable Warning IDE0044 ' Add readonly modifier
    ''' <summary>
    ''' Defaults to False both in setDefault and as the XML fallback.
    ''' </summary>
    Private _useCustomDisplayFont As Boolean
#Enable Warning IDE0044 ' Add readonly modifier
    Public Property useCustomDisplayFont As Boolean
        Get
            Return _useCustomDisplayFont
        End Get
        Set(value As Boolean)
            _useCustomDisplayFont = value
        End Set
    End Property

#Disable Warning IDE0044 ' Add readonly modifier
    ''' <summary>
    ''' Defaults to False both in setDefault and as the XML fallback.
    ''' </summary>
    Private _useCustomPrintFont As Boolean
#Enable Warning IDE0044 ' Add readonly modifier
    Public Property useCustomPrintFont As Boolean
        Get
            Return _useCustomPrintFont
        End Get
        Set(value As Boolean)
            _useCustomPrintFont = value
        End Set
    End Property

#Disable Warning IDE0044 ' Add readonly modifier
    ''' <summary>
    ''' Written as a nested element only when not Nothing. On load, classFonts.get builds it from
    ''' the fonts child element. setDefault assigns a new classFonts built from an empty string.
    ''' </summary>
    Private _fonts As classFonts
#Enable Warning IDE0044 ' Add readonly modifier
    Public Property fonts As classFonts
        Get
            Return _fonts
        End Get
        Set(value As classFonts)
            _fonts = value
        End Set
    End Property

#Disable Warning IDE0044 ' Add readonly modifier
    ''' <summary>
    ''' Not serialized; keeps its initial "(" unless code sets it directly.
    ''' </summary>
    Private _leftParenthesis As String = "("

    Public Property leftParenthesis As String
        Get
            Return _leftParenthesis
        End Get
        Set(value As String)
            _leftParenthesis = value
        End Set
    End Property

#Disable Warning IDE0044 ' Add readonly modifier
    ''' <summary>
    ''' Not serialized; keeps its initial ")" unless code sets it directly.
    ''' </summary>
    Private _rightParenthesis As String = ")"

    Public Property rightParenthesis As String
        Get
            Return _rightParenthesis
        End Get
        Set(value As String)
            _rightParenthesis = value
        End Set
    End Property

#Disable Warning IDE0044 ' Add readonly modifier
    ''' <summary>
    ''' setDefault sets this True, while the XML fallback is False, so an element lacking the
    ''' attribute loads with it off.
    ''' </summary>
    Private _requirePassword As Boolean
#Enable Warning IDE0044 ' Add readonly modifier
    Public Property requirePassword As Boolean
        Get
            Return _requirePassword
        End Get
        Set(value As Boolean)
            _requirePassword = value
        End Set
    End Property

    ''' <summary>
    ''' Returns defaultMarginInTwips while the backing field is NaN, otherwise the stored value.
    ''' Assigning Double.NaN returns the property to following the default, which is how the loader
    ''' restores an unset margin.
    ''' </summary>
    Public Property margin As Double
        Get
            If Double.IsNaN(_margin) Then
                Return defaultMarginInTwips
            Else
                Return _margin
            End If
        End Get
        Set(value As Double)
            _margin = value
        End Set
    End Property

    ''' <summary>
    ''' Returns defaultIndentInTwips while the backing field is NaN, otherwise the stored value.
    ''' Assigning Double.NaN makes it follow the default again.
    ''' </summary>
    Public Property indent As Double
        Get
            If Double.IsNaN(_indent) Then
                Return defaultIndentInTwips
            Else
                Return _indent
            End If
        End Get
        Set(value As Double)
            _indent = value
        End Set
    End Property

    ''' <summary>
    ''' Held as a Double but saved through CInt as an integer, so 2.0 is saved as 2 and 2.5 is saved
    ''' as 2 under banker's rounding. On load, a missing attribute gives 0 rather than
    ''' DEFAULT_CURRENCY_DECIMALS.
    ''' </summary>
    Public Property defaultMonetaryDecimals As Double = DEFAULT_CURRENCY_DECIMALS

    ''' <summary>
    ''' Saved as a double and read back through the decimals helper, which falls back to 2 when the
    ''' attribute is missing.
    ''' </summary>
    Public Property defaultPercentDecimals As Double = DEFAULT_PERCENT_DECIMALS

#Disable Warning IDE0044 ' Add readonly modifier
    ''' <summary>
    ''' Saved by enum name. The load fallback is HAlignLeft, while setDefault uses HAlignRight, so
    ''' the two defaults differ.
    ''' </summary>
    Private _columnHeaderHorizontalAlignment As enumAlignment
#Enable Warning IDE0044 ' Add readonly modifier
    Public Property columnHeaderHorizontalAlignment As enumAlignment
        Get
            Return _columnHeaderHorizontalAlignment
        End Get
        Set(value As enumAlignment)
            _columnHeaderHorizontalAlignment = value
        End Set
    End Property

    ''' <summary>
    ''' The setter stores the width first and then raises financialsSettingsChanged, so handlers
    ''' read the new value. The XML loader bypasses this setter.
    ''' </summary>
    Public Property financialRangeGroupTabWidth As Integer
        Get
            Return _financialRangeGroupTabWidth
        End Get
        Set(value As Integer)
            _financialRangeGroupTabWidth = value
            RaiseEvent financialsSettingsChanged()
        End Set
    End Property

#Disable Warning IDE0044 ' Add readonly modifier
    ''' <summary>
    ''' setDefault sets this True, while the XML fallback is False.
    ''' </summary>
    Private _alphaNumericContractNumberSort As Boolean
#Enable Warning IDE0044 ' Add readonly modifier

    Public Property alphaNumericContractNumberSort As Boolean
        Get
            Return _alphaNumericContractNumberSort
        End Get
        Set(value As Boolean)
            _alphaNumericContractNumberSort = value
        End Set
    End Property

#Disable Warning IDE0044 ' Add readonly modifier
    ''' <summary>
    ''' False in setDefault and as the XML fallback.
    ''' </summary>
    Private _allowDuplicateContractNumbers As Boolean
#Enable Warning IDE0044 ' Add readonly modifier

    Public Property allowDuplicateContractNumbers As Boolean
        Get
            Return _allowDuplicateContractNumbers
        End Get
        Set(value As Boolean)
            _allowDuplicateContractNumbers = value
        End Set
    End Property

#Disable Warning IDE0044 ' Add readonly modifier
    ''' <summary>
    ''' Starts True and is not part of the entity XML, so loading or cloning never changes it.
    ''' </summary>
    Private _useContractNumber As Boolean = True
#Enable Warning IDE0044 ' Add readonly modifier
    Public Property useContractNumber As Boolean
        Get
            Return _useContractNumber
        End Get
        Set(value As Boolean)
            _useContractNumber = value
        End Set
    End Property
    ''' <summary>
    ''' The getter builds a fresh element each time it is read, so changing the returned element
    ''' does not change the entity. The setter reloads settings and lists from an element; the
    ''' constructor and clone both go through it.
    ''' </summary>
    Public Property xElement() As XElement
        Get
            ' The root is named entity in the application namespace. Dei values are attributes in
            ' the dei namespace, and application settings are attributes in applicationNamespace
            ' named after their properties with NameOf.
            Dim x As New XElement(applicationNamespace + "entity")

            ' XElement.SetAttributeValue removes or omits the attribute when the value is Nothing,
            ' so a dei item whose toObject returns Nothing leaves no attribute. The loader's
            ' helpers then receive Nothing for that attribute.
            x.SetAttributeValue(xbrlSpec.dei + deiProperty.EntityRegistrantName, EntityRegistrantName.toObject)
            x.SetAttributeValue(xbrlSpec.dei + deiProperty.EntityCentralIndexKey, EntityCentralIndexKey.toObject)
            x.SetAttributeValue(xbrlSpec.dei + deiProperty.EntityTaxIdentificationNumber, EntityTaxIdentificationNumber.toObject)
            x.SetAttributeValue(xbrlSpec.dei + deiProperty.EntityDataUniversalNumberingSystemNumber, EntityDataUniversalNumberingSystemNumber.toObject)
            x.SetAttributeValue(xbrlSpec.dei + deiProperty.EntityOtherIdentificationType, EntityOtherIdentificationType.toObject)
            x.SetAttributeValue(xbrlSpec.dei + deiProperty.EntityOtherIdentificationValue, EntityOtherIdentificationValue.toObject)
            x.SetAttributeValue(xbrlSpec.dei + deiProperty.EntityInformationFormerLegalOrRegisteredName, EntityInformationFormerLegalOrRegisteredName.toObject)
            x.SetAttributeValue(xbrlSpec.dei + deiProperty.EntityInformationDateToChangeFormerLegalOrRegisteredName, EntityInformationDateToChangeFormerLegalOrRegisteredName.toObject)
            x.SetAttributeValue(xbrlSpec.dei + deiProperty.EntityLegalForm, EntityLegalForm.toObject)
            x.SetAttributeValue(xbrlSpec.dei + deiProperty.EntityHomeCountryISOCode, EntityHomeCountryISOCode.toObject)
            x.SetAttributeValue(xbrlSpec.dei + deiProperty.ParentEntityLegalName, ParentEntityLegalName.toObject)
            x.SetAttributeValue(xbrlSpec.dei + deiProperty.EntityAccountingStandard, EntityAccountingStandard.toObject)
            x.SetAttributeValue(xbrlSpec.dei + deiProperty.EntityReportingCurrencyISOCode, EntityReportingCurrencyISOCode.toObject)
            x.SetAttributeValue(xbrlSpec.dei + deiProperty.EntityIncorporationStateCountryName, EntityIncorporationStateCountryName.toObject)
            x.SetAttributeValue(xbrlSpec.dei + deiProperty.EntityIncorporationDateOfIncorporation, EntityIncorporationDateOfIncorporation.toObject)
            x.SetAttributeValue(xbrlSpec.dei + deiProperty.ApproximateDateOfCommencementOfProposedSaleToThePublic, ApproximateDateOfCommencementOfProposedSaleToThePublic.toObject)
            x.SetAttributeValue(xbrlSpec.dei + deiProperty.EntityNumberOfEmployees, EntityNumberOfEmployees.toObject)
            x.SetAttributeValue(xbrlSpec.dei + deiProperty.CurrentFiscalYearEndDate, CurrentFiscalYearEndDate.toObject)
            x.SetAttributeValue(xbrlSpec.dei + deiProperty.FormerFiscalYearEndDate, FormerFiscalYearEndDate.toObject)
            x.SetAttributeValue(xbrlSpec.dei + deiProperty.EntityWellKnownSeasonedIssuer, EntityWellKnownSeasonedIssuer.toObject)
            x.SetAttributeValue(xbrlSpec.dei + deiProperty.EntityVoluntaryFilers, EntityVoluntaryFilers.toObject)
            x.SetAttributeValue(xbrlSpec.dei + deiProperty.EntityCurrentReportingStatus, EntityCurrentReportingStatus.toObject)
            ' The filer category goes through filerCategoryItemTypeToValue rather than toObject.
            ' The loader reverses it with filerCategoryItemTypeFromValue, so the two converters
            ' must stay matched.
            x.SetAttributeValue(xbrlSpec.dei + deiProperty.EntityFilerCategory, filerCategoryItemTypeToValue(EntityFilerCategory))
            x.SetAttributeValue(xbrlSpec.dei + deiProperty.EntityPublicFloat, EntityPublicFloat.toObject)
            x.SetAttributeValue(xbrlSpec.dei + deiProperty.LegalEntityIdentifier, LegalEntityIdentifier.toObject)

            ' Uses a namespace-aware helper; the loader reads it back with the matching XNamespace
            ' helper and the ENTITY_NAMESPACE fallback.
            xmlSetAttributeXNamespace(x, applicationNamespace + NameOf(xNamespace), xNamespace)

            xmlSetAttributeString(x, applicationNamespace + NameOf(defaultIndustryClassificationType), defaultIndustryClassificationType, "")
            x.SetAttributeValue(applicationNamespace + NameOf(stateEIN), stateEIN.toObject)
            x.SetAttributeValue(applicationNamespace + NameOf(socialSecurityNumber), socialSecurityNumber.toObject)
            x.SetAttributeValue(applicationNamespace + NameOf(entityNamespaceName), entityNamespaceName.toObject)
            ' The enum is written as its integer value, and the loader reads it back as an integer
            ' with fallback 0.
            xmlSetAttributeInteger(x, applicationNamespace + NameOf(defaultIdentifierScheme), defaultIdentifierScheme, 0)
            xmlSetAttributeBoolean(x, applicationNamespace + NameOf(useDisplayFontToPrint), useDisplayFontToPrint, False)
            xmlSetAttributeBoolean(x, applicationNamespace + NameOf(useCustomDisplayFont), useCustomDisplayFont, False)
            xmlSetAttributeBoolean(x, applicationNamespace + NameOf(useCustomPrintFont), useCustomPrintFont, False)
            xmlSetAttributeBoolean(x, applicationNamespace + NameOf(requirePassword), requirePassword, False)
            ' The raw NaN-capable fields are written here, not the indent and margin properties,
            ' so a value left at its default is saved as NaN.
            xmlSetAttributeDouble(x, applicationNamespace + NameOf(indent), _indent, Double.NaN)
            xmlSetAttributeDouble(x, applicationNamespace + NameOf(margin), _margin, Double.NaN)
            ' Written through CInt, so any fractional part is rounded before saving, as traced on
            ' the property.
            xmlSetAttributeInteger(x, applicationNamespace + NameOf(defaultMonetaryDecimals), CInt(defaultMonetaryDecimals), 0)
            xmlSetAttributeDouble(x, applicationNamespace + NameOf(defaultPercentDecimals), defaultPercentDecimals, Double.NaN)
            ' Written by enum name through ToString. The loader parses it with the alignment
            ' helper, falling back to HAlignLeft.
            xmlSetAttributeString(x, applicationNamespace + NameOf(columnHeaderHorizontalAlignment), columnHeaderHorizontalAlignment.ToString, "")
            xmlSetAttributeString(x, applicationNamespace + NameOf(uniqueIdentifierMethod), uniqueIdentifierMethod.ToString, "")
            xmlSetAttributeBoolean(x, applicationNamespace + NameOf(alphaNumericContractNumberSort), alphaNumericContractNumberSort, False)
            xmlSetAttributeBoolean(x, applicationNamespace + NameOf(allowDuplicateContractNumbers), allowDuplicateContractNumbers, False)
            xmlSetAttributeInteger(x, applicationNamespace + NameOf(financialRangeGroupTabWidth), financialRangeGroupTabWidth, 0)
            ' Fonts are nested as a child element only when present. The loader looks for a child
            ' with the fonts name.
            If fonts IsNot Nothing Then x.Add(fonts.xElement)

            ' Each list gets a wrapper element only when it has items. An empty list writes
            ' nothing, and the loader treats a missing wrapper the same as an empty one.
            If addresses.Count > 0 Then
                Dim xeAddresses As New XElement(applicationNamespace + NameOf(addresses))
                For Each address In addresses
                    xeAddresses.Add(address.xElement)
                Next
                x.Add(xeAddresses)
            End If

            If sics.Count > 0 Then
                Dim xeList As New XElement(applicationNamespace + NameOf(sics))
                For Each e In sics
                    xeList.Add(e.xElement)
                Next
                x.Add(xeList)
            End If

            If naicss.Count > 0 Then
                Dim xeList As New XElement(applicationNamespace + NameOf(naicss))
                For Each e In naicss
                    xeList.Add(e.xElement)
                Next
                x.Add(xeList)
            End If

            ' The flat contacts list is written with each contact's guid and parentGuid, so
            ' setContacts can rebuild the hierarchy from a saved element.
            If contacts.Count > 0 Then
                Dim xeList As New XElement(applicationNamespace + NameOf(contacts))
                For Each contact In contacts
                    xeList.Add(contact.xElement)
                Next
                x.Add(xeList)
            End If

            Return x
        End Get
        Set(value As XElement)

            ' A Nothing element only swaps every list, including phones, listings and locations,
            ' for a new empty instance. Scalar settings and dei values keep their current values.
            If IsNothing(value) Then
                clear()
            Else

                ' Each dei value is rebuilt from its attribute by a helper for its item type. A
                ' missing attribute is passed to the helper as Nothing.
                EntityRegistrantName = xmlGetAttributexbrliStringItemType(value.Attribute(xbrlSpec.dei + deiProperty.EntityRegistrantName))
                EntityCentralIndexKey = xmlGetAttributeXbrlCikNumber(value.Attribute(xbrlSpec.dei + deiProperty.EntityCentralIndexKey))
                ' The tax identification number is built directly from the attribute string, with
                ' "" when the attribute is missing, instead of through a typed helper like the
                ' neighbouring values.
                EntityTaxIdentificationNumber = New deiNineDigitItemType(xmlGetAttributeString(value.Attribute(xbrlSpec.dei + deiProperty.EntityTaxIdentificationNumber), ""))
                EntityDataUniversalNumberingSystemNumber = xmlGetAttributedeiNineDigitItemType(value.Attribute(xbrlSpec.dei + deiProperty.EntityDataUniversalNumberingSystemNumber))
                EntityOtherIdentificationType = xmlGetAttributexbrliStringItemType(value.Attribute(xbrlSpec.dei + deiProperty.EntityOtherIdentificationType))
                EntityOtherIdentificationValue = xmlGetAttributexbrliStringItemType(value.Attribute(xbrlSpec.dei + deiProperty.EntityOtherIdentificationValue))

                EntityInformationFormerLegalOrRegisteredName = xmlGetAttributexbrliStringItemType(value.Attribute(xbrlSpec.dei + deiProperty.EntityInformationFormerLegalOrRegisteredName))
                EntityInformationDateToChangeFormerLegalOrRegisteredName = xmlGetAttributexbrliDateItemType(value.Attribute(xbrlSpec.dei + deiProperty.EntityInformationDateToChangeFormerLegalOrRegisteredName))
                EntityLegalForm = xmlGetAttributexbrliStringItemType(value.Attribute(xbrlSpec.dei + deiProperty.EntityLegalForm))
                EntityHomeCountryISOCode = xmlGetAttributeXbrlCountryISOCode(value.Attribute(xbrlSpec.dei + deiProperty.EntityHomeCountryISOCode))
                ParentEntityLegalName = xmlGetAttributexbrliStringItemType(value.Attribute(xbrlSpec.dei + deiProperty.ParentEntityLegalName))
                EntityAccountingStandard = xmlGetAttributexbrliStringItemType(value.Attribute(xbrlSpec.dei + deiProperty.EntityAccountingStandard))
                EntityReportingCurrencyISOCode = xmlGetAttributeXbrlCountryCurrencyCode(value.Attribute(xbrlSpec.dei + deiProperty.EntityReportingCurrencyISOCode))
                EntityIncorporationStateCountryName = xmlGetAttributexbrliStringItemType(value.Attribute(xbrlSpec.dei + deiProperty.EntityIncorporationStateCountryName))
                EntityIncorporationDateOfIncorporation = xmlGetAttributexbrliDateItemType(value.Attribute(xbrlSpec.dei + deiProperty.EntityIncorporationDateOfIncorporation))
                ApproximateDateOfCommencementOfProposedSaleToThePublic = xmlGetAttributexbrliDateItemType(value.Attribute(xbrlSpec.dei + deiProperty.ApproximateDateOfCommencementOfProposedSaleToThePublic))
                EntityNumberOfEmployees = xmlGetAttributexbrliIntegerItemType(value.Attribute(xbrlSpec.dei + deiProperty.EntityNumberOfEmployees))
                CurrentFiscalYearEndDate = xmlGetAttributexbrliGMonthDayItemType(value.Attribute(xbrlSpec.dei + deiProperty.CurrentFiscalYearEndDate))
                FormerFiscalYearEndDate = xmlGetAttributexbrliGMonthDayItemType(value.Attribute(xbrlSpec.dei + deiProperty.FormerFiscalYearEndDate))
                EntityWellKnownSeasonedIssuer = xmlGetAttributeXbrlYesNoItemType(value.Attribute(xbrlSpec.dei + deiProperty.EntityWellKnownSeasonedIssuer))
                EntityVoluntaryFilers = xmlGetAttributeXbrlYesNoItemType(value.Attribute(xbrlSpec.dei + deiProperty.EntityVoluntaryFilers))
                EntityCurrentReportingStatus = xmlGetAttributeXbrlYesNoItemType(value.Attribute(xbrlSpec.dei + deiProperty.EntityCurrentReportingStatus))
                ' The filer category is read as a string, with "" when missing, and converted by
                ' filerCategoryItemTypeFromValue.
                EntityFilerCategory = filerCategoryItemTypeFromValue(xmlGetAttributeString(value.Attribute(xbrlSpec.dei + deiProperty.EntityFilerCategory), ""))
                EntityPublicFloat = xmlGetAttributexbrliDoubleItemType(value.Attribute(xbrlSpec.dei + deiProperty.EntityPublicFloat))
                LegalEntityIdentifier = xmlGetAttributedeiLegalEntityIdentifierItemType(value.Attribute(xbrlSpec.dei + deiProperty.LegalEntityIdentifier))

                ' Falls back to ENTITY_NAMESPACE when the attribute is missing.
                xNamespace = xmlGetAttributeXNamespace(value.Attribute(applicationNamespace + NameOf(xNamespace)), ENTITY_NAMESPACE)

                defaultIndustryClassificationType = xmlGetAttributeString(value.Attribute(applicationNamespace + NameOf(defaultIndustryClassificationType)), "")
                defaultPrimaryEntitySectorIndustryClassification = xmlGetAttributeString(value.Attribute(applicationNamespace + NameOf(defaultIndustryClassificationType)), "")
                ' Assigning these computed properties moves the primary flag inside sics and
                ' naicss and may add entries. They run before those lists are cleared and reloaded
                ' further down, so the reload replaces whatever they changed.
                defaultPrimaryEntityNorthAmericanIndustryClassification = xmlGetAttributeString(value.Attribute(applicationNamespace + NameOf(defaultPrimaryEntityNorthAmericanIndustryClassification)), "")
                stateEIN = xmlGetAttributeXbrlStateEINItemType(value.Attribute(applicationNamespace + NameOf(stateEIN)))
                socialSecurityNumber = xmlGetAttributeXbrlSocialSecurityNumberItemType(value.Attribute(applicationNamespace + NameOf(socialSecurityNumber)))
                entityNamespaceName = xmlGetAttributexbrliStringItemType(value.Attribute(applicationNamespace + NameOf(entityNamespaceName)))
                ' Read as an integer and stored into the enum-typed property; a missing attribute
                ' gives 0.
                defaultIdentifierScheme = xmlGetAttributeInteger(value.Attribute(applicationNamespace + NameOf(defaultIdentifierScheme)), 0)
                useDisplayFontToPrint = xmlGetAttributeBoolean(value.Attribute(applicationNamespace + NameOf(useDisplayFontToPrint)), False)
                useCustomDisplayFont = xmlGetAttributeBoolean(value.Attribute(applicationNamespace + NameOf(useCustomDisplayFont)), False)
                useCustomPrintFont = xmlGetAttributeBoolean(value.Attribute(applicationNamespace + NameOf(useCustomPrintFont)), False)
                requirePassword = xmlGetAttributeBoolean(value.Attribute(applicationNamespace + NameOf(requirePassword)), False)
                ' A missing attribute gives NaN, which puts indent back to following
                ' defaultIndentInTwips; the next line does the same for margin.
                indent = xmlGetAttributeDouble(value.Attribute(applicationNamespace + NameOf(indent)), Double.NaN)
                margin = xmlGetAttributeDouble(value.Attribute(applicationNamespace + NameOf(margin)), Double.NaN)
                ' The decimals fallbacks are 0 for monetary and 2 for percent values.
                defaultMonetaryDecimals = xmlGetAttributeDecimals(value.Attribute(applicationNamespace + NameOf(defaultMonetaryDecimals)), 0)
                defaultPercentDecimals = xmlGetAttributeDecimals(value.Attribute(applicationNamespace + NameOf(defaultPercentDecimals)), 2)
                ' A missing or unparsable value falls back to HAlignLeft.
                columnHeaderHorizontalAlignment = xmlGetAttributeAlignment(value.Attribute(applicationNamespace + NameOf(columnHeaderHorizontalAlignment)), enumAlignment.HAlignLeft)
                alphaNumericContractNumberSort = xmlGetAttributeBoolean(value.Attribute(applicationNamespace + NameOf(alphaNumericContractNumberSort)), False)
                allowDuplicateContractNumbers = xmlGetAttributeBoolean(value.Attribute(applicationNamespace + NameOf(allowDuplicateContractNumbers)), False)
                ' Assigned to the backing field, not the property, so loading does not raise
                ' financialsSettingsChanged.
                _financialRangeGroupTabWidth = xmlGetAttributeInteger(value.Attribute(applicationNamespace + NameOf(financialRangeGroupTabWidth)), 0)
                ' classFonts.get receives the fonts child element, or Nothing when there is none,
                ' together with True.
                fonts = classFonts.get(value.Element(applicationNamespace + NameOf(fonts)), True)

                ' Parsed by enum name, with uid as the fallback.
                uniqueIdentifierMethod = xmlGetAttributeEnum(value.Attribute(applicationNamespace + NameOf(uniqueIdentifierMethod)), enumUniqueIdentifierMethod.uid)

                ' Cleared in place so the same BindingList instance, and any binding on it, stays
                ' in use. Each address child becomes a classEntityAddress that keeps this entity
                ' as its owner.
                addresses.Clear()
                Dim xeAddresses = value.Element(applicationNamespace + NameOf(addresses))
                If xeAddresses IsNot Nothing Then
                    For Each xeAddress In xeAddresses.Elements(applicationNamespace + "address")
                        addresses.Add(New classEntityAddress(Me, xeAddress))
                    Next
                End If

                ' Cleared in place, then one entry is built per sic child. That constructor writes
                ' its fields directly, so loaded SIC entries are not marked changed.
                sics.Clear()
                Dim xeSectorIndustryClassifications = value.Element(applicationNamespace + NameOf(sics))
                If xeSectorIndustryClassifications IsNot Nothing Then
                    For Each xeSic In xeSectorIndustryClassifications.Elements(applicationNamespace + "sic")
                        sics.Add(New classEntitySectorIndustryClassification(xeSic))
                    Next
                End If

                ' Cleared in place, then one entry is built per naics child. The NAICS loader
                ' assigns through its properties, so loaded NAICS entries do carry the changed
                ' flag.
                naicss.Clear()
                Dim xeNaics = value.Element(applicationNamespace + NameOf(naicss))
                If xeNaics IsNot Nothing Then
                    For Each xeSic In xeNaics.Elements(applicationNamespace + "naics")
                        naicss.Add(New classEntityNorthAmericanIndustryClassification(xeSic))
                    Next
                End If

                ' Reloaded as a flat list in element order. No parent links or sorting happen
                ' here; that is setContacts' job.
                contacts.Clear()
                Dim xeEntityContacts = value.Element(applicationNamespace + NameOf(contacts))
                If xeEntityContacts IsNot Nothing Then
                    For Each xeEntityContactPerson In xeEntityContacts.Elements(applicationNamespace + "contact")
                        contacts.Add(New classEntityContactPersonnel(Me, xeEntityContactPerson))
                    Next
                End If

            End If
        End Set
    End Property

    ''' <summary>
    ''' Stores the owning instance and then loads everything from the element. setDefault is not
    ''' called, so anything the element lacks comes from the XML fallbacks. A Nothing element only
    ''' creates empty lists, and other settings keep their field initializers.
    ''' </summary>
    Public Sub New(instance As classInstance, xElement As XElement)
        Me.instance = instance
        Me.xElement = xElement
    End Sub

    ''' <summary>
    ''' Creates an entity that is not loaded from XML. It stores the instance and namespace, then
    ''' applies setDefault. The lists come from their field initializers, so phones, listings and
    ''' locations stay Nothing.
    ''' </summary>
    Public Sub New(instance As classInstance, xNamespace As XNamespace)
        Me.instance = instance
        Me.xNamespace = xNamespace
        setDefault()
    End Sub

    ''' <summary>
    ''' The only place that creates the phone, listing and location lists. Every list field is given
    ''' a new instance rather than emptied, so references handed out earlier keep the old contents.
    ''' </summary>
    Private Sub clear()

        addresses = New ComponentModel.BindingList(Of classEntityAddress)
        sics = New List(Of classEntitySectorIndustryClassification)
        naicss = New List(Of classEntityNorthAmericanIndustryClassification)
        phoneNumbers = New List(Of classEntityPhoneFaxNumber)
        listings = New List(Of classEntityListing)
        locations = New List(Of classEntityLocation)
        contacts = New List(Of classEntityContactPersonnel)

    End Sub

    ''' <summary>
    ''' Raised by the financialRangeGroupTabWidth setter after the new width is stored. It is not
    ''' raised when the width is loaded from XML.
    ''' </summary>
    Public Event financialsSettingsChanged()

    ''' <summary>
    ''' One contact person with identity fields, send settings and certificate fields. It links to
    ''' other contacts through guid and parentGuid. Instances compare by order, so lists of contacts
    ''' can be sorted with Sort.
    ''' </summary>
    Public Class classEntityContactPersonnel
        Implements IComparable(Of classEntityContactPersonnel)

        ''' <summary>
        ''' The owning entity. loadDefaults reads its contacts count to place a new contact last, so
        ''' it must be set before loadDefaults runs.
        ''' </summary>
        Private entity As classEntity

        ''' <summary>
        ''' Filled only by setContacts, and Nothing for contacts without children. It is not
        ''' serialized; the hierarchy is kept through each contact's parentGuid instead.
        ''' </summary>
        Public children As List(Of classEntityContactPersonnel)

#Disable Warning IDE0044 ' Add readonly modifier
        Private _ContactPersonnelName As String
#Enable Warning IDE0044 ' Add readonly modifier
        Public Property ContactPersonnelName As String
            Get
                Return _ContactPersonnelName
            End Get
            Set(value As String)
                _ContactPersonnelName = value
            End Set
        End Property

#Disable Warning IDE0044 ' Add readonly modifier
        Private _ContactPersonnelEmailAddress As String
#Enable Warning IDE0044 ' Add readonly modifier
        Public Property ContactPersonnelEmailAddress As String
            Get
                Return _ContactPersonnelEmailAddress
            End Get
            Set(value As String)
                _ContactPersonnelEmailAddress = value
            End Set
        End Property

#Disable Warning IDE0044 ' Add readonly modifier
        Private _ContactPersonnelUniformResourceLocatorURL As String
#Enable Warning IDE0044 ' Add readonly modifier
        Public Property ContactPersonnelUniformResourceLocatorURL As String
            Get
                Return _ContactPersonnelUniformResourceLocatorURL
            End Get
            Set(value As String)
                _ContactPersonnelUniformResourceLocatorURL = value
            End Set
        End Property

#Disable Warning IDE0044 ' Add readonly modifier
        ''' <summary>
        ''' Saved as the contact element's own text, and returned by ToString.
        ''' </summary>
        Private _id As String
#Enable Warning IDE0044 ' Add readonly modifier
        Public Property id As String
            Get
                Return _id
            End Get
            Set(value As String)
                _id = value
            End Set
        End Property

#Disable Warning IDE0044 ' Add readonly modifier
        ''' <summary>
        ''' Links contacts: a child's parentGuid holds its parent's guid. setContacts skips contacts
        ''' whose guid is empty when linking.
        ''' </summary>
        Private _guid As String
#Enable Warning IDE0044 ' Add readonly modifier
        Public Property guid As String
            Get
                Return _guid
            End Get
            Set(value As String)
                _guid = value
            End Set
        End Property

#Disable Warning IDE0044 ' Add readonly modifier
        ''' <summary>
        ''' Empty or Nothing means top level. setContacts clears it when no contact in the batch has
        ''' a matching guid.
        ''' </summary>
        Private _parentGuid As String
#Enable Warning IDE0044 ' Add readonly modifier
        Public Property parentGuid As String
            Get
                Return _parentGuid
            End Get
            Set(value As String)
                _parentGuid = value
            End Set
        End Property

#Disable Warning IDE0044 ' Add readonly modifier
        ''' <summary>
        ''' The sort key used by CompareTo. loadDefaults sets it to the owner's contact count so a
        ''' new contact sorts after the existing ones.
        ''' </summary>
        Private _order As Integer
#Enable Warning IDE0044 ' Add readonly modifier
        Public Property order As Integer
            Get
                Return _order
            End Get
            Set(value As Integer)
                _order = value
            End Set
        End Property

#Disable Warning IDE0044 ' Add readonly modifier
        Private _contactIdentifierSchemeType As enumIdentifierSchemeType
#Enable Warning IDE0044 ' Add readonly modifier
        Public Property contactIdentifierSchemeType As enumIdentifierSchemeType
            Get
                Return _contactIdentifierSchemeType
            End Get
            Set(value As enumIdentifierSchemeType)
                _contactIdentifierSchemeType = value
            End Set
        End Property

#Disable Warning IDE0044 ' Add readonly modifier
        Private _customIdentificationValue As String
#Enable Warning IDE0044 ' Add readonly modifier
        Public Property customIdentificationValue As String
            Get
                Return _customIdentificationValue
            End Get
            Set(value As String)
                _customIdentificationValue = value
            End Set
        End Property

#Disable Warning IDE0044 ' Add readonly modifier
        Private _sendUsingOptions As enumSendUsingOption
#Enable Warning IDE0044 ' Add readonly modifier
        Public Property sendUsingOptions As enumSendUsingOption
            Get
                Return _sendUsingOptions
            End Get
            Set(value As enumSendUsingOption)
                _sendUsingOptions = value
            End Set
        End Property

#Disable Warning IDE0044 ' Add readonly modifier
        Private _thumbprint As String = ""
#Enable Warning IDE0044 ' Add readonly modifier
        Public Property thumbprint As String
            Get
                Return _thumbprint
            End Get
            Set(value As String)
                _thumbprint = value
            End Set
        End Property

#Disable Warning IDE0044 ' Add readonly modifier
        ''' <summary>
        ''' Saved as a string through CStr and read back as an integer, with 0 as the fallback.
        ''' </summary>
        Private _keySize As Integer = 0
#Enable Warning IDE0044 ' Add readonly modifier
        Public Property keySize As Integer
            Get
                Return _keySize
            End Get
            Set(value As Integer)
                _keySize = value
            End Set
        End Property

#Disable Warning IDE0044 ' Add readonly modifier
        Private _serverName As String = ""
#Enable Warning IDE0044 ' Add readonly modifier
        Public Property serverName As String
            Get
                Return _serverName
            End Get
            Set(value As String)
                _serverName = value
            End Set
        End Property

#Disable Warning IDE0044 ' Add readonly modifier
        Private _serverPort As Integer = 433
#Enable Warning IDE0044 ' Add readonly modifier
        ''' <summary>
        ''' Saved as a string through CStr and read back as an integer. The load fallback is 0, not
        ''' the field's initial value.
        ''' </summary>
        Public Property serverPort As Integer
            Get
                Return _serverPort
            End Get
            Set(value As Integer)
                _serverPort = value
            End Set
        End Property

#Disable Warning IDE0044 ' Add readonly modifier
        Private _certificateSerialNumber As String = ""
#Enable Warning IDE0044 ' Add readonly modifier
        Public Property certificateSerialNumber As String
            Get
                Return _certificateSerialNumber
            End Get
            Set(value As String)
                _certificateSerialNumber = value
            End Set
        End Property

#Disable Warning IDE0044 ' Add readonly modifier
        ''' <summary>
        ''' A bit set of enumSendMethod values. The four sendMethod Boolean properties below each
        ''' read and toggle one bit of it. It is saved as an integer.
        ''' </summary>
        Private _sendMethods As enumSendMethod
#Enable Warning IDE0044 ' Add readonly modifier
        Public Property sendMethods As enumSendMethod
            Get
                Return _sendMethods
            End Get
            Set(value As enumSendMethod)
                _sendMethods = value
            End Set
        End Property

        ''' <summary>
        ''' True when the direct bit is set, whatever the other bits are. The setter changes only
        ''' that bit, through setSendMethod.
        ''' </summary>
        Public Property sendMethodDirect As Boolean
            Get
                Return (_sendMethods And enumSendMethod.direct) <> 0
            End Get
            Set(value As Boolean)
                setSendMethod(enumSendMethod.direct, value)
            End Set
        End Property

        ''' <summary>
        ''' True when the email bit is set. The setter changes only that bit.
        ''' </summary>
        Public Property sendMethodEmail As Boolean
            Get
                Return (_sendMethods And enumSendMethod.email) <> 0
            End Get
            Set(value As Boolean)
                setSendMethod(enumSendMethod.email, value)
            End Set
        End Property

        ''' <summary>
        ''' True when the localFile bit is set. loadDefaults starts new contacts with only this bit
        ''' on.
        ''' </summary>
        Public Property sendMethodLocalFile As Boolean
            Get
                Return (_sendMethods And enumSendMethod.localFile) <> 0
            End Get
            Set(value As Boolean)
                setSendMethod(enumSendMethod.localFile, value)
            End Set
        End Property

        ''' <summary>
        ''' True when the other bit is set. The setter changes only that bit.
        ''' </summary>
        Public Property sendMethodOther As Boolean
            Get
                Return (_sendMethods And enumSendMethod.other) <> 0
            End Get
            Set(value As Boolean)
                setSendMethod(enumSendMethod.other, value)
            End Set
        End Property

#Disable Warning IDE0044 ' Add readonly modifier
        Private _xmlIcon As String
#Enable Warning IDE0044 ' Add readonly modifier
        ''' <summary>
        ''' Holds the icon as an XML string. It is saved as a child element and turned into an image
        ''' on demand by icon.
        ''' </summary>
        Public Property xmlIcon As String
            Get
                Return _xmlIcon
            End Get
            Set(value As String)
                _xmlIcon = value
            End Set
        End Property

        ''' <summary>
        ''' Builds a new image on every read. It parses xmlIcon as XML and renders it at
        ''' defaultLargeImageSizeInTwips. Any failure, including a Nothing, empty or malformed
        ''' xmlIcon, falls back to the built-in svgPicture resource at the same size.
        ''' </summary>
        Public ReadOnly Property icon As Image
            Get

                Dim rGraphics As New classVectorGraphics
                Try
                    Dim x As New XmlDocument
                    ' XmlDocument.LoadXml throws on an empty or malformed string, and that
                    ' exception is what routes control to the fallback image.
                    x.LoadXml(xmlIcon)
                    Return rGraphics.getResourceImage(x, defaultLargeImageSizeInTwips)
                Catch ex As Exception
                    Return rGraphics.getResourceImage(My.Resources.svgPicture, defaultLargeImageSizeInTwips)
                End Try

            End Get
        End Property

#Disable Warning IDE0044 ' Add readonly modifier
        Private _contactPersonType As enumDeiContactPersonType
#Enable Warning IDE0044 ' Add readonly modifier
        Public Property contactPersonType As enumDeiContactPersonType
            Get
                Return _contactPersonType
            End Get
            Set(value As enumDeiContactPersonType)
                _contactPersonType = value
            End Set
        End Property

#Disable Warning IDE0044 ' Add readonly modifier
        Private _certificateInfo As classCertificateInfo
#Enable Warning IDE0044 ' Add readonly modifier
        ''' <summary>
        ''' Not serialized by xElement, so it is lost on a save and reload or a clone.
        ''' </summary>
        Public Property certificateInfo As classCertificateInfo
            Get
                Return _certificateInfo
            End Get
            Set(value As classCertificateInfo)
                _certificateInfo = value
            End Set
        End Property

        ''' <summary>
        ''' The getter writes the name, email and URL as dei child elements and the settings as
        ''' attributes, plus an xmlIcon child. The setter reads the same layout back; it is used by
        ''' the element constructor.
        ''' </summary>
        Public Property xElement() As XElement
            Get

                ' The id is stored as the element's own text, with the other values added as child
                ' elements and attributes. The element name is the one setContacts and the entity
                ' loader read.
                Dim x As New XElement(applicationNamespace + "contact", id)

                ' The three personnel values become child elements in the dei namespace, one
                ' element per value, in name, email, URL order.
                x.Add(
                          New XElement(xbrlSpec.dei + deiProperty.ContactPersonnelName, ContactPersonnelName),
                          New XElement(xbrlSpec.dei + deiProperty.ContactPersonnelEmailAddress, ContactPersonnelEmailAddress),
                          New XElement(xbrlSpec.dei + deiProperty.ContactPersonnelUniformResourceLocatorURL, ContactPersonnelUniformResourceLocatorURL)
                      )

                ' guid and parentGuid are written as attributes so setContacts can rebuild the
                ' hierarchy after a reload.
                xmlSetAttributeString(x, applicationNamespace + NameOf(guid), guid, "")
                xmlSetAttributeString(x, applicationNamespace + NameOf(parentGuid), parentGuid, "")
                xmlSetAttributeInteger(x, applicationNamespace + NameOf(order), order, 0)
                ' The contact person type goes in the dei namespace as an integer, while the other
                ' settings use the application namespace.
                xmlSetAttributeInteger(x, xbrlSpec.dei + deiProperty.ContactPersonType, contactPersonType, 0)

                xmlSetAttributeInteger(x, applicationNamespace + NameOf(contactIdentifierSchemeType), contactIdentifierSchemeType, 0)
                xmlSetAttributeString(x, applicationNamespace + NameOf(customIdentificationValue), customIdentificationValue, "")
                xmlSetAttributeInteger(x, applicationNamespace + NameOf(sendMethods), sendMethods, 0)
                xmlSetAttributeInteger(x, applicationNamespace + NameOf(sendUsingOptions), sendUsingOptions, 0)
                xmlSetAttributeString(x, applicationNamespace + NameOf(thumbprint), thumbprint, "")
                ' Converted with CStr, so 2048 is written as "2048". The setter parses it back
                ' with the integer helper.
                xmlSetAttributeString(x, applicationNamespace + NameOf(keySize), CStr(keySize), "")
                xmlSetAttributeString(x, applicationNamespace + NameOf(serverName), serverName, "")
                xmlSetAttributeString(x, applicationNamespace + NameOf(serverPort), CStr(serverPort), "")
                xmlSetAttributeString(x, applicationNamespace + NameOf(certificateSerialNumber), certificateSerialNumber, "")
                ' The icon element is always added, even when xmlIcon is Nothing or empty. On
                ' load, its presence decides whether xmlIcon is overwritten.
                Dim xeIcon = New XElement(applicationNamespace + NameOf(xmlIcon), xmlIcon)
                x.Add(xeIcon)
                Return x

            End Get
            Set(value As XElement)

                ' Only the element's own text is the id; the child elements hold the other values.
                id = String.Concat(value.Nodes.OfType(Of XText).Select(Function(text) text.Value))
                ' A missing guid or parentGuid loads as "", which setContacts treats as no guid
                ' and top level respectively.
                guid = xmlGetAttributeString(value.Attribute(applicationNamespace + NameOf(guid)), "")
                parentGuid = xmlGetAttributeString(value.Attribute(applicationNamespace + NameOf(parentGuid)), "")
                ContactPersonnelName = xmlGetXElementValue(value.Element(xbrlSpec.dei + deiProperty.ContactPersonnelName), "")
                ContactPersonnelEmailAddress = xmlGetXElementValue(value.Element(xbrlSpec.dei + deiProperty.ContactPersonnelEmailAddress), "")
                ContactPersonnelUniformResourceLocatorURL = xmlGetXElementValue(value.Element(xbrlSpec.dei + deiProperty.ContactPersonnelUniformResourceLocatorURL), "")
                ' Read as an integer with fallback 0 and stored into the enum-typed property,
                ' mirroring how it was written.
                contactPersonType = xmlGetAttributeInteger(value.Attribute(xbrlSpec.dei + deiProperty.ContactPersonType), 0)
                order = xmlGetAttributeInteger(value.Attribute(applicationNamespace + NameOf(order)), 0)
                xmlGetAttributeString(value.Attribute(xbrlSpec.dei + deiProperty.EntityIdentifierSchemeType), "")
                contactIdentifierSchemeType = xmlGetAttributeInteger(value.Attribute(applicationNamespace + NameOf(contactIdentifierSchemeType)), 0)
                customIdentificationValue = xmlGetAttributeString(value.Attribute(applicationNamespace + NameOf(customIdentificationValue)), "")
                ' The send-method bit set comes back as a plain integer, so any combination of
                ' bits saved earlier is restored unchanged.
                sendMethods = xmlGetAttributeInteger(value.Attribute(applicationNamespace + NameOf(sendMethods)), 0)
                sendUsingOptions = xmlGetAttributeInteger(value.Attribute(applicationNamespace + NameOf(sendUsingOptions)), 0)
                thumbprint = xmlGetAttributeString(value.Attribute(applicationNamespace + NameOf(thumbprint)), "")
                keySize = xmlGetAttributeInteger(value.Attribute(applicationNamespace + NameOf(keySize)), 0)
                serverName = xmlGetAttributeString(value.Attribute(applicationNamespace + NameOf(serverName)), "")
                serverPort = xmlGetAttributeInteger(value.Attribute(applicationNamespace + NameOf(serverPort)), 0)
                certificateSerialNumber = xmlGetAttributeString(value.Attribute(applicationNamespace + NameOf(certificateSerialNumber)), "")

                ' Only a present xmlIcon child overwrites the icon. Without one, the contact keeps
                ' its previous xmlIcon, which is Nothing for a contact built from XML.
                Dim xeIcon = value.Element(applicationNamespace + NameOf(xmlIcon))
                If xeIcon IsNot Nothing Then xmlIcon = xeIcon.Value

            End Set
        End Property


        ''' <summary>
        ''' With Nothing, it fills defaults through loadDefaults, which needs newEntity to be set.
        ''' Otherwise it loads everything from the element. In both cases the entity reference is
        ''' stored first.
        ''' </summary>
        Public Sub New(newEntity As classEntity, newXElement As XElement)
            entity = newEntity
            If newXElement Is Nothing Then
                loadDefaults()
            Else
                xElement = newXElement
            End If
        End Sub

        ''' <summary>
        ''' Builds a contact from its personnel values and a fresh guid. order, the send settings
        ''' and the icon keep their field defaults, so order is 0.
        ''' </summary>
        Public Sub New(newEntity As classEntity, newContactPersonnelName As String, newContactPersonnelEmailAddress As String, newContactPersonnelUniformResourceLocatorURL As String, newContactPersonType As enumDeiContactPersonType)
            entity = newEntity
            ContactPersonnelName = newContactPersonnelName
            ContactPersonnelEmailAddress = newContactPersonnelEmailAddress
            ContactPersonnelUniformResourceLocatorURL = newContactPersonnelUniformResourceLocatorURL
            contactPersonType = newContactPersonType
            ' A new random guid makes the contact linkable as a parent straight away.
            guid = System.Guid.NewGuid.ToString
        End Sub

        ''' <summary>
        ''' Gives a new contact the placeholder id "New Contact", empty personnel values,
        ''' business-contact type, local-file sending and both send-using options. guid is not set,
        ''' so setContacts does not link such a contact.
        ''' </summary>
        Private Sub loadDefaults()
            id = "New Contact"
            ContactPersonnelName = ""
            ContactPersonnelEmailAddress = ""
            ContactPersonnelUniformResourceLocatorURL = ""
            contactPersonType = enumDeiContactPersonType.BusinessContactMember
            ' Uses the owner's current contact count, so with 3 existing contacts the new one gets
            ' order 3 and sorts last, provided the existing orders are below 3.
            order = entity.contacts.Count
            contactIdentifierSchemeType = enumIdentifierSchemeType.other
            customIdentificationValue = ""
            sendMethods = enumSendMethod.localFile
            ' Both option flags are combined into one value, so both are on at the start.
            sendUsingOptions = enumSendUsingOption.skypeForBusiness Or enumSendUsingOption.microsoftOutlook
            thumbprint = ""
        End Sub

        ''' <summary>
        ''' Compares only order, so two contacts with the same order compare as equal regardless of
        ''' name or guid.
        ''' </summary>
        Public Function CompareTo(other As classEntityContactPersonnel) As Integer Implements IComparable(Of classEntityContactPersonnel).CompareTo
            Return order.CompareTo(other.order)
        End Function

        ''' <summary>
        ''' Sets a bit with Or or clears it with And Not, leaving the other bits alone. Example:
        ''' with sendMethods = localFile, passing email and True gives localFile Or email, and then
        ''' passing localFile and False leaves only email.
        ''' </summary>
        Private Sub setSendMethod(method As enumSendMethod, value As Boolean)
            If value = True Then
                sendMethods = sendMethods Or method
            Else
                sendMethods = sendMethods And Not method
            End If
        End Sub

        ''' <summary>
        ''' Returns id, so any control or string conversion that shows the contact as text shows its
        ''' id.
        ''' </summary>
        Public Overrides Function ToString() As String

            Return id
        End Function

    End Class

    ''' <summary>
    ''' One SIC entry: a name plus a Yes/No primary flag. Changing either through its property adds
    ''' the changed bit to recordState.
    ''' </summary>
    Public Class classEntitySectorIndustryClassification

#Disable Warning IDE0044 ' Add readonly modifier
        Private myEntitySectorIndustryClassificationPrimary As xbrlYesNoItemType
#Enable Warning IDE0044 ' Add readonly modifier
        Public Property EntitySectorIndustryClassificationPrimary As xbrlYesNoItemType
            Get
                Return myEntitySectorIndustryClassificationPrimary
            End Get
            Set(value As xbrlYesNoItemType)
                ' Ors in the changed bit, so bits already set in recordState are kept.
                myEntitySectorIndustryClassificationPrimary = value
                recordState = recordState Or enumRecordState.changed
            End Set
        End Property

#Disable Warning IDE0044 ' Add readonly modifier
        Private myName As String
#Enable Warning IDE0044 ' Add readonly modifier
        Public Property name As String
            Get
                Return myName
            End Get
            Set(value As String)
                myName = value
                recordState = recordState Or enumRecordState.changed
            End Set
        End Property

        ''' <summary>
        ''' Accumulates changes through the property setters. setPrimarySic assigns it outright, and
        ''' loading from XML leaves it untouched.
        ''' </summary>
        Public recordState As enumRecordState
        ''' <summary>
        ''' Saved as a sic element with the primary flag in the dei namespace and the name in the
        ''' application namespace. The setter reads the same two attributes back.
        ''' </summary>
        Public Property xElement() As XElement
            Get

                Dim x As New XElement(applicationNamespace + "sic")

                x.SetAttributeValue(xbrlSpec.dei + deiProperty.EntitySectorIndustryClassificationPrimary, EntitySectorIndustryClassificationPrimary.toObject)
                x.SetAttributeValue(applicationNamespace + NameOf(name), xmlSetAttributeString(name, True))
                Return x

            End Get
            Set(value As XElement)

                ' Writes the backing fields directly, so building an entry from XML does not set
                ' the changed bit.
                myEntitySectorIndustryClassificationPrimary = xmlGetAttributeXbrlYesNoItemType(value.Attribute(xbrlSpec.dei + deiProperty.EntitySectorIndustryClassificationPrimary))
                myName = xmlGetAttributeString(value.Attribute(applicationNamespace + NameOf(name)), "")

            End Set
        End Property


        ''' <summary>
        ''' Loads from the element, leaving recordState at its default because the setter bypasses
        ''' the properties.
        ''' </summary>
        Public Sub New(neXElement As XElement)

            xElement = neXElement
        End Sub

        ''' <summary>
        ''' Uses the properties, so an entry built from values starts with the changed bit set.
        ''' </summary>
        Public Sub New(newName As String, newEntitySectorIndustryClassificationPrimary As xbrlYesNoItemType)
            name = newName
            EntitySectorIndustryClassificationPrimary = newEntitySectorIndustryClassificationPrimary
        End Sub

        ''' <summary>
        ''' Wraps the Boolean in a new Yes/No item, and goes through the properties, so the changed
        ''' bit is set.
        ''' </summary>
        Public Sub New(newName As String, primary As Boolean)
            name = newName
            EntitySectorIndustryClassificationPrimary = New XBRLDataTypes.xbrlYesNoItemType(primary)
        End Sub

    End Class

    ''' <summary>
    ''' The NAICS counterpart of the SIC entry: a name plus a Yes/No primary flag. Property changes
    ''' add the changed bit to recordState.
    ''' </summary>
    Public Class classEntityNorthAmericanIndustryClassification

#Disable Warning IDE0044 ' Add readonly modifier
        Private myEntityNorthAmericanIndustryClassificationPrimary As xbrlYesNoItemType
#Enable Warning IDE0044 ' Add readonly modifier
        Public Property EntityNorthAmericanIndustryClassificationPrimary As xbrlYesNoItemType
            Get
                Return myEntityNorthAmericanIndustryClassificationPrimary
            End Get
            Set(value As xbrlYesNoItemType)
                myEntityNorthAmericanIndustryClassificationPrimary = value
                recordState = recordState Or enumRecordState.changed
            End Set
        End Property

#Disable Warning IDE0044 ' Add readonly modifier
        Private myName As String
#Enable Warning IDE0044 ' Add readonly modifier
        Public Property name As String
            Get
                Return myName
            End Get
            Set(value As String)
                myName = value
                recordState = recordState Or enumRecordState.changed
            End Set
        End Property

        Public recordState As enumRecordState

        ''' <summary>
        ''' Saved as a naics element with the same attribute layout as a SIC entry, using the NAICS
        ''' primary name in the dei namespace.
        ''' </summary>
        Public Property xElement() As XElement
            Get

                Dim x As New XElement(applicationNamespace + "naics")

                x.SetAttributeValue(xbrlSpec.dei + deiProperty.EntityNorthAmericanIndustryClassificationPrimary, EntityNorthAmericanIndustryClassificationPrimary.toObject)
                x.SetAttributeValue(applicationNamespace + NameOf(name), xmlSetAttributeString(name, True))
                Return x

            End Get
            Set(value As XElement)

                ' Unlike the SIC loader, this assigns through the properties, so an entry loaded
                ' from XML has the changed bit set.
                EntityNorthAmericanIndustryClassificationPrimary = xmlGetAttributeXbrlYesNoItemType(value.Attribute(xbrlSpec.dei + deiProperty.EntityNorthAmericanIndustryClassificationPrimary))
                name = xmlGetAttributeString(value.Attribute(applicationNamespace + NameOf(name)), "")

            End Set
        End Property


        ''' <summary>
        ''' Loads from the element. Because the setter uses the properties, the new entry starts
        ''' with the changed bit set.
        ''' </summary>
        Public Sub New(neXElement As XElement)

            xElement = neXElement
        End Sub

        ''' <summary>
        ''' Uses the properties, so the changed bit is set. The parameter name mentions sector
        ''' classification but the value becomes the NAICS primary flag.
        ''' </summary>
        Public Sub New(newName As String, newEntitySectorIndustryClassificationPrimary As xbrlYesNoItemType)
            name = newName
            EntityNorthAmericanIndustryClassificationPrimary = newEntitySectorIndustryClassificationPrimary
        End Sub

        Public Sub New(newName As String, primary As Boolean)
            name = newName
            EntityNorthAmericanIndustryClassificationPrimary = New XBRLDataTypes.xbrlYesNoItemType(primary)
        End Sub

    End Class

    ''' <summary>
    ''' One entity address with text fields, a bit-set address type and an order. It keeps its owner
    ''' so setDefaults can pick a unique description and the next order from the owner's address
    ''' list.
    ''' </summary>
    Public Class classEntityAddress

        ''' <summary>
        ''' Nothing when built with the parameterless constructor. setDefaults dereferences it, so
        ''' it only works on addresses created with an entity.
        ''' </summary>
        Private entity As classEntity

#Disable Warning IDE0044 ' Add readonly modifier
        ''' <summary>
        ''' setDefaults fills this with the first free "Address #n" label among the owner's
        ''' addresses.
        ''' </summary>
        Private _EntityAddressAddressDescription As String

        Public Property EntityAddressAddressDescription As String
            Get
                Return _EntityAddressAddressDescription
            End Get
            Set(value As String)
                _EntityAddressAddressDescription = value
            End Set
        End Property

#Disable Warning IDE0044 ' Add readonly modifier
        Private _EntityAddressAddressLine1 As String
#Enable Warning IDE0044 ' Add readonly modifier
        Public Property EntityAddressAddressLine1 As String
            Get
                Return _EntityAddressAddressLine1
            End Get
            Set(value As String)
                _EntityAddressAddressLine1 = value
            End Set
        End Property

#Disable Warning IDE0044 ' Add readonly modifier
        Private _EntityAddressAddressLine2 As String
#Enable Warning IDE0044 ' Add readonly modifier
        Public Property EntityAddressAddressLine2 As String
            Get
                Return _EntityAddressAddressLine2
            End Get
            Set(value As String)
                _EntityAddressAddressLine2 = value
            End Set
        End Property

#Disable Warning IDE0044 ' Add readonly modifier
        Private _EntityAddressAddressLine3 As String
#Enable Warning IDE0044 ' Add readonly modifier
        Public Property EntityAddressAddressLine3 As String
            Get
                Return _EntityAddressAddressLine3
            End Get
            Set(value As String)
                _EntityAddressAddressLine3 = value
            End Set
        End Property

#Disable Warning IDE0044 ' Add readonly modifier
        Private _EntityAddressCityOrTown As String
#Enable Warning IDE0044 ' Add readonly modifier
        Public Property EntityAddressCityOrTown As String
            Get
                Return _EntityAddressCityOrTown
            End Get
            Set(value As String)
                _EntityAddressCityOrTown = value
            End Set
        End Property

#Disable Warning IDE0044 ' Add readonly modifier
        Private _EntityAddressStateOrProvince As String
#Enable Warning IDE0044 ' Add readonly modifier
        Public Property EntityAddressStateOrProvince As String
            Get
                Return _EntityAddressStateOrProvince
            End Get
            Set(value As String)
                _EntityAddressStateOrProvince = value
            End Set
        End Property

#Disable Warning IDE0044 ' Add readonly modifier
        Private _EntityAddressRegion As String
#Enable Warning IDE0044 ' Add readonly modifier
        Public Property EntityAddressRegion As String
            Get
                Return _EntityAddressRegion
            End Get
            Set(value As String)
                _EntityAddressRegion = value
            End Set
        End Property

#Disable Warning IDE0044 ' Add readonly modifier
        Private _EntityAddressCountry As String
#Enable Warning IDE0044 ' Add readonly modifier
        Public Property EntityAddressCountry As String
            Get
                Return _EntityAddressCountry
            End Get
            Set(value As String)
                _EntityAddressCountry = value
            End Set
        End Property

#Disable Warning IDE0044 ' Add readonly modifier
        Private _EntityAddressPostalZipCode As String
#Enable Warning IDE0044 ' Add readonly modifier
        Public Property EntityAddressPostalZipCode As String
            Get
                Return _EntityAddressPostalZipCode
            End Get
            Set(value As String)
                _EntityAddressPostalZipCode = value
            End Set
        End Property

#Disable Warning IDE0044 ' Add readonly modifier
        ''' <summary>
        ''' A bit set of enumAddressType values. The Boolean member properties below each read or
        ''' toggle one bit of it, so one address can be several kinds at once.
        ''' </summary>
        Private _addressType As enumAddressType
#Enable Warning IDE0044 ' Add readonly modifier
        Public Property addressType As enumAddressType
            Get
                Return _addressType
            End Get
            Set(value As enumAddressType)
                _addressType = value
            End Set
        End Property

#Disable Warning IDE0044 ' Add readonly modifier
        Private _order As Integer
#Enable Warning IDE0044 ' Add readonly modifier
        Public Property order As Integer
            Get
                Return _order
            End Get
            Set(value As Integer)
                _order = value
            End Set
        End Property

#Disable Warning IDE0044 ' Add readonly modifier
        Private _recordState As enumRecordState
#Enable Warning IDE0044 ' Add readonly modifier
        Public Property recordState As enumRecordState
            Get
                Return _recordState
            End Get
            Set(value As enumRecordState)
                _recordState = value
            End Set
        End Property

        ''' <summary>
        ''' Reads or toggles only the mailing bit. Example: with addressType = MailingAddressMember,
        ''' setting PrincipalAddressMember True gives both bits, and then setting this False leaves
        ''' only principal.
        ''' </summary>
        Public Property MailingAddressMember As Boolean
            Get
                Return (addressType And enumAddressType.MailingAddressMember) <> 0
            End Get
            Set(value As Boolean)
                If value = True Then
                    addressType = addressType Or enumAddressType.MailingAddressMember
                Else
                    addressType = addressType And Not enumAddressType.MailingAddressMember
                End If
            End Set
        End Property

        ''' <summary>
        ''' Reads or toggles only the principal bit.
        ''' </summary>
        Public Property PrincipalAddressMember As Boolean
            Get
                Return (addressType And enumAddressType.PrincipalAddressMember) <> 0
            End Get
            Set(value As Boolean)
                If value = True Then
                    addressType = addressType Or enumAddressType.PrincipalAddressMember
                Else
                    addressType = addressType And Not enumAddressType.PrincipalAddressMember
                End If
            End Set
        End Property

        ''' <summary>
        ''' Reads or toggles only the other-address bit.
        ''' </summary>
        Public Property OtherAddressMember As Boolean
            Get
                Return (addressType And enumAddressType.OtherAddressMember) <> 0
            End Get
            Set(value As Boolean)
                If value = True Then
                    addressType = addressType Or enumAddressType.OtherAddressMember
                Else
                    addressType = addressType And Not enumAddressType.OtherAddressMember
                End If
            End Set
        End Property

        ''' <summary>
        ''' Reads or toggles only the legal bit.
        ''' </summary>
        Public Property LegalAddressMember As Boolean
            Get
                Return (addressType And enumAddressType.LegalAddressMember) <> 0
            End Get
            Set(value As Boolean)
                If value = True Then
                    addressType = addressType Or enumAddressType.LegalAddressMember
                Else
                    addressType = addressType And Not enumAddressType.LegalAddressMember
                End If
            End Set
        End Property

        ''' <summary>
        ''' Reads or toggles only the accounting bit.
        ''' </summary>
        Public Property AccountingAddressMember As Boolean
            Get
                Return (addressType And enumAddressType.AccountingAddressMember) <> 0
            End Get
            Set(value As Boolean)
                If value = True Then
                    addressType = addressType Or enumAddressType.AccountingAddressMember
                Else
                    addressType = addressType And Not enumAddressType.AccountingAddressMember
                End If
            End Set
        End Property

        ''' <summary>
        ''' Reads or toggles only the contact bit.
        ''' </summary>
        Public Property ContactAddressMember As Boolean
            Get
                Return (addressType And enumAddressType.ContactAddressMember) <> 0
            End Get
            Set(value As Boolean)
                If value = True Then
                    addressType = addressType Or enumAddressType.ContactAddressMember
                Else
                    addressType = addressType And Not enumAddressType.ContactAddressMember
                End If
            End Set
        End Property


        ''' <summary>
        ''' The text fields are dei attributes, and the type and order are application attributes.
        ''' The getter writes one address element and the setter reads the same attributes back.
        ''' </summary>
        Public Property xElement() As XElement
            Get
                Dim x As New XElement(applicationNamespace + "address")

                xmlSetAttributeString(x, xbrlSpec.dei + deiProperty.EntityAddressAddressDescription, EntityAddressAddressDescription, "")

                xmlSetAttributeString(x, xbrlSpec.dei + deiProperty.EntityAddressAddressLine1, EntityAddressAddressLine1, "")
                xmlSetAttributeString(x, xbrlSpec.dei + deiProperty.EntityAddressAddressLine2, EntityAddressAddressLine2, "")
                xmlSetAttributeString(x, xbrlSpec.dei + deiProperty.EntityAddressAddressLine3, EntityAddressAddressLine3, "")
                xmlSetAttributeString(x, xbrlSpec.dei + deiProperty.EntityAddressCityOrTown, EntityAddressCityOrTown, "")
                xmlSetAttributeString(x, xbrlSpec.dei + deiProperty.EntityAddressStateOrProvince, EntityAddressStateOrProvince, "")
                xmlSetAttributeString(x, xbrlSpec.dei + deiProperty.EntityAddressRegion, EntityAddressRegion, "")
                xmlSetAttributeString(x, xbrlSpec.dei + deiProperty.EntityAddressCountry, EntityAddressCountry, "")
                xmlSetAttributeString(x, xbrlSpec.dei + deiProperty.EntityAddressPostalZipCode, EntityAddressPostalZipCode, "")
                ' The whole bit set is written as one integer, so every combined address kind
                ' survives a reload.
                xmlSetAttributeInteger(x, applicationNamespace + NameOf(addressType), addressType, 0)
                xmlSetAttributeInteger(x, applicationNamespace + NameOf(order), order, 0)

                Return x
            End Get
            Set(value As XElement)
                ' A Nothing element leaves every field as it was instead of clearing it.
                If value Is Nothing Then Exit Property

                EntityAddressAddressDescription = xmlGetAttributeString(value.Attribute(xbrlSpec.dei + deiProperty.EntityAddressAddressDescription), "")
                EntityAddressAddressLine1 = xmlGetAttributeString(value.Attribute(xbrlSpec.dei + deiProperty.EntityAddressAddressLine1), "")
                EntityAddressAddressLine2 = xmlGetAttributeString(value.Attribute(xbrlSpec.dei + deiProperty.EntityAddressAddressLine2), "")
                EntityAddressAddressLine3 = xmlGetAttributeString(value.Attribute(xbrlSpec.dei + deiProperty.EntityAddressAddressLine3), "")
                EntityAddressCityOrTown = xmlGetAttributeString(value.Attribute(xbrlSpec.dei + deiProperty.EntityAddressCityOrTown), "")
                EntityAddressStateOrProvince = xmlGetAttributeString(value.Attribute(xbrlSpec.dei + deiProperty.EntityAddressStateOrProvince), "")
                EntityAddressRegion = xmlGetAttributeString(value.Attribute(xbrlSpec.dei + deiProperty.EntityAddressRegion), "")
                EntityAddressCountry = xmlGetAttributeString(value.Attribute(xbrlSpec.dei + deiProperty.EntityAddressCountry), "")
                EntityAddressPostalZipCode = xmlGetAttributeString(value.Attribute(xbrlSpec.dei + deiProperty.EntityAddressPostalZipCode), "")
                addressType = xmlGetAttributeInteger(value.Attribute(applicationNamespace + NameOf(addressType)), 0)
                order = xmlGetAttributeInteger(value.Attribute(applicationNamespace + NameOf(order)), 0)

            End Set
        End Property

        ''' <summary>
        ''' Leaves the owner unset and the fields at their defaults. setDefaults cannot be called on
        ''' such an address because it reads the owner's list.
        ''' </summary>
        Public Sub New()

        End Sub
        ''' <summary>
        ''' Creates an address for the given owner and fills in defaults, including the next free
        ''' description and the next order.
        ''' </summary>
        Public Sub New(newEntity As classEntity)
            entity = newEntity
            setDefaults()
        End Sub

        ''' <summary>
        ''' Loads from the element. A Nothing element leaves the fields empty and, unlike the
        ''' one-argument constructor, setDefaults is not called.
        ''' </summary>
        Public Sub New(newEntity As classEntity, newXElement As XElement)
            entity = newEntity
            xElement = newXElement
        End Sub

        ''' <summary>
        ''' Picks a description that no existing address of the owner uses, starting from the count
        ''' plus one. It then blanks the text fields, makes the address a mailing address, and sets
        ''' order to the current count. The address is not added to the owner's list here.
        ''' </summary>
        Public Sub setDefaults()
            ' Starting at count plus one usually finds a free label at once. Example: with
            ' "Address #1" and "Address #3" present, i starts at 3, "Address #3" is taken, so the
            ' result is "Address #4".
            Dim i = entity.addresses.Count + 1
            Do
                EntityAddressAddressDescription = "Address #" & i.ToString
                ' SingleOrDefault throws InvalidOperationException if two existing addresses
                ' already share the candidate description, so the loop assumes existing
                ' descriptions are distinct.
                If IsNothing(entity.addresses.SingleOrDefault(Function(x) x.EntityAddressAddressDescription = EntityAddressAddressDescription)) Then
                    Exit Do
                Else
                    i += 1
                End If
            Loop
            EntityAddressAddressLine1 = ""
            EntityAddressAddressLine2 = ""
            EntityAddressAddressLine3 = ""
            EntityAddressCityOrTown = ""
            EntityAddressStateOrProvince = ""
            EntityAddressRegion = ""
            EntityAddressCountry = ""
            EntityAddressPostalZipCode = ""
            addressType = enumAddressType.MailingAddressMember
            ' Equals the current count, so with two addresses the new one gets order 2 and comes
            ' after orders 0 and 1.
            order = entity.addresses.Count

        End Sub

    End Class

    ''' <summary>
    ''' A phone or fax number held only in memory. It is not part of the entity XML, and the
    ''' constructor starts every text part as "".
    ''' </summary>
    Public Class classEntityPhoneFaxNumber


#Disable Warning IDE0044 ' Add readonly modifier
        Private _PhoneFaxNumberDescription As String
#Enable Warning IDE0044 ' Add readonly modifier
        Public Property PhoneFaxNumberDescription As String
            Get
                Return _PhoneFaxNumberDescription
            End Get
            Set(value As String)
                _PhoneFaxNumberDescription = value
            End Set
        End Property

#Disable Warning IDE0044 ' Add readonly modifier
        Private _CountryRegion As String
#Enable Warning IDE0044 ' Add readonly modifier
        Public Property CountryRegion As String
            Get
                Return _CountryRegion
            End Get
            Set(value As String)
                _CountryRegion = value
            End Set
        End Property

#Disable Warning IDE0044 ' Add readonly modifier
        Private _CityAreaCode As String
#Enable Warning IDE0044 ' Add readonly modifier
        Public Property CityAreaCode As String
            Get
                Return _CityAreaCode
            End Get
            Set(value As String)
                _CityAreaCode = value
            End Set
        End Property

#Disable Warning IDE0044 ' Add readonly modifier
        Private _LocalPhoneNumber As String
#Enable Warning IDE0044 ' Add readonly modifier
        Public Property LocalPhoneNumber As String
            Get
                Return _LocalPhoneNumber
            End Get
            Set(value As String)
                _LocalPhoneNumber = value
            End Set
        End Property

#Disable Warning IDE0044 ' Add readonly modifier
        Private _Extension As String
#Enable Warning IDE0044 ' Add readonly modifier
        Public Property Extension As String
            Get
                Return _Extension
            End Get
            Set(value As String)
                _Extension = value
            End Set
        End Property

#Disable Warning IDE0044 ' Add readonly modifier
        Private _phoneFaxNumberType As enumPhoneFaxNumberType
#Enable Warning IDE0044 ' Add readonly modifier
        Public Property phoneFaxNumberType As enumPhoneFaxNumberType
            Get
                Return _phoneFaxNumberType
            End Get
            Set(value As enumPhoneFaxNumberType)
                _phoneFaxNumberType = value
            End Set
        End Property

#Disable Warning IDE0044 ' Add readonly modifier
        Private _order As Integer
#Enable Warning IDE0044 ' Add readonly modifier
        Public Property order As Integer
            Get
                Return _order
            End Get
            Set(value As Integer)
                _order = value
            End Set
        End Property

#Disable Warning IDE0044 ' Add readonly modifier
        Private _recordState As enumRecordState
#Enable Warning IDE0044 ' Add readonly modifier
        Public Property recordState As enumRecordState
            Get
                Return _recordState
            End Get
            Set(value As enumRecordState)
                _recordState = value
            End Set
        End Property

        ''' <summary>
        ''' Sets every text field to "" so callers can concatenate the parts without null checks;
        ''' the type and order keep their defaults.
        ''' </summary>
        Public Sub New()
            PhoneFaxNumberDescription = ""
            CountryRegion = ""
            CityAreaCode = ""
            LocalPhoneNumber = ""
            Extension = ""
        End Sub

    End Class

    ''' <summary>
    ''' A security listing held only in memory. No XML is read or written for it, and the
    ''' parameterless constructor leaves every field at its default.
    ''' </summary>
    Public Class classEntityListing

        Public Sub New()

        End Sub

#Disable Warning IDE0044 ' Add readonly modifier
        Private _exchange As String
#Enable Warning IDE0044 ' Add readonly modifier
        Public Property exchange As String
            Get
                Return _exchange
            End Get
            Set(value As String)
                _exchange = value
            End Set
        End Property

#Disable Warning IDE0044 ' Add readonly modifier
        Private _instrument As String
#Enable Warning IDE0044 ' Add readonly modifier
        Public Property instrument As String
            Get
                Return _instrument
            End Get
            Set(value As String)
                _instrument = value
            End Set
        End Property

#Disable Warning IDE0044 ' Add readonly modifier
        Private _TradingSymbol As String
#Enable Warning IDE0044 ' Add readonly modifier
        Public Property TradingSymbol As String
            Get
                Return _TradingSymbol
            End Get
            Set(value As String)
                _TradingSymbol = value
            End Set
        End Property

#Disable Warning IDE0044 ' Add readonly modifier
        Private _EntityListingPrimary As xbrlYesNoItemType
#Enable Warning IDE0044 ' Add readonly modifier
        Public Property EntityListingPrimary As xbrlYesNoItemType
            Get
                Return _EntityListingPrimary
            End Get
            Set(value As xbrlYesNoItemType)
                _EntityListingPrimary = value
            End Set
        End Property

#Disable Warning IDE0044 ' Add readonly modifier
        Private _EntityListingForeign As xbrlYesNoItemType
#Enable Warning IDE0044 ' Add readonly modifier
        Public Property EntityListingForeign As xbrlYesNoItemType
            Get
                Return _EntityListingForeign
            End Get
            Set(value As xbrlYesNoItemType)
                _EntityListingForeign = value
            End Set
        End Property

#Disable Warning IDE0044 ' Add readonly modifier
        Private _EntityListingDepositoryReceiptRatio As Single
#Enable Warning IDE0044 ' Add readonly modifier
        Public Property EntityListingDepositoryReceiptRatio As Single
            Get
                Return _EntityListingDepositoryReceiptRatio
            End Get
            Set(value As Single)
                _EntityListingDepositoryReceiptRatio = value
            End Set
        End Property

#Disable Warning IDE0044 ' Add readonly modifier
        Private _EntityListingDescription As String
#Enable Warning IDE0044 ' Add readonly modifier
        Public Property EntityListingDescription As String
            Get
                Return _EntityListingDescription
            End Get
            Set(value As String)
                _EntityListingDescription = value
            End Set
        End Property

#Disable Warning IDE0044 ' Add readonly modifier
        Private _EntityListingSecurityTradingCurrency As String
#Enable Warning IDE0044 ' Add readonly modifier
        Public Property EntityListingSecurityTradingCurrency As String
            Get
                Return _EntityListingSecurityTradingCurrency
            End Get
            Set(value As String)
                _EntityListingSecurityTradingCurrency = value
            End Set
        End Property

#Disable Warning IDE0044 ' Add readonly modifier
        Private _EntityListingParValuePerShare As Double
#Enable Warning IDE0044 ' Add readonly modifier
        Public Property EntityListingParValuePerShare As Double
            Get
                Return _EntityListingParValuePerShare
            End Get
            Set(value As Double)
                _EntityListingParValuePerShare = value
            End Set
        End Property

#Disable Warning IDE0044 ' Add readonly modifier
        Private _EntityCommonStockSharesOutstanding As Double
#Enable Warning IDE0044 ' Add readonly modifier
        Public Property EntityCommonStockSharesOutstanding As Double
            Get
                Return _EntityCommonStockSharesOutstanding
            End Get
            Set(value As Double)
                _EntityCommonStockSharesOutstanding = value
            End Set
        End Property

#Disable Warning IDE0044 ' Add readonly modifier
        Private _order As Integer
#Enable Warning IDE0044 ' Add readonly modifier
        Public Property order As Integer
            Get
                Return _order
            End Get
            Set(value As Integer)
                _order = value
            End Set
        End Property

#Disable Warning IDE0044 ' Add readonly modifier
        Private _recordState As enumRecordState
#Enable Warning IDE0044 ' Add readonly modifier
        Public Property recordState As enumRecordState
            Get
                Return _recordState
            End Get
            Set(value As enumRecordState)
                _recordState = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' An entity location with a primary flag, an order and a record state. It is held only in
    ''' memory and not serialized with the entity.
    ''' </summary>
    Public Class classEntityLocation

#Disable Warning IDE0044 ' Add readonly modifier
        Private _entityLocation As String
#Enable Warning IDE0044 ' Add readonly modifier
        Public Property entityLocation As String
            Get
                Return _entityLocation
            End Get
            Set(value As String)
                _entityLocation = value
            End Set
        End Property

#Disable Warning IDE0044 ' Add readonly modifier
        Private _EntityLocationPrimary As xbrlYesNoItemType
#Enable Warning IDE0044 ' Add readonly modifier
        Public Property EntityLocationPrimary As xbrlYesNoItemType
            Get
                Return _EntityLocationPrimary
            End Get
            Set(value As xbrlYesNoItemType)
                _EntityLocationPrimary = value
            End Set
        End Property

#Disable Warning IDE0044 ' Add readonly modifier
        Private _order As Integer
#Enable Warning IDE0044 ' Add readonly modifier
        Public Property order As Integer
            Get
                Return _order
            End Get
            Set(value As Integer)
                _order = value
            End Set
        End Property

#Disable Warning IDE0044 ' Add readonly modifier
        Private _recordState As enumRecordState
#Enable Warning IDE0044 ' Add readonly modifier
        Public Property recordState As enumRecordState
            Get
                Return _recordState
            End Get
            Set(value As enumRecordState)
                _recordState = value
            End Set
        End Property

    End Class

#Disable Warning IDE0060 ' Remove unused parameter
    ''' <summary>
    ''' Creates an entity with default settings and no owning instance. clone uses it, so a clone
    ''' has instance set to Nothing.
    ''' </summary>
    Public Sub New()
        setDefault()
    End Sub

    ''' <summary>
    ''' Copies by a round trip through xElement, so the clone gets new list objects. Anything not
    ''' serialized is not copied: phones, listings and locations stay Nothing, and values such as
    ''' cultureInfo, prefix and certificateInfo keep their initial values. The setDefault values the
    ''' XML holds are overwritten by the loaded element.
    ''' </summary>
    Public Function clone() As classEntity
        Dim e As New classEntity
        e.xElement = xElement
        Return e
    End Function
#Enable Warning IDE0060 ' Remove unused parameter

    ''' <summary>
    ''' Sets the defaults for a new entity. It does not touch dei values or the lists. The XML
    ''' loader uses its own fallbacks instead, and several of them differ: requirePassword,
    ''' useDisplayFontToPrint and alphaNumericContractNumberSort fall back to False, and the
    ''' alignment to HAlignLeft.
    ''' </summary>
    Public Sub setDefault()
        defaultIdentifierScheme = enumIdentifierSchemeType.other
        defaultIndustryClassificationType = "SIC"
        useDisplayFontToPrint = True
        useCustomDisplayFont = False
        useCustomPrintFont = False
        requirePassword = True
        columnHeaderHorizontalAlignment = enumAlignment.HAlignRight
        alphaNumericContractNumberSort = True
        allowDuplicateContractNumbers = False
        ' An empty classFonts is created so the serializer has a fonts element to write.
        fonts = New classFonts("")
    End Sub

    ''' <summary>
    ''' Joins the prefix, the body from getUniqueIdentifierBody and the suffix with no separators.
    ''' Example: prefix "c-", suffix "" and the body for index 5 give "c-" followed by that body.
    ''' The prefix parameter hides the entity's prefix property.
    ''' </summary>
    Public Function getUniqueIdentifier(prefix As String, suffix As String, index As Integer) As String
        Return prefix + getUniqueIdentifierBody(uniqueIdentifierMethod, index) + suffix
    End Function



    ''' <summary>
    ''' Returns the names and primary flags of the SIC or NAICS list, in list order, as a new list
    ''' of tuples. Any other type string returns Nothing rather than an empty list.
    ''' </summary>
    Public Function getIndustryCodeNames(type As String) As List(Of Tuple(Of String, Boolean))
        If type = "SIC" Then
            ' CBool relies on the Yes/No item's conversion to Boolean, and the primary query
            ' methods below rely on the same conversion.
            Dim q = (From item In sics Select item.name, primary = CBool(item.EntitySectorIndustryClassificationPrimary))
            Dim y As New List(Of Tuple(Of String, Boolean))
            For Each Item In q
                y.Add(New Tuple(Of String, Boolean)(Item.name, Item.primary))
            Next
            Return y
        Else
            If type = "NAICS" Then
                Dim q = (From item In naicss Select item.name, primary = CBool(item.EntityNorthAmericanIndustryClassificationPrimary))
                Dim y As New List(Of Tuple(Of String, Boolean))
                For Each Item In q
                    y.Add(New Tuple(Of String, Boolean)(Item.name, Item.primary))
                Next
                Return y
            End If
        End If

        ' Reached only when type is neither "SIC" nor "NAICS", so callers must handle Nothing.
        Return Nothing
    End Function

    ''' <summary>
    ''' Replaces the whole SIC or NAICS list with new entries built from the tuples. Because the
    ''' list instance is swapped, references to the old list keep the old entries. An unrecognised
    ''' type changes nothing.
    ''' </summary>
    Public Sub setIndustryCodeNames(type As String, names As List(Of Tuple(Of String, Boolean)))
        If type = "SIC" Then
            sics = New List(Of classEntitySectorIndustryClassification)
            For Each item In names
                sics.Add(New classEntitySectorIndustryClassification(item.Item1, item.Item2))
            Next
        Else
            If type = "NAICS" Then
                naicss = New List(Of classEntityNorthAmericanIndustryClassification)
                For Each item In names
                    naicss.Add(New classEntityNorthAmericanIndustryClassification(item.Item1, item.Item2))
                Next
            End If
        End If

    End Sub

    ''' <summary>
    ''' Returns the first primary SIC's name, or "" when no SIC is flagged primary.
    ''' </summary>
    Private Function getPrimaryEntitySectorIndustryClassificationName() As String
        Dim z = getPrimarySic()
        If z Is Nothing Then
            Return ""
        Else
            Return z.name
        End If
    End Function

    ''' <summary>
    ''' Returns the first primary NAICS name, or "" when none is flagged primary.
    ''' </summary>
    Private Function getPrimaryEntityNorthAmericanIndustryClassificationName() As String
        Dim z = getPrimaryNaics()
        If z Is Nothing Then
            Return ""
        Else
            Return z.name
        End If
    End Function

    ''' <summary>
    ''' Moves the primary flag to the named SIC. Example: with sics A (primary) and B, naming B sets
    ''' A to "No" and B to "Yes". Naming C sets A to "No" and adds C as a new primary. Naming A
    ''' again returns at once.
    ''' </summary>
    Private Sub setPrimaryEntitySectorIndustryClassification(name As String)
        Dim sic = getPrimarySic()
        If sic IsNot Nothing Then
            If sic.name = name Then Exit Sub
            ' Sets the value on the existing Yes/No object instead of assigning a new one, so the
            ' property setter does not run and recordState is not updated here.
            sic.EntitySectorIndustryClassificationPrimary.value = "No"
        End If
        Dim item = getSic(name)

        If item Is Nothing Then
            ' The Boolean constructor goes through the properties, so the new entry has the
            ' changed bit set.
            item = New classEntitySectorIndustryClassification(name, True)
            sics.Add(item)
        Else
            item.EntitySectorIndustryClassificationPrimary.value = "Yes"
        End If
    End Sub

    ''' <summary>
    ''' The NAICS version of the same move. It demotes the current primary unless it already has
    ''' this name, then promotes the named entry or adds a new primary entry.
    ''' </summary>
    Private Sub setPrimaryEntityNorthAmericanIndustryClassification(name As String)
        Dim naics = getPrimaryNaics()
        If naics IsNot Nothing Then
            If naics.name = name Then Exit Sub
            naics.EntityNorthAmericanIndustryClassificationPrimary.value = "No"
        End If
        Dim item = getNaics(name)
        If item Is Nothing Then
            item = New classEntityNorthAmericanIndustryClassification(name, True)
            naicss.Add(item)
        Else
            item.EntityNorthAmericanIndustryClassificationPrimary.value = "Yes"
        End If
    End Sub

    ''' <summary>
    ''' Matches the name exactly and returns the first match, or Nothing when there is none.
    ''' </summary>
    Public Function getSic(name As String) As classEntitySectorIndustryClassification
        Return (From x In sics Where x.name = name).FirstOrDefault
    End Function
    ''' <summary>
    ''' Returns the first NAICS entry with that exact name, or Nothing.
    ''' </summary>
    Public Function getNaics(name As String) As classEntityNorthAmericanIndustryClassification
        Return (From x In naicss Where x.name = name).FirstOrDefault
    End Function

    ''' <summary>
    ''' Returns the first entry whose Yes/No value converts to True. If several are flagged primary,
    ''' as can happen after loading, the earliest in the list wins.
    ''' </summary>
    Public Function getPrimarySic() As classEntitySectorIndustryClassification

        Dim primaryEntitySectorIndustryClassification = (From x In sics Where x.EntitySectorIndustryClassificationPrimary).FirstOrDefault

        Return primaryEntitySectorIndustryClassification
    End Function
    ''' <summary>
    ''' Returns the first NAICS entry whose flag converts to True, or Nothing.
    ''' </summary>
    Public Function getPrimaryNaics() As classEntityNorthAmericanIndustryClassification

        Dim primaryEntityNorthAmericanIndustryClassification = (From x In naicss Where x.EntityNorthAmericanIndustryClassificationPrimary).FirstOrDefault

        Return primaryEntityNorthAmericanIndustryClassification
    End Function

    ''' <summary>
    ''' Makes the given entry the primary, demoting the earlier primary if it is a different object,
    ''' and adds the entry to sics if it is not already there. Equals and Contains compare
    ''' references here, since the class does not override Equals.
    ''' </summary>
    Public Sub setPrimarySic(sic As classEntitySectorIndustryClassification)
        Dim existingPrimarySic = (From x In sics Where x.EntitySectorIndustryClassificationPrimary).FirstOrDefault
        If (existingPrimarySic IsNot Nothing) AndAlso Not existingPrimarySic.Equals(sic) Then
            existingPrimarySic.EntitySectorIndustryClassificationPrimary.value = "No"
            ' Assigns changed rather than Or-ing it in, so any other recordState bits on the
            ' demoted entry are dropped.
            existingPrimarySic.recordState = enumRecordState.changed
        End If
        ' The given entry's own recordState is not touched, because only the value inside its
        ' Yes/No object changes.
        sic.EntitySectorIndustryClassificationPrimary.value = "Yes"
        If sics.Contains(sic) = False Then sics.Add(sic)
    End Sub

    ''' <summary>
    ''' The NAICS version of setPrimarySic: it demotes a different earlier primary and marks it
    ''' changed, promotes the given entry, and appends it if absent.
    ''' </summary>
    Public Sub setPrimaryNaics(naics As classEntityNorthAmericanIndustryClassification)
        Dim existingPrimaryNaics = (From x In naicss Where x.EntityNorthAmericanIndustryClassificationPrimary).FirstOrDefault
        If (existingPrimaryNaics IsNot Nothing) AndAlso Not existingPrimaryNaics.Equals(naics) Then
            existingPrimaryNaics.EntityNorthAmericanIndustryClassificationPrimary.value = "No"
            existingPrimaryNaics.recordState = enumRecordState.changed
        End If
        naics.EntityNorthAmericanIndustryClassificationPrimary.value = "Yes"
        If naicss.Contains(naics) = False Then naicss.Add(naics)
    End Sub

    ''' <summary>
    ''' Overwrites every dei value with the fact found for that concept in the instance's "forever"
    ''' era. A concept without a fact gets an item built from Nothing. If the era cannot be found,
    ''' the method throws eraNotFoundException when throwException is True, and otherwise leaves
    ''' everything as it was.
    ''' </summary>
    Public Sub loadDeiValues(Optional throwException As Boolean = True)
        Dim forever As classEras.classEra = Nothing
        ' The era is looked up by the name "forever", and the extra True argument is passed
        ' through to tryGetEra. This needs instance to be set, which the parameterless constructor
        ' and clone leave undone.
        If instance.tryGetEra(forever, "forever", True) Then

            EntityRegistrantName = New xbrliStringItemType(getDeiValue(NameOf(EntityRegistrantName), forever))
            EntityCentralIndexKey = New xbrlCikNumberItemType(getDeiValue(NameOf(EntityCentralIndexKey), forever))
            EntityTaxIdentificationNumber = New deiNineDigitItemType(getDeiValue(NameOf(EntityTaxIdentificationNumber), forever))
            EntityDataUniversalNumberingSystemNumber = New deiNineDigitItemType(getDeiValue(NameOf(EntityDataUniversalNumberingSystemNumber), forever))
            EntityOtherIdentificationType = New xbrliStringItemType(getDeiValue(NameOf(EntityOtherIdentificationType), forever))
            EntityOtherIdentificationValue = New xbrliStringItemType(getDeiValue(NameOf(EntityOtherIdentificationValue), forever))

            ' The CIK scheme is chosen when the CIK item yields a value. Otherwise the following
            ' branches test the item objects just built above, in the order tax id, DUNS, then
            ' other identification type.
            If EntityCentralIndexKey.toObject IsNot Nothing Then
                defaultIdentifierScheme = enumIdentifierSchemeType.centralIndexKey
            Else
                If EntityTaxIdentificationNumber IsNot Nothing Then
                    defaultIdentifierScheme = enumIdentifierSchemeType.taxIdentificationNumber
                Else
                    If EntityDataUniversalNumberingSystemNumber IsNot Nothing Then
                        defaultIdentifierScheme = enumIdentifierSchemeType.dataUniversalNumberingSystemNumber
                    Else
                        If EntityOtherIdentificationType IsNot Nothing Then
                            defaultIdentifierScheme = enumIdentifierSchemeType.custom
                        End If
                    End If
                End If
            End If

            EntityInformationFormerLegalOrRegisteredName = New xbrliStringItemType(getDeiValue(NameOf(EntityInformationFormerLegalOrRegisteredName), forever))
            EntityInformationDateToChangeFormerLegalOrRegisteredName = New XBRLDataTypes.xbrliDateItemType(getDeiValue(NameOf(EntityInformationDateToChangeFormerLegalOrRegisteredName), forever))
            EntityLegalForm = New xbrliStringItemType(getDeiValue(NameOf(EntityLegalForm), forever))
            EntityHomeCountryISOCode = New XBRLDataTypes.xbrlCountryISOCode(getDeiValue(NameOf(EntityHomeCountryISOCode), forever))
            ParentEntityLegalName = New XBRLDataTypes.xbrliStringItemType(getDeiValue(NameOf(ParentEntityLegalName), forever))
            EntityAccountingStandard = New XBRLDataTypes.xbrliStringItemType(getDeiValue(NameOf(EntityAccountingStandard), forever))
            EntityReportingCurrencyISOCode = New XBRLDataTypes.xbrlCountryCurrencyCode(getDeiValue(NameOf(EntityReportingCurrencyISOCode), forever))
            EntityIncorporationStateCountryName = New XBRLDataTypes.xbrliStringItemType(getDeiValue(NameOf(EntityIncorporationStateCountryName), forever))
            EntityIncorporationDateOfIncorporation = New XBRLDataTypes.xbrliDateItemType(getDeiValue(NameOf(EntityIncorporationDateOfIncorporation), forever))
            ApproximateDateOfCommencementOfProposedSaleToThePublic = New XBRLDataTypes.xbrliDateItemType(getDeiValue(NameOf(ApproximateDateOfCommencementOfProposedSaleToThePublic), forever))
            EntityNumberOfEmployees = New xbrliIntegerItemType(getDeiValue(NameOf(EntityNumberOfEmployees), forever))
            CurrentFiscalYearEndDate = New XBRLDataTypes.xbrliGMonthDayItemType(getDeiValue(NameOf(CurrentFiscalYearEndDate), forever))
            FormerFiscalYearEndDate = New XBRLDataTypes.xbrliGMonthDayItemType(getDeiValue(NameOf(FormerFiscalYearEndDate), forever))
            EntityWellKnownSeasonedIssuer = New XBRLDataTypes.xbrlYesNoItemType(getDeiValue(NameOf(EntityWellKnownSeasonedIssuer), forever))
            EntityVoluntaryFilers = New XBRLDataTypes.xbrlYesNoItemType(getDeiValue(NameOf(EntityVoluntaryFilers), forever))
            EntityCurrentReportingStatus = New XBRLDataTypes.xbrlYesNoItemType(getDeiValue(NameOf(EntityCurrentReportingStatus), forever))
            EntityFilerCategory = filerCategoryItemTypeFromValue(getDeiValue(NameOf(EntityFilerCategory), forever))
            EntityPublicFloat = New XBRLDataTypes.xbrliDoubleItemType(getDeiValue(NameOf(EntityPublicFloat), forever))
            LegalEntityIdentifier = New XBRLDataTypes.deiLegalEntityIdentifierItemType(getDeiValue(NameOf(LegalEntityIdentifier), forever))
        Else
            ' With throwException False, a missing era makes the call a silent no-op.
            If throwException = True Then Throw New eraNotFoundException("forever")
        End If
    End Sub

    ''' <summary>
    ''' Looks up the fact named "dei:" plus the concept name in the given era and returns its value
    ''' as a string. It returns Nothing when no fact is found, and the item constructors in
    ''' loadDeiValues receive that Nothing.
    ''' </summary>
    Private Function getDeiValue(conceptName As String, forever As classEras.classEra) As String

        Dim deiValue As String = Nothing
        ' The concept name comes from NameOf on the inherited property, so renaming a property
        ' changes the concept looked up. Example: EntityRegistrantName is queried as
        ' "dei:EntityRegistrantName".
        If instance.tryGetFactValue(deiValue, "dei:" + conceptName, forever, Double.PositiveInfinity, Nothing, Nothing, Nothing, False) Then Return deiValue
        Return Nothing
    End Function

    ''' <summary>
    ''' Builds a small summary element with the registrant name and the size of each list. Lists
    ''' that were never created count as zero.
    ''' </summary>
    Public Function getStats(Optional detailed As Boolean = False) As XElement
        Return New XElement("entity",
            New XAttribute("name", EntityRegistrantName),
            New XAttribute("addresses", getListCount(addresses)),
            New XAttribute("sics", getListCount(sics)),
            New XAttribute("naicss", getListCount(naicss)),
            New XAttribute("phoneNumbers", getListCount(phoneNumbers)),
            New XAttribute("listings", getListCount(listings)),
            New XAttribute("locations", getListCount(locations)),
            New XAttribute("contacts", getListCount(contacts))
            )
    End Function
    ''' <summary>
    ''' Takes the non-generic ICollection so one helper serves both the BindingList and the Lists. A
    ''' Nothing list counts as 0.
    ''' </summary>
    Private Function getListCount(l As ICollection) As Integer
        If l Is Nothing Then
            Return 0
        Else
            Return l.Count
        End If
    End Function

End Class
