Imports System.Drawing
Imports System.Windows.Forms
Imports System.Xml.Linq
Imports clGlobals
Imports clUtilities
Imports clXBRL
Imports libCommon.classUnits
Imports libCommon.moduleEnumExtensions
Imports libCommon.moduleExtensions
Imports libCommon.moduleSysGeneral

Public Module moduleInstance

    Public iFactTiny As Image
    Public industryClassifications As classIndustryClassifications
    Public tvErasColumn0Width As Integer = 100
    Public tvEraAvailableTitleWidth As Integer = 100

    Public minEraTitleWidthInTwips As Integer = 720
    Public maxEraTitleWidthInTwips As Integer = 5040

    Public defaultIndentInTwips As Double = -75
    Public defaultMarginInTwips As Double = 75
    Public defaultCurrencySpacingInTwips As Integer = 15

    Public DEFAULT_CURRENCY_DECIMALS As Double = 0
    Public DEFAULT_PERCENT_DECIMALS As Double = 2

    Public defaultDimensionFlagXAttribute As XAttribute = New XAttribute(applicationNamespace + "dimensionFlag", "0")

    Public Sub initializeIndustryClassifications()
        industryClassifications = New classIndustryClassifications
    End Sub

    Public Function getPeriodSpanTitle(ByVal era As classEras.classEra, ByVal terse As Boolean) As String

        ' A Year span reads "FY" only on eras without a parent. Child eras show the first letter,
        ' "Y".
        If era.parent Is Nothing Then
            If terse Then
                Select Case era.periodSpan
                    Case enumPeriodSpan.moment
                        Return "∞"
                    Case enumPeriodSpan.Year
                        Return "FY"
                    Case Else
                        ' Terse titles use the first letter of the enum name in upper case, while
                        ' Instant always shows "∞".
                        Return era.periodSpan.ToString.Substring(0, 1).ToUpper
                End Select
            Else
                Return uppercaseFirstLetter(era.periodSpan.ToString)
            End If
        Else
            If terse Then
                If era.periodSpan = enumPeriodSpan.moment Then
                    Return "∞"
                Else
                    Return era.periodSpan.ToString.Substring(0, 1).ToUpper
                End If
            Else
                Return uppercaseFirstLetter(era.periodSpan.ToString)
            End If
        End If

    End Function

    Public Function tryGuessDecimals(ByRef decimals As Double, ByVal fact As classFacts.classFact) As Boolean

        ' A fact needs a unit and a numeric value; otherwise decimals is NaN and the caller gets
        ' False.
        If IsNothing(fact.unit) OrElse Not IsNumeric(fact.value) Then
            decimals = Double.NaN
            Return False
        End If

        Dim factValue As Decimal = CType(fact.value, Decimal)
        ' Sign does not affect precision, so only the magnitude is examined.
        factValue = Math.Abs(factValue)

        Dim ipFactValue As Decimal = Math.Floor(factValue)
        Dim dpFactValue As Decimal = factValue - ipFactValue

        If dpFactValue = 0 Then

            If ipFactValue = 0 Then
                decimals = 0
                Return True
            End If

            Dim ipl As Integer = Math.Floor(Math.Log10(CType(ipFactValue, Double)))

            For i = 0 To ipl + 1
                ' Finds the smallest power of ten where truncating changes the value, and sets
                ' decimals to one minus that power. For 1200, i = 3 gives 1000, so decimals = -2.
                ' For 1234, i = 1 gives 1230, so decimals = 0. The range runs one power past the
                ' leading digit, so for 1000, i = 4 gives 0, so decimals = -3.
                If CDec(Math.Floor(CType(ipFactValue, Double) / (10 ^ i)) * (10 ^ i)) <> factValue Then
                    decimals = -i + 1
                    Exit For
                End If
            Next
        Else
            ' The "0." prefix takes two characters, so what is left is the count of fractional
            ' digits. For 12.5 the part is "0.5", giving 1.
            decimals = dpFactValue.ToString.Length - 2
        End If
        Return True

    End Function

    Private Sub SurroundingSub()

        Dim num As Double = CDbl(0.0012345678)
        Dim log10 As Double = Math.Floor(Math.Log10(Math.Abs(num)))
        Dim value = num / Math.Pow(10, log10)

    End Sub

    ''' <summary>
    ''' Gets the XbrlName value of the specified attribute.
    ''' </summary>
    ''' <param name="xa">Attribute to be read</param>
    ''' <param name="instance">Instance containing the value of the attribute</param>
    ''' <param name="default">Default value if the attribute or the value does not exists</param>
    Public Function xmlGetAttributesXbrlName(ByRef xa As XAttribute, Optional instance As classInstance = Nothing, Optional ByVal [default] As classXbrlName = Nothing, Optional ByVal throwException As Boolean = True) As classXbrlName

        If xa Is Nothing Then
            ' A missing attribute yields the caller's default, which is Nothing unless one is
            ' given.
            Return [default]
        Else
            Dim prefixedName As classXbrlName = New classXbrlName(xa.Value)
            If instance IsNot Nothing Then
                ' Verification only happens when an instance is supplied. throwException decides
                ' whether a failed check raises or is tolerated.
                instance.verify(prefixedName, throwException)
            End If
            Return prefixedName
        End If

    End Function

    ''' <summary>
    ''' Gets the XbrlName value of the specified attribute.
    ''' </summary>
    ''' <param name="xe">Element whose attribute is to be read</param>
    ''' <param name="xnAttribute">XName of an attribute</param>
    ''' <param name="instance">Instance containing the value of the attribute</param>
    ''' <param name="default">Default value if the attribute or the value does not exists</param>
    Public Function xmlGetAttributesXbrlName(ByRef xe As XElement, ByVal xnAttribute As XName, Optional instance As classInstance = Nothing, Optional ByVal [default] As classXbrlName = Nothing, Optional ByVal throwException As Boolean = True) As classXbrlName

        Dim xa As XAttribute = xe.Attribute(xnAttribute)
        Return moduleInstance.xmlGetAttributesXbrlName(xa, instance, [default], throwException)

    End Function


    ''' <summary>
    ''' Sets the value of the attribute. If value Is equal to the value to set to nothing then the attribute Is removed from the element.
    ''' </summary>
    ''' <param name="xe">Element whose attribute is to be set</param>
    ''' <param name="attributeName">XName of an attribute</param>
    ''' <param name="value">Value to be set</param>
    ''' <param name="setThisValueToNothing">Default (if value equals this value Then the attribute Is removed from the element)</param>
    Public Sub xmlSetAttributeXbrlName(ByRef xe As XElement, ByVal attributeName As XName, ByVal value As classXbrlName, Optional ByVal setThisValueToNothing As classXbrlName = Nothing)

        ' SetAttributeValue with Nothing removes the attribute. A value equal to the default is
        ' therefore not written at all.
        If objectsEqual(value, setThisValueToNothing) Then
            xe.SetAttributeValue(attributeName, Nothing)
        Else
            xe.SetAttributeValue(attributeName, value.ToString)
        End If

    End Sub

    Public Sub changeContractEditMode(ByVal mode As classWbContracts.enumMode)

        ' A module has no instance, so listeners always receive Nothing as the sender.
        RaiseEvent contractEditModeChanged(Nothing, mode)

    End Sub

    Public Event contractEditModeChanged As EventHandler(Of classWbContracts.enumMode)

    Public Function getLineItems(ByVal statement As classStatements.classStatement, ByVal xbrl As classXbrl, ByVal preLink As classXbrlLinkbase.classXbrlLink) As List(Of classLineItem)

        Dim lineItems As New List(Of classLineItem)
        Dim rowIndex As Integer = 0
        Dim children As List(Of classXbrlLinkbase.classXbrlLink.classXbrlArc) = Nothing

        Dim con As classXbrlSchema.classXbrlConcept = Nothing
        Dim rootArcs As List(Of classXbrlLinkbase.classXbrlLink.classXbrlArc) = preLink.getRootArcs(True)
        ' A lone hypercube root holds the real rows under a child item whose locator contains
        ' "LineItem". If several children match, the last one wins.
        If rootArcs.Count = 1 AndAlso xbrl.tryGetConcept(con, preLink, rootArcs(0).[to]) AndAlso con.substitutionGroup.Name = "hypercubeItem" AndAlso Not IsNothing(rootArcs(0).children) Then
            For Each arc In rootArcs(0).children
                If xbrl.tryGetConcept(con, preLink, arc.[to]) AndAlso con.substitutionGroup.Name = "item" AndAlso arc.[to].IndexOf("LineItem", 0, StringComparison.OrdinalIgnoreCase) <> -1 Then
                    children = arc.children
                End If
            Next

        End If
        ' Without that hypercube layout, every root arc becomes a top-level row.
        If IsNothing(children) Then children = rootArcs

        For Each arc In children
            moduleInstance.loadLineItemList(statement, xbrl, preLink, arc, rowIndex, 0, lineItems)
        Next
        Return lineItems

    End Function

    ''' <summary>
    ''' Builds rows depth-first, parent before children. rowIndex is ByRef and shared across the
    ''' recursion, so rows are numbered consecutively in output order. level is the nesting depth,
    ''' stored as text on the line item.
    ''' </summary>
    Private Sub loadLineItemList(ByVal statement As classStatements.classStatement, ByVal xbrl As classXbrl, ByVal preLink As classXbrlLinkbase.classXbrlLink, ByVal arc As classXbrlLinkbase.classXbrlLink.classXbrlArc, ByRef rowIndex As Integer, ByVal level As Integer, ByRef lineItems As List(Of classLineItem))

        Dim loc As classXbrlLinkbase.classXbrlLink.classXbrlLocs.classXbrlLoc = Nothing
        If preLink.locs.tryGetLoc(loc, arc.to) Then

            Dim name As classXbrlName = Nothing

            statement.statements.instance.tryGetXbrlName(name, loc.href, xbrl, xbrl.xbrlSchema.uri, False, False)

            Dim lineItem = New classLineItem(statement, name, Nothing, New libCommon.classLines(0, 0, libCommon.moduleSysEnums.enumAlignment.HAlignDefault, libCommon.moduleSysEnums.enumAlignment.VAlignBottom, True), rowIndex, Nothing, CStr(level), Nothing, Nothing, 0, 0, False, False, libCommon.moduleWbGeneral.enumWsHideZero.none, Nothing, libCommon.enumWsValueType.blank, 0, 0, 0, libCommon.moduleSysEnums.enumAlignment.VAlignBottom Or libCommon.moduleSysEnums.enumAlignment.HAlignLeft, libCommon.moduleSysEnums.enumAlignment.VAlignBottom Or libCommon.moduleSysEnums.enumAlignment.HAlignRight, Nothing, Nothing, Nothing, libCommon.enumWsFormatSettings.none)
            lineItem.preferredLabel = arc.preferredLabel
            rowIndex += 1
            lineItems.Add(lineItem)

            If arc.children IsNot Nothing Then
                For Each a In arc.children
                    loadLineItemList(statement, xbrl, preLink, a, rowIndex, level + 1, lineItems)
                Next
            End If

        Else
            ' An arc whose locator cannot be resolved aborts the whole list rather than being
            ' skipped.
            Throw New locatorLabelNotFoundException(arc.to)
        End If


    End Sub

End Module
