''' <summary>
''' Enumerations shared across the library for caching, certificates, check boxes, debug switches,
''' file types, sending, worksheet formatting and value types, periods, hypercubes and filing
''' identifiers. Members written as 2 ^ n are single bits meant to be combined with Or and tested
''' with And, so 2 ^ 3 gives the value 8. Some members are masks built from other members, such as
''' xmlUrResolver, numeric, standard, entityOptions and styles. Members with no explicit value are
''' ordinals counted from zero, so inserting one shifts every later value.
''' </summary>
Public Enum enumCacheItemType
    [string]
    xmlSchema
    xmlDocument
    xDocument
End Enum

Public Enum enumCacheType
    none
    internetExplorer
    fileCache
End Enum

''' <summary>
''' enumCertificateState
''' Used for adding and removing security certificates locally. Potential input/output format.
''' </summary>
''' <remarks></remarks>
Friend Enum enumCertificateState As Integer
    ''' <summary>
    ''' Bits 1, 2, 4 and 8, so several states can be held in one value. moduleSysEnums declares a
    ''' public enum with the same name and values; the two are distinct types, so moving a value
    ''' between them needs a cast.
    ''' </summary>
    newCertificate = 2 ^ 0
    deleteCertificate = 2 ^ 1
    updateCertificate = 2 ^ 2
    badCertificate = 2 ^ 3
End Enum

Public Enum enumCheckBoxType
    none
    [checked]
    eye
    radio
End Enum

Public Enum enumDebugFlags
    retriever = 2 ^ 0
    xmlUrResolverGetEntity = 2 ^ 1
    xmlUrResolverAction = 2 ^ 2
    ''' <summary>
    ''' Mask of both resolver bits, 2 Or 4 = 6, so (flags And xmlUrResolver) &lt;&gt; 0 is true when
    ''' either resolver switch is on.
    ''' </summary>
    xmlUrResolver = xmlUrResolverGetEntity Or xmlUrResolverAction
    eventStream = 2 ^ 3
    xbrlTaxonomy = 2 ^ 4
    xbrlSubmission = 2 ^ 5
    xbrlMeasures = 2 ^ 6
    xbrlUnit = 2 ^ 7
    xbrlDataType = 2 ^ 8
    nameManager = 2 ^ 9
    context = 2 ^ 10
    concept = 2 ^ 11
    wbScroll = 2 ^ 12
    benchMarking = 2 ^ 13
    showTiming = 2 ^ 14
End Enum

Public Enum enumFileType
    ''' <summary>
    ''' PeerZone, XML and zip are ordinals 0, 1 and 2. The explicit members below sit at 512, 16384
    ''' and 32768, bits that the first three never use.
    ''' </summary>
    [PeerZone]
    [XML]
    zip

    XBRLInstance = &H200
    WIP = &H4000
    Contractor = &H8000

End Enum

''' <summary>
''' enumSendMethod is the enumeration of the possible methods for sending
''' files to PeerZone. These methods are
''' <para>localFile      File is sent to a local (or other) file</para>
''' <para>email          File is sent via email to PeerZone</para>
''' <para>direct         File is sent directly to PeerZone servers</para>
''' </summary>
''' <remarks></remarks>
Public Enum enumSendMethod
    ''' <summary>
    ''' One bit per channel (1, 2, 4, 8), so several send methods can be requested together with Or.
    ''' </summary>
    localFile = 2 ^ 0 'send to file
    [email] = 2 ^ 1 'send via email
    [direct] = 2 ^ 2 'send via the internet
    [other] = 2 ^ 3 'provides method to define a new private method
End Enum

''' <summary>
''' enumSendSecurity is an enumeration of possible send security methods
''' used.
''' </summary>
''' <remarks></remarks>
Friend Enum enumSendSecurity
    ''' <summary>
    ''' none is 0, the absence of both bits; encryptedAndPassword is 3, the same as password Or
    ''' encrypted.
    ''' </summary>
    none = 0
    password = 2 ^ 0
    encrypted = 2 ^ 1
    encryptedAndPassword = 3
End Enum

Public Enum enumTooltipType
    unknown = 0
    info = 1
    action = 2
End Enum

Public Enum enumWsFormatSettings
    ''' <summary>
    ''' none is bit 1 rather than zero, so it is a flag like the others, and Or-ing it with another
    ''' setting keeps that bit set; for example none Or hideLines is 3.
    ''' </summary>
    none = 2 ^ 0
    hideLines = 2 ^ 1
    hideSign = 2 ^ 2
    hideZeroValue = 2 ^ 3
    hideZeroSign = 2 ^ 4
    hideNilSign = 2 ^ 5
    hideNilLines = 2 ^ 6
    hideNullSign = 2 ^ 7
    hideNullLines = 2 ^ 8
    hideErrorSign = 2 ^ 9
    hideErrorValue = 2 ^ 10
    ignoreSize = 2 ^ 11
    ytdFormatting = 2 ^ 12
    itdFormatting = 2 ^ 13
End Enum

Public Enum enumWsMode
    none
    edit
    settings
    formula
    [error]
End Enum

Public Enum enumWsValueType
    ''' <summary>
    ''' numeric is 1 + 2 + 4 = 7; adding distinct bits gives the same result as Or, so (x And
    ''' numeric) &lt;&gt; 0 picks out number, currency and percent.
    ''' </summary>
    blank = 0
    number = 2 ^ 0
    currency = 2 ^ 1
    percent = 2 ^ 2
    numeric = number + currency + percent
    text = 2 ^ 3
    [date] = 2 ^ 4
    binary = 2 ^ 5
    xhtml = 2 ^ 6
    list = 2 ^ 7
    variable = 2 ^ 8
    subeditor = 2 ^ 9
    ''' <summary>
    ''' A ratio of two currency amounts; it lies outside the numeric mask.
    ''' </summary>
    ratio = 2 ^ 10
End Enum

Public Enum enumZoomingState
    zoomed
    userZooming
    zoom
End Enum

Public Module moduleEnumExtensions
    Public Enum enumAnalysisErrorState
        ''' <summary>
        ''' ok is 0, meaning no error bits are set; the other states are bits, so one result can
        ''' report, for example, mathError Or analysisNotFound = 6.
        ''' </summary>
        ok = 0
        specialCondition = 2 ^ 0
        mathError = 2 ^ 1
        analysisNotFound = 2 ^ 2
        analysisTypeNotFound = 2 ^ 3
    End Enum

    Public Enum enumAnalysisType
        standardDeviation
        straightLine
        dualStraightLine
    End Enum

    Public Enum enumConceptBalance
        ''' <summary>
        ''' Signed values put credit and debit on opposite sides of none (0).
        ''' </summary>
        credit = -1
        none = 0
        debit = 1
    End Enum

    Public Enum enumDeiAddressType
        Mailing
        Principal
        Other
        Legal
        Accounting
        Contact
    End Enum

    Public Enum enumDeiContactPersonType
        DocumentContactMember
        LegalContactMember
        BusinessContactMember
        AccountingContactMember
        InvestorRelationsContactMember
        HumanResourcesContactMember
    End Enum

    Public Enum enumEraChangeType
        ''' <summary>
        ''' Change kinds are bits, so one event can carry, for example, edited Or selected = 20.
        ''' </summary>
        added = 2 ^ 0
        removed = 2 ^ 1
        edited = 2 ^ 2
        primary = 2 ^ 3
        selected = 2 ^ 4
        unselected = 2 ^ 5
    End Enum

    Public Enum enumFinancialsState
        normal
        detail
        calculations
    End Enum

    Public Enum enumHypercubeColumnType
        period
        member
    End Enum

    Public Enum enumHypercubeNodeType
        ''' <summary>
        ''' Each value through segment is 2^n − 1, so it contains every bit of the values before it;
        ''' memberTitle (15) includes periodTitle (3) and hypercubeTitle (1). normal is 95 = 64 +
        ''' 31: nameTitle's bits plus 64, without segment's bit 32.
        ''' </summary>
        hypercubeTitle = 1
        periodTitle = 3
        axisTitle = 7
        memberTitle = 15
        nameTitle = 31
        segment = 63
        normal = 95
    End Enum

    Public Enum enumHypercubeTableType
        period
        member
    End Enum

    Public Enum enumIdentifierSchemeType
        ''' <summary>
        ''' The second attribute argument repeats the member's numeric value (4 for
        ''' dataUniversalNumberingSystemNumber = 2 ^ 2), so it has to follow any change to a value.
        ''' The last argument is 1 only for none.
        ''' </summary>
        <enumAttributes("none", 0, "No identifier", Nothing, 1)> none = 0
        <enumAttributes("centralIndexKey", 1, "Central index key", "10-digit number used on the Securities and Exchange Commission's computer systems to identify corporations and individuals who have filed disclosure with the SEC", 0)> centralIndexKey = 2 ^ 0
        <enumAttributes("taxIdentificationNumber", 2, "Federal tax ID", "The Federal tax ID", 0)> taxIdentificationNumber = 2 ^ 1
        <enumAttributes("dataUniversalNumberingSystemNumber", 4, "DUNS Number", "Data Universal Numbering System<br>(DUNS) number is a unique <br>9" & ChrW(&HAD) & " digit identification number<br>provided by Dun & Bradstreet (D&B)", 0)> dataUniversalNumberingSystemNumber = 2 ^ 2
        <enumAttributes("stateEIN", 8, "State tax ID", "The state registration number<br>of the legal entity being bonded <br>should be used.", 0)> stateEIN = 2 ^ 3
        <enumAttributes("socialSecurityNumber", 16, "Social security number", "Social Security Number", 0)> socialSecurityNumber = 2 ^ 4
        <enumAttributes("other", 32, "Other", Nothing, 0)> other = 2 ^ 5
        <enumAttributes("default", 64, "Default", Nothing, 0)> [default] = 2 ^ 6
        <enumAttributes("custom", 128, "Custom", Nothing, 0)> custom = 2 ^ 7

        ''' <summary>
        ''' entityOptions is 1 + 2 + 4 + 8 + 16 + 32 = 63; it leaves out none, default (64) and
        ''' custom (128).
        ''' </summary>
        entityOptions = centralIndexKey Or taxIdentificationNumber Or dataUniversalNumberingSystemNumber Or _
                        stateEIN Or socialSecurityNumber Or other
    End Enum

    Public Enum enumIndustryClassificationType
        sic = 0
        naics = 1
    End Enum

    Public Enum enumNotesState
        indicatorVisible = 2 ^ 0
        indicatorHidden = 2 ^ 1
        popup = 2 ^ 2
        sticky = 2 ^ 3
    End Enum

    Public Enum enumPeriodGrouping
        ''' <summary>
        ''' instantFirst is 0, the value when no bit is set. The other members are bits, so
        ''' durationFirst Or groupLikePeriods gives 5.
        ''' </summary>
        instantFirst = 0
        durationFirst = 1
        oldestFirst = 2
        groupLikePeriods = 4
    End Enum

    Public Enum enumPeriodSpan
        ''' <summary>
        ''' Implicit ordinals run from unknown (0) to moment (9).
        ''' </summary>
        unknown
        forever
        year
        half
        tertile
        quarter
        month
        week
        day
        moment
    End Enum

    Public Enum enumPeriodTitleStyle
        ''' <summary>
        ''' (x And styles) selects the line layout: 1 for oneLine, 2 for multiLine, 0 for packed.
        ''' hybridDurationStyle (64) and notPeriod (4) lie outside that mask.
        ''' </summary>
        oneLine = 1
        multiLine = 2
        styles = oneLine Or multiLine
        hybridDurationStyle = 64
        ''' <summary>
        ''' packed (0) is the layout left when neither line style is set; notPeriod is a bit
        ''' outside the mask that puts a period preface in place of the start date.
        ''' </summary>
        packed = 0
        notPeriod = 2 ^ 2
    End Enum

    Public Enum enumPeriodType
        unknown = 0
        ''' <summary>
        ''' standard is 1 Or 2 Or 4 = 7; until, after and never (8, 16, 32) lie outside it, so (x
        ''' And standard) = 0 for them.
        ''' </summary>
        instant = 2 ^ 0
        duration = 2 ^ 1
        forever = 2 ^ 2
        standard = instant Or duration Or forever
        [until] = 2 ^ 3
        after = 2 ^ 4
        never = 2 ^ 5
    End Enum

    Public Enum enumPhoneNumberType
        InvestorRelationsPhone
        InvestorRelationsFax
        GeneralPhone
        GeneralFax
        LegalPhone
        LegalFax
        AccountingPhone
        AccountingFax
        ContactPhone
        ContactFax
    End Enum

    Public Enum enumReportItemType
        ''' <summary>
        ''' none is 0 and the item types are bits, so report Or table = 5 describes both.
        ''' </summary>
        none = 0
        report = 1
        graph = 2
        table = 4
    End Enum

    Public Enum enumReportPeriodType
        singleSelect = 1
        multiSelect = 2
    End Enum

    Public Enum enumSendUsingOption
        ''' <summary>
        ''' Protection uses the low two bits, and both (3) equals password Or encrypted.
        ''' </summary>
        unprotected = 0
        password = 1
        encrypted = 2
        both = 3
        ''' <summary>
        ''' The send channels, as bits above both.
        ''' </summary>
        skypeForBusiness = 2 ^ 2
        microsoftOutlook = 2 ^ 3
    End Enum

    Public Enum enumSizeChangeType
        value
        minimum
        maximum
    End Enum

    Public Enum enumSubmissionLoadEvent
        none
        startLoad
        loadingFile
    End Enum

    Public Enum enumUniqueIdentifierMethod
        index
        uid
    End Enum
End Module
