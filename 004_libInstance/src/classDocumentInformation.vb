' Builds a typed snapshot of an XBRL instance's document-information (dei) facts. The shared get
' function first asks the instance for the era named "forever". It then reads each dei fact by its
' qualified name through the private getFactValue wrapper and wraps each returned string in the
' XBRL data type that matches its property. Every property except
' ContainedFileInformationFileNumber is filled only when that era lookup succeeds. The file number
' is read afterwards in every case, using whatever value the lookup left in era.
Imports clXBRL

''' <summary>
''' Document and Entity Information (Detail)
''' </summary>
Public Class classDocumentInformation

    ''' <summary>
    ''' The DEI tagged according to the DEI taxonomy schema account for this information - usually what is displayed above the table of contents of a filing
    ''' </summary>
    Public Property DocumentInformationTextBlock As XBRLDataTypes.nonnumTextBlockItemType
    ''' <summary>
    ''' Each property below holds one dei fact, named after the property, and only get assigns them
    ''' here; a property that get does not reach keeps its default value.
    ''' </summary>
    Public Property DocumentName As XBRLDataTypes.xbrliStringItemType
    Public Property DocumentTitle As XBRLDataTypes.xbrliStringItemType
    Public Property DocumentSubtitle As XBRLDataTypes.xbrliStringItemType
    Public Property DocumentSynopsis As XBRLDataTypes.xbrliStringItemType
    Public Property DocumentType As clXBRL.XBRLDataTypes.deiSubmissionTypeItemType
    Public Property AmendmentFlag As XBRLDataTypes.xbrliBooleanItemType
    Public Property AmendmentDescription As XBRLDataTypes.xbrliStringItemType
    Public Property PreEffectiveAmendmentNumber As XBRLDataTypes.xbrliStringItemType
    Public Property PostEffectiveAmendmentNumber As XBRLDataTypes.xbrliStringItemType
    Public Property RegistrationStatementAmendmentNumber As XBRLDataTypes.xbrliStringItemType
    ''' <summary>
    ''' The dei:DocumentDescription element is commonly used to capture the information that accounting dei would call the “report condensed name”. This uses standard dei tags that are to be applied directly on the FDS viewer. However, because the tags are not rendered consistently, filers are sometimes asked to redundantly create the same value in a standard dei tag on the Financial Reports and the same disclosure in a Financial Report R#.htm file.
    ''' </summary>
    Public Property DocumentDescription As XBRLDataTypes.xbrliStringItemType
    ''' <summary>
    ''' These four date properties and the fiscal-year and fiscal-period focus use their own item
    ''' types rather than strings, so reading them depends on what those types make of the raw fact
    ''' text.
    ''' </summary>
    Public Property DocumentCreationDate As XBRLDataTypes.xbrliDateItemType
    Public Property DocumentEffectiveDate As XBRLDataTypes.xbrliDateItemType
    Public Property DocumentPeriodStartDate As XBRLDataTypes.xbrliDateItemType
    Public Property DocumentPeriodEndDate As XBRLDataTypes.xbrliDateItemType
    Public Property DocumentFiscalYearFocus As XBRLDataTypes.xbrliGYearItemType
    Public Property DocumentFiscalPeriodFocus As XBRLDataTypes.deiFiscalPeriodItemType
    Public Property DocumentVersion As XBRLDataTypes.xbrliNormalizedStringItemType
    Public Property DocumentCopyrightInformation As XBRLDataTypes.xbrliStringItemType
    Public Property ContainedFileInformationFileName As XBRLDataTypes.xbrliNormalizedStringItemType
    Public Property ContainedFileInformationFileDescription As XBRLDataTypes.xbrliStringItemType
    Public Property ContainedFileInformationFileType As XBRLDataTypes.xbrliNormalizedStringItemType
    Public Property ContainedFileInformationFileNumber As XBRLDataTypes.xbrliNormalizedStringItemType

    ''' <summary>
    ''' Returns a new object on every call rather than a cached one, so callers that need it
    ''' repeatedly should keep the result. When the "forever" era is not found, the object still
    ''' comes back, with only ContainedFileInformationFileNumber assigned.
    ''' </summary>
    Shared Function [get](instance As classInstance) As classDocumentInformation
        Dim era As classEras.classEra = Nothing
        Dim retval As New classDocumentInformation
        ' The era is filled through the ByRef argument, and the same era object is then passed to
        ' every fact lookup inside the block, so all of these facts come from that one era. The
        ' True argument is passed as it stands.
        If instance.tryGetEra(era, "forever", True) Then
            ' Each line follows the same pattern: fetch the string for one dei qualified name,
            ' then pass it straight to the matching item-type constructor. To add a dei fact,
            ' declare a property and add a line here with its name and type.
            retval.DocumentInformationTextBlock = New XBRLDataTypes.nonnumTextBlockItemType(getFactValue(instance, "dei:DocumentInformationTextBlock", era))
            retval.DocumentName = New XBRLDataTypes.xbrliStringItemType(getFactValue(instance, "dei:DocumentName", era))
            retval.DocumentTitle = New XBRLDataTypes.xbrliStringItemType(getFactValue(instance, "dei:DocumentTitle", era))
            retval.DocumentSubtitle = New XBRLDataTypes.xbrliStringItemType(getFactValue(instance, "dei:DocumentSubtitle", era))
            retval.DocumentSynopsis = New XBRLDataTypes.xbrliStringItemType(getFactValue(instance, "dei:DocumentSynopsis", era))
            ' DocumentType and DocumentFiscalPeriodFocus use dei-specific item types, while the
            ' others use xbrli types, as the declarations above set out.
            retval.DocumentType = New XBRLDataTypes.deiSubmissionTypeItemType(getFactValue(instance, "dei:DocumentType", era))
            retval.AmendmentFlag = New XBRLDataTypes.xbrliBooleanItemType(getFactValue(instance, "dei:AmendmentFlag", era))
            retval.AmendmentDescription = New XBRLDataTypes.xbrliStringItemType(getFactValue(instance, "dei:AmendmentDescription", era))
            retval.PreEffectiveAmendmentNumber = New XBRLDataTypes.xbrliStringItemType(getFactValue(instance, "dei:PreEffectiveAmendmentNumber", era))
            retval.PostEffectiveAmendmentNumber = New XBRLDataTypes.xbrliStringItemType(getFactValue(instance, "dei:PostEffectiveAmendmentNumber", era))
            retval.RegistrationStatementAmendmentNumber = New XBRLDataTypes.xbrliStringItemType(getFactValue(instance, "dei:RegistrationStatementAmendmentNumber", era))
            retval.DocumentDescription = New XBRLDataTypes.xbrliStringItemType(getFactValue(instance, "dei:DocumentDescription", era))
            retval.DocumentCreationDate = New XBRLDataTypes.xbrliDateItemType(getFactValue(instance, "dei:DocumentCreationDate", era))
            retval.DocumentEffectiveDate = New XBRLDataTypes.xbrliDateItemType(getFactValue(instance, "dei:DocumentEffectiveDate", era))
            retval.DocumentPeriodStartDate = New XBRLDataTypes.xbrliDateItemType(getFactValue(instance, "dei:DocumentPeriodStartDate", era))
            retval.DocumentPeriodEndDate = New XBRLDataTypes.xbrliDateItemType(getFactValue(instance, "dei:DocumentPeriodEndDate", era))
            retval.DocumentFiscalYearFocus = New XBRLDataTypes.xbrliGYearItemType(getFactValue(instance, "dei:DocumentFiscalYearFocus", era))
            retval.DocumentFiscalPeriodFocus = New XBRLDataTypes.deiFiscalPeriodItemType(getFactValue(instance, "dei:DocumentFiscalPeriodFocus", era))
            retval.DocumentVersion = New XBRLDataTypes.xbrliNormalizedStringItemType(getFactValue(instance, "dei:DocumentVersion", era))
            retval.DocumentCopyrightInformation = New XBRLDataTypes.xbrliStringItemType(getFactValue(instance, "dei:DocumentCopyrightInformation", era))
            retval.ContainedFileInformationFileName = New XBRLDataTypes.xbrliNormalizedStringItemType(getFactValue(instance, "dei:ContainedFileInformationFileName", era))
            retval.ContainedFileInformationFileDescription = New XBRLDataTypes.xbrliStringItemType(getFactValue(instance, "dei:ContainedFileInformationFileDescription", era))
            retval.ContainedFileInformationFileType = New XBRLDataTypes.xbrliNormalizedStringItemType(getFactValue(instance, "dei:ContainedFileInformationFileType", era))
        End If
        ' This assignment sits after End If, so it runs whatever the lookup returned, and it
        ' passes era in the state tryGetEra left it.
        retval.ContainedFileInformationFileNumber = New XBRLDataTypes.xbrliNormalizedStringItemType(getFactValue(instance, "dei:ContainedFileInformationFileNumber", era))
        Return retval
    End Function

    ''' <summary>
    ''' Fixes every argument of instance.getFactValue except the qualified name and era, so each
    ''' lookup in get uses the same settings. To change those settings for all facts, change this
    ''' one call.
    ''' </summary>
    Private Shared Function getFactValue(instance As classInstance, qName As String, era As classEras.classEra) As String
        ' The arguments Double.PositiveInfinity, three Nothing values, True and False are
        ' forwarded unchanged, and the string result is returned without any checks.
        Return instance.getFactValue(qName, era, Double.PositiveInfinity, Nothing, Nothing, Nothing, True, False)
    End Function

End Class
