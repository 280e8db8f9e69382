''' <summary>
''' Enumerations for addresses, alignment, certificates, clickable states, directions, number
''' formatting, library loading and record states. Most members are powers of two, meant to be
''' combined with Or. enumAlignment keeps horizontal choices in bits 0 to 5 and vertical choices in
''' bits 6 to 9, with the masks HAlign (63) and VAlign (960), so a single value holds both axes.
''' Where enumAttributes are attached, their second argument repeats the member's numeric value.
''' </summary>
Public Module moduleSysEnums
    Public Enum enumAddressType
        ''' <summary>
        ''' These are bit values 1 to 32, while enumDeiAddressType in moduleEnumExtensions lists the
        ''' same kinds as ordinals 0 to 5. A direct cast therefore maps to the wrong member:
        ''' Principal is 1 there, but PrincipalAddressMember is 2 here.
        ''' </summary>
        MailingAddressMember = 2 ^ 0
        PrincipalAddressMember = 2 ^ 1
        OtherAddressMember = 2 ^ 2
        LegalAddressMember = 2 ^ 3
        AccountingAddressMember = 2 ^ 4
        ContactAddressMember = 2 ^ 5
    End Enum

    ''' <summary>
    ''' With Flags, ToString returns a member's name when the value matches one exactly (130 gives
    ''' topLeft) and otherwise lists the bits it contains, such as "HAlignDefault, HAlignLeft" for
    ''' 3.
    ''' </summary>
    <Flags>
    Public Enum enumAlignment
        <enumAttributes("defaultHorizontal", 1, "Default horizontal alignment", Nothing, 0)> HAlignDefault = 2 ^ 0

        <enumAttributes("left", 2, "Left horizontal alignment", Nothing, 1)> HAlignLeft = 2 ^ 1
        <enumAttributes("leftCenter", 4, "Left center horizontal alignment", Nothing, 2)> HAlignLeftCenter = 2 ^ 2
        <enumAttributes("center", 8, "Center horizontal alignment", Nothing, 3)> HAlignCenter = 2 ^ 3
        <enumAttributes("rightCenter", 16, "Right center horizontal alignment", Nothing, 4)> HAlignRightCenter = 2 ^ 4
        <enumAttributes("right", 32, "Right horizontal alignment", Nothing, 5)> HAlignRight = 2 ^ 5

        ''' <summary>
        ''' x And HAlign extracts the horizontal part and x And VAlign the vertical part; for
        ''' middleRight (288) these are 32 (HAlignRight) and 256 (VAlignMiddle).
        ''' </summary>
        <enumAttributes("horizontal", 63, "Horizontal alignment", Nothing, 0)> HAlign = HAlignDefault Or HAlignLeft Or HAlignCenter Or HAlignRight Or HAlignLeftCenter Or HAlignRightCenter

        <enumAttributes("defaultVerical", 64, "Default vertical alignment", Nothing, 0)> VAlignDefault = 2 ^ 6

        <enumAttributes("top", 128, "Top vertical alignment", Nothing, 1)> VAlignTop = 2 ^ 7
        <enumAttributes("middle", 256, "Middle vertical alignment", Nothing, 2)> VAlignMiddle = 2 ^ 8
        <enumAttributes("bottom", 512, "Bottom vertical alignment", Nothing, 3)> VAlignBottom = 2 ^ 9

        <enumAttributes("vertical", 960, "Vertical alignment", Nothing, 4)> VAlign = VAlignDefault Or VAlignTop Or VAlignMiddle Or VAlignBottom

        ''' <summary>
        ''' Align (1023) covers every alignment bit; DontAlign (1024) sits just above it.
        ''' </summary>
        <enumAttributes("alignment", 1023, "Alignment", Nothing, 0)> Align = HAlign Or VAlign

        ''' <summary>
        ''' default is 1 Or 64 = 65, the default on both axes.
        ''' </summary>
        <enumAttributes("default", 65, "Default alignment", Nothing, 0)> [default] = HAlignDefault Or VAlignDefault
        <enumAttributes("noAlignment", 1024, "No alignment", Nothing, 0)> DontAlign = 2 ^ 10

        ''' <summary>
        ''' Each corner is one horizontal bit Or one vertical bit, and the attribute repeats the
        ''' sum: topLeft is 2 + 128 = 130.
        ''' </summary>
        <enumAttributes("topLeft", 130, "Top left alignment", Nothing, 0)> topLeft = HAlignLeft Or VAlignTop
        <enumAttributes("topCenter", 136, "Top center alignment", Nothing, 0)> topCenter = HAlignCenter Or VAlignTop
        <enumAttributes("topRight", 160, "Top right alignment", Nothing, 0)> topRight = HAlignRight Or VAlignTop
        <enumAttributes("middleLeft", 258, "Middle left alignment", Nothing, 0)> middleLeft = HAlignLeft Or VAlignMiddle
        <enumAttributes("middleCenter", 264, "Middle center alignment", Nothing, 0)> middleCenter = HAlignCenter Or VAlignMiddle
        <enumAttributes("middleRight", 288, "Middle right alignment", Nothing, 0)> middleRight = HAlignRight Or VAlignMiddle
        <enumAttributes("bottomLeft", 514, "Bottom left alignment", Nothing, 0)> bottomLeft = HAlignLeft Or VAlignBottom
        <enumAttributes("bottomCenter", 520, "Bottom center alignment", Nothing, 0)> bottomCenter = HAlignCenter Or VAlignBottom
        <enumAttributes("bottomRight", 544, "Bottom right alignment", Nothing, 0)> bottomRight = HAlignRight Or VAlignBottom
    End Enum

    ''' <summary>
    ''' The values 1 to 32 match the horizontal bits of enumAlignment, so casting HAlignCenter (8)
    ''' gives Center.
    ''' </summary>
    Public Enum enumColumnHeaderHorizontalAlignment As Integer
        [Default] = 2 ^ 0
        Left = 2 ^ 1
        LeftCenter = 2 ^ 2
        Center = 2 ^ 3
        RightCenter = 2 ^ 4
        Right = 2 ^ 5
    End Enum

    ''' <summary>
    ''' Same names and values as the Friend enumCertificateState in cModuleEnums, but a separate
    ''' type.
    ''' </summary>
    Public Enum enumCertificateState As Integer
        newCertificate = 2 ^ 0
        deleteCertificate = 2 ^ 1
        updateCertificate = 2 ^ 2
        badCertificate = 2 ^ 3
    End Enum

    Public Enum enumClickableState
        ''' <summary>
        ''' default is 0, meaning no state bit is set; selected, hot and unfocused can be combined.
        ''' </summary>
        [default] = 0
        selected = 2 ^ 0
        hot = 2 ^ 1
        unfocused = 2 ^ 2
    End Enum

    ''' <summary>
    ''' Defines the direction a shape is to be pointed
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum enumCompass
        [north] = 2 ^ 0
        [east] = 2 ^ 1
        [south] = 2 ^ 2
        [west] = 2 ^ 3
        ''' <summary>
        ''' Each diagonal joins two cardinal bits (north Or east = 3), so (x And north) &lt;&gt; 0
        ''' holds for north, northEast and northWest.
        ''' </summary>
        [northEast] = north Or east
        [southEast] = south Or east
        [southWest] = south Or west
        [northWest] = north Or west
    End Enum

    ''' <summary>
    ''' Defines a setting for formatting numerical values
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum enumDecimalsFormatting
        ''' <summary>
        ''' These are ordinals 0, 1 and 2, each defined as the previous value plus one, not bits;
        ''' the second attribute argument matches each value.
        ''' </summary>
        <enumAttributes("actual", 0, "Dislay actual value", Nothing, 0)>
        actual = 0

        <enumAttributes("rounded", 1, "Dislay value rounded", Nothing, 1)>
        rounded = actual + 1

        <enumAttributes("shortened", 2, "Dislay value significant digits only", Nothing, 2)>
        shortened = rounded + 1

    End Enum

    Public Enum enumExceptionIcon
        unknown
        info
        warning
        critical
    End Enum

    Public Enum enumFilerCategoryItemType
        ''' <summary>
        ''' unknown is 0, and the categories that follow take 1 to 5 in the order they are declared.
        ''' </summary>
        unknown = 0
        largeAcceleratedFiler
        acceleratedFiler
        nonAcceleratedFiler
        smallerReportingCompany
        smallerReportingAcceleratedFiler
    End Enum

    ''' <summary>
    ''' A horizontal alignment enumeration
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum enumHorizontalAlignment
        ''' <summary>
        ''' Ordinals 0 to 2, unlike the bit values used for horizontal alignment in enumAlignment.
        ''' </summary>
        left = 0
        center
        right
    End Enum

    ' options for enumLibraryEvent describe the order in which the submission is opened
    Public Enum enumLibraryEvent
        ''' <summary>
        ''' Implicit values 0 to 11 follow declaration order, so inserting a member changes the
        ''' value of every later event.
        ''' </summary>
        startLoad
        dictionaryLoadingFromFile
        dictionaryLoadedFromFile
        dictionaryReadCompleted
        dictionaryListCreated
        dictionaryAddedToList
        dictionaryLoading
        webReadStarted
        webReadCompleted
        dictionaryLoadingComplete
        entityImportsLoaded
        dictionaryReadCancelled
    End Enum

    ' options for dictionaryLibraryState describe the load state of the dictionary
    Public Enum enumLibraryState
        ''' <summary>
        ''' empty is 0, meaning no state bit is set, and loading, cancelled and loaded are separate
        ''' bits.
        ''' </summary>
        empty = 0
        loading = 2 ^ 0
        cancelled = 2 ^ 1
        loaded = 2 ^ 2
    End Enum

    ' are the passwords different, the same, or is one or the other blank.
    ' this enumerator enumerates potential errors in opening passwords.
    Public Enum enumPasswordError
        [OK]
        blank
        [notEqual]
    End Enum

    Public Enum enumPhoneFaxNumberType As Integer
        ''' <summary>
        ''' Values 0 to 9 in the same order as enumPhoneNumberType in moduleEnumExtensions, so a
        ''' cast between the two keeps the position.
        ''' </summary>
        investorRelationsPhone = 0
        investorRelationsFax
        generalPhone
        generalFaxM
        legalPhone
        legalFax
        accountingPhone
        accountingFax
        contactPhone
        contactFax
    End Enum

    ' the type of presentation frame.
    ' This enumeration enumerates the different types of presentation frames.
    Public Enum enumPresentationType
        statement
        disclosure
        document
        unknown
    End Enum

    ''' <summary>
    ''' enumRecordErrorLevel enumerates the error level of an individual record
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum enumRecordErrorLevel
        ok
        warning
        [critical]
    End Enum

    ''' <summary>
    ''' enumRecordState enumerates the different states that a record can have
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum enumRecordState As Integer
        ''' <summary>
        ''' noChange is 0, so it has to be tested with = noChange; And with 0 is always 0. The other
        ''' states are bits, for example changed Or error = 18.
        ''' </summary>
        noChange = 0
        [new] = 1
        changed = 2
        [removed] = 4
        empty = 8
        [error] = 16
        unknown = 32
    End Enum

    Public Enum enumRequestSatus
        notFound
        found
        [error]
    End Enum

    Public Enum enumStatusEventType
        [complete]  'specifies the complete assertion has been met 
        [start]     ' specifies the start of the specific action
        [normal]    ' specifies the start is active and remains active
    End Enum

    ' vertical alignment options
    Public Enum enumVerticalAlignment
        ''' <summary>
        ''' Ordinals 0 to 2, unlike the VAlign bits in enumAlignment.
        ''' </summary>
        top
        middle
        bottom
    End Enum

End Module
