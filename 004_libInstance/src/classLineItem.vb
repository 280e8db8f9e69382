' Represents one worksheet row bound to a statement, a concept name and a unit. Its header and
' definition labels, value type, lock state and numeric flag are all derived on each read from the
' concept and unit found in the statement's instance. State is persisted through xElement: the
' getter serializes attributes into a new lineItem element, and the setter parses them back. The
' constructors and clone rely on that round trip. classFactKey and uniqueEqualityComparer both
' identify rows by the same concept-and-unit pair, so facts and line items can be matched on it.
Imports clXBRL
Imports libCommon
Imports libInstance.moduleInstance
Imports System.Xml.Linq
Imports Humanizer
Imports System.Drawing
Imports System.Globalization
Imports FarPoint.Win.Spread.Model
Imports FarPoint.Win.Spread
Imports System.ComponentModel
Imports libEdgar

Public Class classLineItem
    Inherits classWsRow


    ''' <summary>
    ''' Origin of a line item's concept, as held by classEditLineItem.source.
    ''' </summary>
    Public Enum enumSource
        us_gaap
        custom
    End Enum

    ''' <summary>
    ''' Writing this field directly, as the constructors and the unitId setter do, skips the change
    ''' notification that the unit property raises.
    ''' </summary>
    Public _unit As classUnits.classUnit

    Private _wsFont As classWsFont

    Public Property statement As classStatements.classStatement
    Public Property xbrlName As classXbrlName
    Public Property preferredLabel As String

    ''' <summary>
    ''' Read from the instance on every access using label order 1 and the preferred label role,
    ''' falling back to the text {missing}. The setter does not keep the value; it only raises the
    ''' notification so bound views re-read the label.
    ''' </summary>
    Public Overrides Property header As String
        Get
            Dim headerOut As String = Nothing
            If statement.statements.instance.tryGetLabel(headerOut, xbrlName, 1, preferredLabel, Nothing, True) Then
                Return headerOut
            Else
                Return "{missing}"
            End If
        End Get
        Set(value As String)
            Me.notifyPropertyChanged("header")
        End Set
    End Property
    ''' <summary>
    ''' Uses the concept's documentation-role label and returns Nothing when none is found.
    ''' </summary>
    Public Overrides Property definition As String
        Get
            Dim definitionOut As String = Nothing
            If statement.statements.instance.tryGetLabel(definitionOut, xbrlName, 1, xbrlSpec.getXNamespace("roleDocumentation").NamespaceName, Nothing, False) Then
                Return definitionOut
            Else
                Return Nothing
            End If
        End Get
        Set(value As String)
        End Set
    End Property
    ''' <summary>
    ''' Computed from the concept and unit on every read, so an assigned value is not kept.
    ''' </summary>
    Public Overrides Property wsValueType As enumWsValueType
        Get
            Return getLineItemWsValueType(Me)
        End Get
        Set(value As enumWsValueType)
        End Set
    End Property


    ''' <summary>
    ''' Looked up through the instance on every read and Nothing when the name is unknown. isLocked,
    ''' getLineItemWsValueType and getTooltip dereference it, so they need a resolvable concept.
    ''' </summary>
    Public ReadOnly Property concept As classConcepts.classConcept
        Get
            Dim conceptOut As classConcepts.classConcept = Nothing
            If statement.statements.instance.tryGetConcept(conceptOut, Me.xbrlName, True) Then Return conceptOut
            Return Nothing
        End Get
    End Property

    Public Property unit As classUnits.classUnit
        Get
            Return _unit
        End Get
        Set(value As classUnits.classUnit)
            _unit = value
            Me.notifyPropertyChanged("unit")
        End Set
    End Property
    ''' <summary>
    ''' Any assigned unit makes the row numeric, whatever the concept type.
    ''' </summary>
    Public Overrides ReadOnly Property isNumeric() As Boolean
        Get
            Return Not IsNothing(unit)
        End Get
    End Property
    Public Overrides ReadOnly Property formulaObject As Object
        Get
            Return Me.concept.xbrlName
        End Get
    End Property
    ''' <summary>
    ''' The setter resolves the id in the instance, filling _unit by reference. It clears the unit
    ''' when the lookup fails and raises no change notification.
    ''' </summary>
    Public Property unitId As String
        Get
            If unit Is Nothing Then Return Nothing
            Return unit.id
        End Get
        Set(value As String)
            If statement.statements.instance.tryGetUnit(_unit, value, False) Then
            Else : _unit = Nothing
            End If
        End Set
    End Property
    ''' <summary>
    ''' This property and isCurrencySignVisible read and write the same hideSign bit, inverted from
    ''' each other, and leave other format flags untouched. Example: with hideSign set, this returns
    ''' True and isCurrencySignVisible returns False; setting isCurrencySignVisible to True clears
    ''' the bit, and both values flip.
    ''' </summary>
    Public Property currencySignIsHidden As Boolean
        Get
            Return ((wsFormatSettings And enumWsFormatSettings.hideSign) <> 0)
        End Get
        Set(value As Boolean)
            If value Then wsFormatSettings = wsFormatSettings Or enumWsFormatSettings.hideSign Else wsFormatSettings = wsFormatSettings And (Not enumWsFormatSettings.hideSign)
        End Set
    End Property
    Public Property isCurrencySignVisible As Boolean
        Get
            Return Not ((wsFormatSettings And enumWsFormatSettings.hideSign) <> 0)
        End Get
        Set(value As Boolean)
            If value Then wsFormatSettings = wsFormatSettings And (Not enumWsFormatSettings.hideSign) Else wsFormatSettings = wsFormatSettings Or enumWsFormatSettings.hideSign
        End Set
    End Property

    ''' <summary>
    ''' The getter builds a new element on every call, so edits to the returned element do not
    ''' change the item; the setter parses the attributes back into this item.
    ''' </summary>
    Public Property xElement As XElement
        Get
            Dim xe = New XElement(applicationNamespace + "lineItem")
            Me.setXAttributes(xe)

            Return xe
        End Get
        Set(value As XElement)
            Me.getXAttributes(value)
        End Set
    End Property

    ''' <summary>
    ''' statement must be assigned before xElement, because parsing resolves the concept name and
    ''' the unit through statement.statements.instance.
    ''' </summary>
    Public Sub New(lineItemToClone As classLineItem)
        Me.statement = lineItemToClone.statement
        Me.xElement = lineItemToClone.xElement
    End Sub
    Public Sub New(statement As classStatements.classStatement, xElement As XElement)
        Me.statement = statement
        Me.xElement = xElement
    End Sub

    ''' <summary>
    ''' Builds a row from explicit formatting options. wsFormatSettings defaults to hideSign, so the
    ''' currency sign starts hidden.
    ''' </summary>
    Public Sub New(statement As classStatements.classStatement, xbrlName As classXbrlName, unit As classUnits.classUnit, lines As classLines, rowIndex As Integer, Optional cellPadding As CellPadding = Nothing, Optional header As String = Nothing, Optional definition As String = Nothing, Optional cultureInfo As CultureInfo = Nothing, Optional decimals As Double = 0, Optional level As Integer = 0, Optional isLocked As Boolean = False, Optional hasAlert As Boolean = False, Optional hideZero As moduleWbGeneral.enumWsHideZero = Nothing, Optional wsFont As classWsFont = Nothing, Optional wsValueType As enumWsValueType = Nothing, Optional margin As Integer = 0, Optional headerIndentInTwips As Integer = 0, Optional valueIndentInTwips As Integer = 0, Optional headerAlignment As moduleSysEnums.enumAlignment = moduleSysEnums.enumAlignment.HAlignLeft Or moduleSysEnums.enumAlignment.VAlignMiddle, Optional valueAlignment As moduleSysEnums.enumAlignment = moduleSysEnums.enumAlignment.HAlignRight Or moduleSysEnums.enumAlignment.VAlignBottom, Optional forecolor As Color = Nothing, Optional backcolor As Color = Nothing, Optional calculation As String = Nothing, Optional wsFormatSettings As enumWsFormatSettings = enumWsFormatSettings.hideSign)
        MyBase.New(statement, lines, rowIndex, cellPadding, header, definition, cultureInfo, decimals, level, isLocked, hasAlert, hideZero, wsFont, wsValueType, margin, headerIndentInTwips, valueIndentInTwips, headerAlignment, valueAlignment, forecolor, backcolor, calculation, wsFormatSettings)
        Me.statement = statement
        Me.xbrlName = xbrlName
        _unit = unit
    End Sub


    ''' <summary>
    ''' Writes the base row attributes, then the concept name, unit id and lines in the application
    ''' namespace; getXAttributes reads the same attribute names back.
    ''' </summary>
    Public Overrides Sub setXAttributes(ByRef xe As XElement)
        MyBase.setXAttributes(xe)
        xmlSetAttributeXbrlName(xe, applicationNamespace + "concept", xbrlName, Nothing)
        xmlSetAttributeString(xe, applicationNamespace + "unitId", unitId, "")
        xmlSetAttributeLines(xe, applicationNamespace + "lines", Me.lines, True)
    End Sub
    Public Overrides Sub getXAttributes(ByRef xe As XElement)
        MyBase.getXAttributes(xe)
        ' Assigns the backing field of xbrlName, resolving the name against the statement's
        ' instance.
        _xbrlName = xmlGetAttributesXbrlName(xe.Attribute(applicationNamespace + "concept"), statement.statements.instance, Nothing, True)
        ' Goes through the unitId setter, so the id is looked up as a unit in the instance.
        unitId = xmlGetAttributeString(xe.Attribute(applicationNamespace + "unitId"), "")
        Me.lines = xmlGetAttributeLines(xe.Attribute(applicationNamespace + "lines"), Nothing)
    End Sub


    ''' <summary>
    ''' Pairs a concept with a unit so that a fact and a line item sharing both compare equal and
    ''' hash alike, which lets facts be matched to rows through dictionaries.
    ''' </summary>
    Public Class classFactKey
        Public Property concept As classConcepts.classConcept
        Public Property unit As classUnits.classUnit
        Public Sub New(fact As classFacts.classFact)
            concept = fact.concept
            unit = fact.unit
        End Sub
        Public Sub New(lineItem As classLineItem)
            concept = lineItem.concept
            unit = lineItem.unit
        End Sub

        Public Overrides Function Equals(obj As Object) As Boolean
            Dim istFactKey As classFactKey = obj
            Return Object.Equals(concept, istFactKey.concept) AndAlso Object.Equals(unit, istFactKey.unit)
        End Function
        Public Overrides Function GetHashCode() As Integer
            Return concept.GetHashCode Xor classUnits.classUnit.GetHashCode(unit)
        End Function
    End Class
    ''' <summary>
    ''' Built from a fresh xElement, so the copy shares the statement but not an element.
    ''' </summary>
    Public Function clone() As classLineItem
        Return New classLineItem(statement, xElement)
    End Function

    ''' <summary>
    ''' A numeric row qualifies as an argument of the result row only when its concept differs from
    ''' the result's and the units are equal. For example, a row with the result's concept is
    ''' refused, as is a row with another concept in a different unit. resultWsRow is cast to
    ''' classLineItem. For a non-numeric row, Nothing converts to False.
    ''' </summary>
    Public Overrides Function canBeAnArgument(resultWsRow As classWsRow) As Boolean
        If isNumeric Then
            Dim resultLineItem As classLineItem = resultWsRow
            Return Not Object.Equals(Me.concept, resultLineItem.concept) AndAlso Object.Equals(Me.unit, resultLineItem.unit)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Applies the same concept-and-unit equality as classFactKey, for collections of line items
    ''' that should hold one entry per pair.
    ''' </summary>
    Public Class uniqueEqualityComparer
        Inherits EqualityComparer(Of classLineItem)

        Public Overrides Function Equals(ByVal x As classLineItem, ByVal y As classLineItem) As Boolean
            Return Object.Equals(x.concept, y.concept) AndAlso Object.Equals(x.unit, y.unit)
        End Function

        Public Overrides Function GetHashCode(ByVal lineItem As classLineItem) As Integer
            Return lineItem.concept.GetHashCode Xor classUnits.classUnit.GetHashCode(lineItem.unit)
        End Function
    End Class
    ''' <summary>
    ''' A row whose concept is abstract reads as locked whatever the stored flag says; the setter
    ''' changes only the base flag.
    ''' </summary>
    Public Overrides Property isLocked As Boolean
        Get
            Return concept.isAbstract OrElse MyBase.isLocked
        End Get
        Set(value As Boolean)
            MyBase.isLocked = value
        End Set
    End Property
    ''' <summary>
    ''' Checks run in order. An abstract concept yields Nothing, the enum's default value. Then the
    ''' monetary, shares and string item types are matched by name, and only after that is the unit
    ''' consulted. A unit without a divide gives text when it has no measures and currency when its
    ''' first measure is a currency. A divide unit gives currency for a currency numerator and
    ''' number otherwise, so currency per share becomes currency. Any other case returns Nothing.
    ''' </summary>
    Public Shared Function getLineItemWsValueType(lineItem As classLineItem) As enumWsValueType
        If lineItem.concept.isAbstract Then Return Nothing
        If lineItem.concept.type.Name = "monetaryItemType" Then Return enumWsValueType.currency
        If lineItem.concept.type.Name = "sharesItemType" Then Return enumWsValueType.number
        If lineItem.concept.type.Name = "stringItemType" Then Return enumWsValueType.text
        If IsNothing(lineItem.unit.divide) Then
            If IsNothing(lineItem.unit.measures) OrElse lineItem.unit.measures.Count = 0 Then Return enumWsValueType.text
            If lineItem.unit.measures.First.isCurrency Then Return enumWsValueType.currency
        Else
            If lineItem.unit.divide.unitNumeratorMeasure.isCurrency Then Return enumWsValueType.currency
            Return enumWsValueType.number
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Invalidates the worksheet row at rowIndex so the grid repaints it.
    ''' </summary>
    Public Sub refresh()
        Me.worksheet.ws.Rows(Me.rowIndex).Invalidate()
    End Sub

    ''' <summary>
    ''' Builds a prefix of resource icons for a locked row, a debit or credit balance and a
    ''' calculated row, adding a word after each icon when image descriptions are enabled. It then
    ''' passes the prefix, with header, definition, decimals and concept type, to the shared tooltip
    ''' formatter.
    ''' </summary>
    Public Overrides Function getTooltip() As String
        Dim toolTipText = ""
        If isLocked Then
            toolTipText += "<img src='res://locked'> "
            If moduleSysGeneral.tooltips.showImageDescriptions Then toolTipText += "locked"
        End If
        If concept.balance = enumConceptBalance.debit Then
            toolTipText += "<img src='res://debit'> "
            If moduleSysGeneral.tooltips.showImageDescriptions Then toolTipText += "debit"
        ElseIf concept.balance = enumConceptBalance.credit Then
            toolTipText += "<img src='res://credit'> "
            If moduleSysGeneral.tooltips.showImageDescriptions Then toolTipText += "credit"
        End If
        If isCalculated Then
            toolTipText += "<img src='res://calculated'>"
            If moduleSysGeneral.tooltips.showImageDescriptions Then toolTipText += "calculated"
        End If
        Return moduleSysGeneral.tooltips.getToolTipText(header,
                                                        definition,
                                                        {("Decimals:", classDecimals.ToString(decimals)),
                                                         ("concept type:", concept.type.ToString)},
                                                        toolTipText,
                                                        "info",
                                                        Nothing)
    End Function
    Public Function getStats(detailed As Boolean) As XElement
        Dim xeStats As New XElement("lineItem")

        Return xeStats
    End Function
    Public Sub loadStats(ByRef xeStats As XElement)

    End Sub
End Class
