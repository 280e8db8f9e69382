' Models XBRL units, each either a list of simple measures or a numerator/denominator divide, with
' the measures resolved through a measure registry. A classUnit is built from an xbrli:unit
' element or from a clXBRL unit, then takes its culture from its first measure or from the
' divide's measures. A unit can be written back as an xbrli:unit element, which clone reparses
' into a new unit, and it also supplies number formats, a unitRef attribute and a diagnostic
' summary element.
Imports System.Globalization
Imports libCommon
Imports libCommon.moduleSysGeneral
Imports libCommon.moduleSysDebug
Imports libCommon.moduleXML
Imports libCommon.enumDebugFlags
Imports clXBRL.moduleXbrlGeneral
Imports System.Xml.Linq


Public Class classUnits

    Public Class classUnit
        Implements IComparable(Of classUnit)

        Public Property id As String

        ''' <summary>
        ''' Falls back to the current culture whenever no culture has been stored, so the getter
        ''' never returns Nothing.
        ''' </summary>
        Public Property cultureInfo As CultureInfo
            Get
                If IsNothing(_cultureInfo) Then
                    Return CultureInfo.CurrentCulture
                Else
                    Return _cultureInfo
                End If
            End Get
            Set(value As CultureInfo)
                _cultureInfo = value
            End Set
        End Property
        Dim _cultureInfo As CultureInfo

        Public Property dataType As Type
        Public Property formatString As String
        Public Property measures As List(Of clXBRL.classXbrlMeasures.classMeasure)

        ''' <summary>
        ''' Measure units join each measure's definition with a space separator; a divide gives
        ''' "numerator/denominator", e.g. "USD" over "shares" gives "USD/shares". With neither set,
        ''' the result is Nothing.
        ''' </summary>
        Public ReadOnly Property definition As String
            Get

                Dim outDefinition As String = Nothing

                If measures IsNot Nothing Then
                    For Each measure In measures
                        addString(outDefinition, measure.definition, " ")
                    Next
                Else
                    If divide IsNot Nothing Then
                        outDefinition = divide.unitNumeratorMeasure.definition & "/" & divide.unitDenominatorMeasure.definition
                    End If
                End If

                Return outDefinition

            End Get
        End Property

        Public Property divide As classDivide

        ''' <summary>
        ''' Facts point to a unit by its id through a unitRef attribute; this builds that attribute
        ''' from the current id.
        ''' </summary>
        Public ReadOnly Property xAttribute As XAttribute
            Get
                Return New XAttribute("unitRef", id)
            End Get
        End Property

        ''' <summary>
        ''' Reads the id (empty when absent), then takes the measure path if any xbrli:measure
        ''' children exist and the divide path otherwise.
        ''' </summary>
        Sub New(ByVal xe As XElement, xmlNamespaceManager As Xml.XmlNamespaceManager)

            id = xmlGetAttributeString(xe.Attribute("id"), "")
            Dim xeMeasures = xe.Elements(xbrlSpec.xbrli + "measure")

            If xeMeasures.Count > 0 Then

                measures = New List(Of clXBRL.classXbrlMeasures.classMeasure)

                For Each xeMeasure In xeMeasures

                    Dim measure As clXBRL.classXbrlMeasures.classMeasure = Nothing

                    If tryGetMeasure(measure, (xeMeasure.Value), xmlNamespaceManager, True) Then
                        measures.Add(measure)
                    Else

                        If tryGetMeasure(measure, (xeMeasure.Value), xmlNamespaceManager) = False Then

                        End If

                        ' A measure that cannot be resolved aborts construction, so a unit built
                        ' here holds only resolved measures.
                        Throw New clXBRL.unitMeasureMissingException(xeMeasure.Value)

                    End If

                Next

            Else
                Dim xeDivide = xe.Elements(xbrlSpec.xbrli + "divide")
                If Not IsNothing(xeDivide) Then
                    measures = Nothing
                    ' The unit's first child element is handed over as the divide element, and the
                    ' divide keeps a reference back to this unit.
                    divide = New classDivide(Me, xe.Elements.First, xmlNamespaceManager)
                Else

                End If
            End If

            ' Runs after the measures or divide are set, because the culture is derived from them.
            refreshCultureInfo()

            If debugOn(enumDebugFlags.xbrlUnit) Then
                Console.WriteLine("id:{0}", id)
            End If

        End Sub

        ''' <summary>
        ''' Builds the unit from an already parsed clXBRL unit without touching XML.
        ''' </summary>
        Sub New(ByVal xbrlUnit As clXBRL.classXbrlUnit, xmlNamespaceManager As Xml.XmlNamespaceManager)

            id = xbrlUnit.id

            If Not IsNothing(xbrlUnit.measures) Then
                ' ToList gives this unit its own list, although the measure objects in it are the
                ' same ones the source unit holds.
                measures = xbrlUnit.measures.ToList
            End If

            If Not IsNothing(xbrlUnit.divide) Then
                divide = New classDivide(Me, xbrlUnit.divide.unitNumeratorMeasure, xbrlUnit.divide.unitDenominatorMeasure)
            End If

            refreshCultureInfo()

            If debugOn(enumDebugFlags.xbrlUnit) Then
                Console.WriteLine("id:{0}", id)
            End If

        End Sub
        ''' <summary>
        ''' Turns a prefixed name string into a qualified name using the namespace manager and the
        ''' xbrli namespace name, then looks it up in measureRegistry; AndAlso skips the lookup when
        ''' the name cannot be resolved.
        ''' </summary>
        Public Shared Function tryGetMeasure(ByRef measure As clXBRL.classXbrlMeasures.classMeasure, ByVal sxmlQualifiedName As String, ByVal xmlNamespaceManager As Xml.XmlNamespaceManager, Optional ByVal throwException As Boolean = True) As Boolean

            Dim xmlQualifiedMeasureName As Xml.XmlQualifiedName = Nothing

            Return (tryGetXmlQualifiedName(xmlQualifiedMeasureName, sxmlQualifiedName, xmlNamespaceManager, xbrlSpec.xbrli.NamespaceName, throwException) AndAlso measureRegistry.tryGetMeasure(measure, xmlQualifiedMeasureName, True))

        End Function

        ''' <summary>
        ''' Clones by writing the unit to XML and parsing it back, so the copy gets freshly resolved
        ''' measures; returns Nothing if the unit cannot be written.
        ''' </summary>
        Public Function clone(xmlNamespacemanager As Xml.XmlNamespaceManager) As classUnit

            Dim xe As XElement = Nothing

            If tryGetXElement(xe, xmlNamespacemanager) Then
                Return New classUnit(xe, xmlNamespacemanager)
            Else
                Return Nothing
            End If

        End Function

        ''' <summary>
        ''' Always assigns xeUnit, even when it returns False, so callers must check the result
        ''' before using the element.
        ''' </summary>
        Public Function tryGetXElement(ByRef xeUnit As XElement, ByVal xmlNamespaceManager As Xml.XmlNamespaceManager) As Boolean

            xeUnit = New XElement(xbrlSpec.xbrli + "unit", New XAttribute("id", Me.id))

            If Me.measures IsNot Nothing Then
                Dim xe As XElement = Nothing

                For Each measure In Me.measures
                    If measure.tryGetXElement(xe, xmlNamespaceManager, True) Then
                        xeUnit.Add(xe)
                    End If
                Next
                ' Measures that fail to serialize are skipped; success needs at least one written
                ' measure.
                If xeUnit.HasElements Then Return True
            Else
                If Me.divide IsNot Nothing Then
                    Dim xeDivide As XElement = Nothing
                    If Me.divide.tryGetXElement(xeDivide, xmlNamespaceManager) Then
                        xeUnit.Add(xeDivide)
                        Return True
                    End If
                End If

            End If

            Return False

        End Function
        ''' <summary>
        ''' Clones the culture's number format so callers can change it without touching the shared
        ''' culture settings.
        ''' </summary>
        Public Function getNumberFormatInfo(decimals As Double) As NumberFormatInfo

            Dim formatInfo = CType(Me.cultureInfo.NumberFormat.Clone, NumberFormatInfo)

            Dim value = 0

            ' Positive infinity means full precision and is capped at 5 digits; decimals 2 gives 2
            ' digits, while 0, negative values and NaN give 0. CInt rounds halves to even, so 2.5
            ' gives 2.
            If Double.IsPositiveInfinity(decimals) Then
                value = 5
            ElseIf decimals > 0 Then
                value = CInt(decimals)
            End If

            formatInfo.NumberDecimalDigits = Math.Max(0, value)

            ' Pattern 0 shows negative numbers in parentheses, e.g. (1,234.00) instead of
            ' -1,234.00.
            formatInfo.NumberNegativePattern = 0

            Return formatInfo

        End Function
        ''' <summary>
        ''' Picks the first measure's culture, so a measure list must not be empty, because First
        ''' throws on an empty list.
        ''' </summary>
        Public Sub refreshCultureInfo()

            If measures IsNot Nothing Then
                cultureInfo = measures.First.cultureInfo
            Else
                If divide IsNot Nothing Then
                    cultureInfo = divide.unitNumeratorMeasure.cultureInfo
                    ' The numerator's culture wins unless it equals the current culture, in which
                    ' case the denominator's culture is used.
                    If cultureInfo.Equals(CultureInfo.CurrentCulture) Then cultureInfo = divide.unitDenominatorMeasure.cultureInfo
                Else
                    cultureInfo = CultureInfo.CurrentCulture
                End If
            End If

        End Sub

        Public Overrides Function ToString() As String

            Return Me.id

        End Function

        ''' <summary>
        ''' Orders units by their id using the default string comparison and writes each comparison
        ''' to the console; a Nothing argument raises an exception when its id is read.
        ''' </summary>
        Public Function CompareTo(other As classUnit) As Integer Implements IComparable(Of classUnit).CompareTo

            Console.WriteLine("{0} {1} {2}", id, other.id, id.CompareTo(other.id).ToString)

            Return id.CompareTo(other.id)

        End Function

        ''' <summary>
        ''' Has no declared return type, so it returns an Object: the id, or Nothing when no unit is
        ''' given.
        ''' </summary>
        Public Shared Function getXAttributeValue(ByVal unit As classUnit)

            If unit IsNot Nothing Then
                Return unit.id
            Else
                Return Nothing
            End If

        End Function

        ''' <summary>
        ''' Returning Nothing from an Integer function yields 0, so a Nothing unit hashes to 0.
        ''' </summary>
        Public Shared Overloads Function GetHashCode(ByVal unit As classUnit) As Integer

            If unit IsNot Nothing Then
                Return unit.GetHashCode
            Else
                Return Nothing
            End If

        End Function

        ''' <summary>
        ''' Builds an unnamespaced summary element for diagnostics; it includes the divide and all
        ''' measures when present, whatever the detail flag says.
        ''' </summary>
        Public Function getStats(detail As Boolean) As XElement

            Dim xeUnit = New XElement("unit")

            xmlSetAttributeString(xeUnit, "id", id, "")

            If Not IsNothing(divide) Then
                xeUnit.Add(divide.xElement)
            End If

            If Not IsNothing(measures) Then
                If measures.Count > 0 Then

                    Dim xeMeasures = New XElement("measures")
                    For Each measure In Me.measures
                        xeMeasures.Add(measure.xElement)
                    Next
                    xeUnit.Add(xeMeasures)

                End If
            End If

            Return xeUnit

        End Function
        ''' <summary>
        ''' Holds a numerator and denominator measure for a ratio unit, along with the unit that
        ''' owns it.
        ''' </summary>
        Public Class classDivide

            Private Property unit As classUnit
            Property unitNumeratorMeasure As clXBRL.classXbrlMeasures.classMeasure
            Property unitDenominatorMeasure As clXBRL.classXbrlMeasures.classMeasure
            ''' <summary>
            ''' Unnamespaced summary form used by getStats, unlike tryGetXElement, which writes the
            ''' xbrli form.
            ''' </summary>
            ReadOnly Property xElement
                Get
                    Return New XElement("divide", New XElement("numerator", unitNumeratorMeasure.xElement), New XElement("denominator", unitDenominatorMeasure.xElement))
                End Get
            End Property

            Sub New(ByVal newUnit As classUnit, ByVal xe As XElement, xmlNamespaceManager As Xml.XmlNamespaceManager)

                unit = newUnit

                ' Both child values are trimmed before being resolved, so whitespace around the
                ' prefixed names is tolerated.
                Dim sUnitNumeratorMeasure = xmlGetElementValueString(xe, xbrlSpec.xbrli + "unitNumerator", Nothing).Trim
                Dim sUnitDenominatorMeasure = xmlGetElementValueString(xe, xbrlSpec.xbrli + "unitDenominator", Nothing).Trim

                ' Each side must resolve; otherwise an exception naming the unresolved string is
                ' thrown.
                If tryGetMeasure(unitNumeratorMeasure, sUnitNumeratorMeasure, xmlNamespaceManager, True) = False Then
                    Throw New clXBRL.unitMeasureMissingException(sUnitNumeratorMeasure)
                End If

                If tryGetMeasure(unitDenominatorMeasure, sUnitDenominatorMeasure, xmlNamespaceManager, True) = False Then
                    Throw New clXBRL.unitMeasureMissingException(sUnitDenominatorMeasure)
                End If

            End Sub
            ''' <summary>
            ''' Takes already resolved measures, so nothing is looked up or checked here.
            ''' </summary>
            Sub New(ByVal newUnit As classUnit, ByVal newUnitNumeratorMeasure As clXBRL.classXbrlMeasures.classMeasure, ByVal newUnitDenominatorMeasure As clXBRL.classXbrlMeasures.classMeasure)

                unit = newUnit
                unitNumeratorMeasure = newUnitNumeratorMeasure
                unitDenominatorMeasure = newUnitDenominatorMeasure

            End Sub
            Function tryGetXElement(ByRef xe As XElement, xmlNamespaceManager As Xml.XmlNamespaceManager) As Boolean
                Dim sNumerator = "", sDenominator = ""

                ' Both qualified names must map to prefixed strings through the namespace manager;
                ' if either fails, xe is left unchanged and False is returned.
                If clXBRL.tryGetXmlQualifiedNameValue(sNumerator, unitNumeratorMeasure.xmlQualifiedName, xmlNamespaceManager, True) AndAlso
                clXBRL.tryGetXmlQualifiedNameValue(sDenominator, unitDenominatorMeasure.xmlQualifiedName, xmlNamespaceManager, True) Then

                    xe = New XElement(xbrlSpec.xbrli + "divide", New XElement(xbrlSpec.xbrli + "unitNumerator", New XElement(xbrlSpec.xbrli + "measure", sNumerator)), New XElement(xbrlSpec.xbrli + "unitDenominator", New XElement(xbrlSpec.xbrli + "measure", sDenominator)))

                    Return True
                Else
                    Return False
                End If

            End Function

        End Class

    End Class

End Class
