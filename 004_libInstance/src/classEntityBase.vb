' Holds entity-level descriptive facts for one filing as public properties, each an XBRL typed
' item from clXBRL.XBRLDataTypes created with an empty or zero starting value. The class has no
' methods: callers fill the properties directly, and the instance field links the object to a
' classInstance.
Imports clXBRL.XBRLDataTypes

Public Class classEntityBase

    ''' <summary>
    ''' Stays Nothing until a caller assigns it, since no constructor here sets it.
    ''' </summary>
    Public instance As classInstance

    Public Property EntityRegistrantName As New xbrliStringItemType("")
    Public Property EntityCentralIndexKey As New xbrlCikNumberItemType("")
    Public Property EntityTaxIdentificationNumber As New deiNineDigitItemType("")
    Public Property EntityDataUniversalNumberingSystemNumber As New deiNineDigitItemType("")
    Public Property EntityOtherIdentificationType As New xbrliStringItemType("")
    Public Property EntityOtherIdentificationValue As New xbrliStringItemType("")
    Public Property EntityInformationFormerLegalOrRegisteredName As New xbrliStringItemType("")
    ''' <summary>
    ''' Date items are built from Nothing, while text items start from an empty string and numeric
    ''' items from zero.
    ''' </summary>
    Public Property EntityInformationDateToChangeFormerLegalOrRegisteredName As New xbrliDateItemType(Nothing)
    Public Property EntityLegalForm As New xbrliStringItemType("")
    Public Property EntityHomeCountryISOCode As New xbrlCountryISOCode("")

    Public Property ParentEntityLegalName As New xbrliStringItemType("")
    Public Property EntityAccountingStandard As New xbrliStringItemType("")
    Public Property EntityReportingCurrencyISOCode As New xbrlCountryCurrencyCode("")
    Public Property EntityIncorporationStateCountryName As New xbrliStringItemType("")
    Public Property EntityIncorporationDateOfIncorporation As New xbrliDateItemType(Nothing)
    Public Property ApproximateDateOfCommencementOfProposedSaleToThePublic As New xbrliDateItemType(Nothing)
    Public Property EntityNumberOfEmployees As New xbrliIntegerItemType(0)
    Public Property CurrentFiscalYearEndDate As New xbrliGMonthDayItemType("")
    Public Property FormerFiscalYearEndDate As New xbrliGMonthDayItemType("")

    Public Property EntityWellKnownSeasonedIssuer As New xbrlYesNoItemType("")

    Public Property EntityVoluntaryFilers As New xbrlYesNoItemType("")
    Public Property EntityCurrentReportingStatus As New xbrlYesNoItemType("")

    ''' <summary>
    ''' Unlike the other properties this is a plain enum rather than an item object, and assigning
    ''' Nothing gives the enum its zero value.
    ''' </summary>
    Public Property EntityFilerCategory As libCommon.moduleSysEnums.enumFilerCategoryItemType = Nothing

    Public Property EntityPublicFloat As New xbrliDoubleItemType(0)

    Public Property LegalEntityIdentifier As New deiLegalEntityIdentifierItemType("")

End Class
