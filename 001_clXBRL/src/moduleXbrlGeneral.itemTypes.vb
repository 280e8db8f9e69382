' Converts XBRL schema and instance data into simple .NET values. Typed item wrappers are built
' from optional XML attributes, with a fixed default (empty string, zero or nullDate) when an
' attribute is absent. Filer category enum values are mapped to and from their exact display
' labels, and concept type names are reduced to a small set of simple kinds and display format
' strings. The functions share no state and need no call order. Option Strict Off permits the
' implicit conversions the wrapper calls depend on, since each passes the raw attribute text
' whatever default type the same constructor gets.
Option Strict Off
Option Explicit On

Imports System
Imports System.Collections.Generic
Imports System.Data.SqlClient
Imports System.Dynamic
Imports System.Linq
Imports System.Reflection
Imports System.Windows.Forms
Imports System.Xml
Imports System.Xml.Linq
Imports System.Xml.Schema
Imports clXBRL.ModuleXbrlInstance
Imports libCommon
Imports libCommon.LibGlobals
Imports libCommon.moduleSysEnums
Imports libCommon.moduleSysGeneral
Imports libCommon.ModuleSysUtilities

Partial Public Module moduleXbrlGeneral

#Region "Instance"
    ''' <summary>
    ''' The simple kinds a concept's type reduces to (xbrlConceptTypeToSimpleType).
    ''' </summary>
    Public Enum enumSimpleConceptType
        ''' <summary>
        ''' Being the first member, other has the value 0, so an unassigned variable of this enum
        ''' also reads as other.
        ''' </summary>
        other
        [string]
        monetary
        [date]
        number
        percent
        pure
        [boolean]
    End Enum
#End Region


#Region "XbrlBase"

    ''' <summary>
    ''' Only direct children of the root whose name is element in the namespace that
    ''' xbrlSpec.getXNamespace("xsd") resolves are returned, so nested element declarations are
    ''' skipped. The sequence is lazy, and a document without a root fails when it is called.
    ''' </summary>
    Public Function getConceptElements(xDocument As XDocument) As IEnumerable(Of XElement)
        Return xDocument.Root.Elements(xbrlSpec.getXNamespace("xsd") + "element")
    End Function


    ''' <summary>
    ''' A missing attribute yields a wrapper around an empty string rather than Nothing, so callers
    ''' can read optional attributes without null checks; every wrapper below follows this pattern.
    ''' </summary>
    Public Function xmlGetAttributexbrliStringItemType(a As XAttribute) As XBRLDataTypes.xbrliStringItemType
        If a Is Nothing Then Return New XBRLDataTypes.xbrliStringItemType("") Else Return New XBRLDataTypes.xbrliStringItemType(a.Value)
    End Function

    Public Function xmlGetAttributexbrliIntegerItemType(a As XAttribute) As XBRLDataTypes.xbrliIntegerItemType
        ' An absent attribute gives 0, while a present one hands its text to the same constructor
        ' unchanged.
        If a Is Nothing Then Return New XBRLDataTypes.xbrliIntegerItemType(0) Else Return New XBRLDataTypes.xbrliIntegerItemType(a.Value)
    End Function

    Public Function xmlGetAttributexbrliDoubleItemType(a As XAttribute) As XBRLDataTypes.xbrliDoubleItemType
        ' The default is the Double literal 0.0, so an absent attribute and an explicit "0" give
        ' the same value.
        If a Is Nothing Then Return New XBRLDataTypes.xbrliDoubleItemType(0.0) Else Return New XBRLDataTypes.xbrliDoubleItemType(a.Value)
    End Function

    Public Function xmlGetAttributeXbrlCountryISOCode(a As XAttribute) As XBRLDataTypes.xbrlCountryISOCode
        If a Is Nothing Then Return New XBRLDataTypes.xbrlCountryISOCode("") Else Return New XBRLDataTypes.xbrlCountryISOCode(a.Value)
    End Function

    Public Function xmlGetAttributeXbrlCountryCurrencyCode(a As XAttribute) As XBRLDataTypes.xbrlCountryCurrencyCode
        If a Is Nothing Then Return New XBRLDataTypes.xbrlCountryCurrencyCode("") Else Return New XBRLDataTypes.xbrlCountryCurrencyCode(a.Value)
    End Function

    Public Function xmlGetAttributedeiLegalEntityIdentifierItemType(a As XAttribute) As XBRLDataTypes.deiLegalEntityIdentifierItemType
        If a Is Nothing Then Return New XBRLDataTypes.deiLegalEntityIdentifierItemType("") Else Return New XBRLDataTypes.deiLegalEntityIdentifierItemType(a.Value)
    End Function

    Public Function xmlGetAttributeXbrlSocialSecurityNumberItemType(a As XAttribute) As XBRLDataTypes.xbrlSocialSecurityNumberItemType
        If a Is Nothing Then Return New XBRLDataTypes.xbrlSocialSecurityNumberItemType("") Else Return New XBRLDataTypes.xbrlSocialSecurityNumberItemType(a.Value)
    End Function

    Public Function xmlGetAttributeXbrlStateEINItemType(a As XAttribute) As XBRLDataTypes.xbrlStateEINItemType
        If a Is Nothing Then Return New XBRLDataTypes.xbrlStateEINItemType("") Else Return New XBRLDataTypes.xbrlStateEINItemType(a.Value)
    End Function

    Public Function xmlGetAttributexbrliDateItemType(a As XAttribute) As XBRLDataTypes.xbrliDateItemType
        ' An absent date becomes moduleSysGeneral.nullDate. A present one is passed through CObj,
        ' so its text arrives typed as Object instead of String as in the other wrappers.
        If a Is Nothing Then Return New XBRLDataTypes.xbrliDateItemType(moduleSysGeneral.nullDate) Else Return New XBRLDataTypes.xbrliDateItemType(CObj(a.Value))
    End Function

    Public Function xmlGetAttributexbrliGMonthDayItemType(a As XAttribute) As XBRLDataTypes.xbrliGMonthDayItemType
        If a Is Nothing Then Return New XBRLDataTypes.xbrliGMonthDayItemType("") Else Return New XBRLDataTypes.xbrliGMonthDayItemType(a.Value)
    End Function

    Public Function xmlGetAttributedeiNineDigitItemType(a As XAttribute) As XBRLDataTypes.deiNineDigitItemType
        If a Is Nothing Then Return New XBRLDataTypes.deiNineDigitItemType("") Else Return New XBRLDataTypes.deiNineDigitItemType(a.Value)
    End Function

    Public Function xmlGetAttributeXbrlCikNumber(a As XAttribute) As XBRLDataTypes.xbrlCikNumberItemType
        ' Unlike the other identifier wrappers, a missing CIK number defaults to 0 rather than an
        ' empty string.
        If a Is Nothing Then Return New XBRLDataTypes.xbrlCikNumberItemType(0) Else Return New XBRLDataTypes.xbrlCikNumberItemType(a.Value)
    End Function

    Public Function xmlGetAttributeXbrlYesNoItemType(a As XAttribute) As XBRLDataTypes.xbrlYesNoItemType
        If a Is Nothing Then Return New XBRLDataTypes.xbrlYesNoItemType("") Else Return New XBRLDataTypes.xbrlYesNoItemType(a.Value)
    End Function

#End Region

    'Gettting and settings enum from and to string functions must be defined respectively in each
    'concrete implementation of Xbrl in files with name moduleXbrlGeneral.
    Public Function filerCategoryItemTypeToValue(filerCategoryItemType As enumFilerCategoryItemType) As Object
        ' The labels here must stay identical to those tested in filerCategoryItemTypeFromValue so
        ' that a round trip restores the enum, e.g. NonacceleratedFiler gives "Non-accelerated
        ' Filer", which maps back to NonacceleratedFiler. Any other member, unknown included,
        ' returns Nothing.
        Select Case filerCategoryItemType
            Case enumFilerCategoryItemType.LargeAcceleratedFiler
                Return "Large Accelerated Filer"
            Case enumFilerCategoryItemType.AcceleratedFiler
                Return "Accelerated Filer"
            Case enumFilerCategoryItemType.NonacceleratedFiler
                Return "Non-accelerated Filer"
            Case enumFilerCategoryItemType.SmallerReportingCompany
                Return "Smaller Reporting Company"
            Case enumFilerCategoryItemType.SmallerReportingAcceleratedFiler
                Return "Smaller Reporting Accelerated Filer"
            Case Else
                Return Nothing
        End Select
    End Function

    Public Function filerCategoryItemTypeFromValue(value As String) As enumFilerCategoryItemType
        ' Nothing and "" both give unknown, as does any text that is not exactly one of the five
        ' labels, e.g. "Accelerated filer " with a trailing space.
        If String.IsNullOrEmpty(value) Then Return enumFilerCategoryItemType.unknown
        Select Case value
            Case "Large Accelerated Filer"
                Return enumFilerCategoryItemType.LargeAcceleratedFiler
            Case "Accelerated Filer"
                Return enumFilerCategoryItemType.AcceleratedFiler
            Case "Non-accelerated Filer"
                Return enumFilerCategoryItemType.NonacceleratedFiler
            Case "Smaller Reporting Company"
                Return enumFilerCategoryItemType.SmallerReportingCompany
            Case "Smaller Reporting Accelerated Filer"
                Return enumFilerCategoryItemType.SmallerReportingAcceleratedFiler
            Case Else
                Return enumFilerCategoryItemType.unknown
        End Select
    End Function

    ''' <summary>
    ''' Only the local name is compared and the namespace is ignored, so {any
    ''' namespace}monetaryItemType gives monetary. A type of Nothing fails on the Name access.
    ''' </summary>
    Public Function xbrlConceptTypeToSimpleType(type As XmlQualifiedName) As enumSimpleConceptType

        Select Case type.Name
            Case "string"
                Return enumSimpleConceptType.string
            Case "textBlockItemType"
                Return enumSimpleConceptType.string
            Case "nineDigitItemType"
                Return enumSimpleConceptType.string
            Case "monetaryItemType"
                Return enumSimpleConceptType.monetary
            ' A year-month type counts as a date kind here, alongside the full date.
            Case "date"
                Return enumSimpleConceptType.date
            Case "gYearMonthItemType"
                Return enumSimpleConceptType.date
            ' Integer, double, decimal and positive-integer types all collapse into number, so
            ' callers cannot tell integral from fractional values by this result.
            Case "integer"
                Return enumSimpleConceptType.number
            Case "double"
                Return enumSimpleConceptType.number
            Case "integerItemType"
                Return enumSimpleConceptType.number
            Case "decimalItemType"
                Return enumSimpleConceptType.number
            Case "positiveIntegerItemType"
                Return enumSimpleConceptType.number
            ' Interest rates are treated as percentages, while pure ratios keep their own kind.
            Case "percentItemType"
                Return enumSimpleConceptType.percent
            Case "interestRateItemType"
                Return enumSimpleConceptType.percent
            Case "pureItemType"
                Return enumSimpleConceptType.pure
            Case "booleanItemType"
                Return enumSimpleConceptType.boolean
            Case "boolean"
                Return enumSimpleConceptType.boolean
            Case Else
                Return enumSimpleConceptType.other
        End Select

    End Function

    ''' <summary>
    ''' This overload compares the whole prefixed text, so the result depends on the prefix the
    ''' schema used: "xbrli:monetaryItemType" gives monetary, but "monetaryItemType" or another
    ''' prefix gives other. It also accepts "xs:date" and "xbrli:double", which the QName overload
    ''' covers only through their local names.
    ''' </summary>
    Public Function xbrlConceptTypeToSimpleType(type As String) As enumSimpleConceptType

        Select Case type
            Case "xbrli:string"
                Return enumSimpleConceptType.string
            Case "nonnum:textBlockItemType"
                Return enumSimpleConceptType.string
            Case "us-types:nineDigitItemType"
                Return enumSimpleConceptType.string
            Case "xbrli:monetaryItemType"
                Return enumSimpleConceptType.monetary
            Case "xbrli:date"
                Return enumSimpleConceptType.date
            Case "xbrli:gYearMonthItemType"
                Return enumSimpleConceptType.date
            Case "xs:date"
                Return enumSimpleConceptType.date
            Case "xbrli:integer"
                Return enumSimpleConceptType.number
            Case "num:double"
                Return enumSimpleConceptType.number
            Case "xbrli:integerItemType"
                Return enumSimpleConceptType.number
            Case "xbrli:decimalItemType"
                Return enumSimpleConceptType.number
            Case "xbrli:double"
                Return enumSimpleConceptType.number
            Case "xbrli:positiveIntegerItemType"
                Return enumSimpleConceptType.number
            Case "num:percentItemType"
                Return enumSimpleConceptType.percent
            Case "us-types:interestRateItemType"
                Return enumSimpleConceptType.percent
            Case "xbrli:pureItemType"
                Return enumSimpleConceptType.pure
            Case "xbrli:booleanItemType"
                Return enumSimpleConceptType.boolean
            Case "us-types:boolean"
                Return enumSimpleConceptType.boolean
            Case Else
                Return enumSimpleConceptType.other
        End Select


    End Function

    ''' <summary>
    ''' Maps a prefixed type name to a display format string, where "" means no format. Visual Basic
    ''' cases do not fall through, so a Case with no body leaves format empty instead of taking the
    ''' next case's value.
    ''' </summary>
    Public Function xbrlConceptTypeToFormat(type As String) As String

        Dim format As String = ""

        Select Case type
            Case "xbrli:string"
            Case "nonnum:domainItemType"
            Case "xbrli:monetaryItemType"
                ' "C" is the .NET standard currency format, so 1234.5 shows with the current
                ' culture's currency symbol and two decimals.
                format = "C"
            Case "num:areaItemType"
            Case "nonnum:textBlockItemType"
            Case "xbrli:date"
                ' "d" is the .NET short date pattern, whose exact layout depends on the current
                ' culture.
                format = "d"
            Case "xbrli:integer"
                ' This returns immediately with a year pattern for plain integers, instead of
                ' setting format and reaching the final Return.
                Return "yyyy"
            Case "num:double"
            Case "xbrli:integerItemType"
            Case "xbrli:decimalItemType"
            Case "num:percentItemType"
                ' "P" multiplies by 100 before showing the percent sign, so a stored 0.05 displays
                ' as 5% with culture-dependent decimals.
                format = "P"
            Case "xbrli:durationItemType"
            Case "us-types:perUnitItemType"
            Case "xbrli:double"
            Case "us-types:nineDigitItemType"
                ' Each # is an optional digit, so leading zeros are dropped: 012345678 shows as
                ' 12345678.
                format = "#########"
            Case "num:volumeItemType"
            Case "us-types:authorizedUnlimitedItemType"
            Case "xbrli:gYearMonthItemType"
                ' "y" is the .NET year-month pattern, showing month and year in the current
                ' culture.
                format = "y"
            Case "us-types:extensibleListItemType"
            Case "num:energyItemType"
            Case "num:massItemType"
            Case "us-types:flowItemType"
            Case "xbrli:booleanItemType"
                ' "True/False" and "Yes/No" are not .NET ToString specifiers; they match named
                ' formats of the Visual Basic Format function.
                format = "True/False"
            Case "xbrli:positiveIntegerItemType"
            Case "us-types:distributionsReceivedApproach"
            ' Because of the no-fall-through rule, interest rates and the investment types listed
            ' after them get no format here. Only investmentPledgedItemType receives "C".
            Case "us-types:interestRateItemType"
            Case "us-types:investmentOnLoanForShortSalesItemType"
            Case "us-types:restrictedInvestmentItemType"
            Case "us-types:investmentPledgedItemType"
                format = "C"
            Case "us-types:boolean"
                format = "Yes/No"
            Case "us-types:MalpracticeInsurance-OccurrenceOrClaims-madeItemType"
            Case "us-types:threeDigitItemType"
                ' Three-digit codes return "###" directly, which also drops leading zeros, e.g. 7
                ' shows as "7".
                Return "###"
            Case "us-types:fundedStatusItemType"
            Case "us-types:surchargeItemType"
            Case "us-types:zoneStatusItemType"
            Case "us-types:fundingImprovementAndRehabilitationPlanItemType"
            Case "xs:date"
                ' This gives the same short date pattern as "xbrli:date", returning at once.
                Return "d"
            Case "us-types:forfeitureMethod"
            ' Unlisted type names land here and leave format as "", so the caller receives no
            ' format.
            Case Else
        End Select

        ' Reached by every case that did not return early, carrying either the assigned format or
        ' the initial empty string.
        Return format

    End Function

End Module
