' Reads an XBRL unit element into either a list of simple measures or a numerator/denominator
' divide, resolving each measure's qualified name against a namespace manager and a shared measure
' registry. The constructor and tryGetXElement are inverses, so clone copies a unit by writing it
' back to XML and parsing it again. The file also holds a unit comparer, a key type with an
' equality comparer for counting facts by unit reference and decimals, and an exception that
' carries a missing unit reference.
Imports libCommon
Imports System
Imports System.Collections.Generic
Imports System.Xml
Imports System.Xml.Linq

''' <summary>
''' stores information about a XBRL unit element
''' </summary>
''' <remarks></remarks>
Public Class classXbrlUnit
    Implements IComparable(Of classXbrlUnit)

    ''' <summary>
    ''' Creates a new object and initalizes it's internals values with the elements
    ''' of the XElement passed.
    ''' </summary>
    ''' <param name="xe">XElement containing the definition of a unit</param>
    ''' <param name="xmlNamespaceManager">namespace resolver for resolving QNames</param>
    ''' <remarks></remarks>
    Public Sub New(xe As XElement, xmlNamespaceManager As XmlNamespaceManager)
        id = xmlGetAttributeString(xe.Attribute(XName.Get("id")), "")

        ' Only direct measure children are read; a divide is checked only when there are none, so
        ' measures and divide are never both set, and a unit with neither keeps both as Nothing.
        Dim xnlMeasures = xe.Elements(xbrlSpec.xbrli + "measure")
        If (xnlMeasures.Count() > 0) Then
            measures = New List(Of classXbrlMeasures.classMeasure)

            For Each xeMeasure In xnlMeasures
                Dim measure As classXbrlMeasures.classMeasure = Nothing
                If Not (tryGetMeasure(measure, xeMeasure.Value, xmlNamespaceManager)) Then
                    tryGetMeasure(measure, xeMeasure.Value, xmlNamespaceManager)
                    ' Any measure that cannot be resolved stops construction, and the exception
                    ' carries the raw measure text.
                    Throw New unitMeasureMissingException(xeMeasure.Value)
                End If

                measures.Add(measure)
            Next

        Else
            Dim xeDivide As XElement = xe.Element(xbrlSpec.xbrli + "divide")
            If Not IsNothing(xeDivide) Then
                measures = Nothing
                divide = New classDivide(Me, xeDivide, xmlNamespaceManager)
            End If
        End If

        If debugOn(enumDebugFlags.xbrlUnit) Then
            Console.WriteLine("id:{0}", id)
        End If
    End Sub

    ''' <summary>
    ''' Parses the text into a qualified name, passing the xbrli namespace name to the resolver,
    ''' then looks the name up in the measure registry. It returns True only when both steps
    ''' succeed. The throwException flag reaches only the parsing step; the registry lookup always
    ''' gets True.
    ''' </summary>
    Public Shared Function tryGetMeasure(ByRef measure As classXbrlMeasures.classMeasure, sxmlQualifiedName As String, xmlNamespaceManager As XmlNamespaceManager, Optional throwException As Boolean = True) As Boolean
        Dim xmlQualifiedName As System.Xml.XmlQualifiedName = Nothing

        If Not (tryGetXmlQualifiedName(xmlQualifiedName, sxmlQualifiedName, xmlNamespaceManager, xbrlSpec.xbrli.NamespaceName, throwException)) Then
            Return False
        End If

        If Not (measureRegistry.tryGetMeasure(measure, xmlQualifiedName, True)) Then Return False

        Return True
    End Function

    ''' <summary>
    ''' Returns a cloned unit instance
    ''' </summary>
    ''' <param name="xmlNamespacemanager"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function clone(xmlNamespacemanager As XmlNamespaceManager) As classXbrlUnit
        ' If the unit cannot be written back to XML, no constructor runs and the function returns
        ' Nothing.
        Dim xeUnit As XElement = Nothing
        If tryGetXElement(xeUnit, xmlNamespacemanager) Then
            clone = New classXbrlUnit(xeUnit, xmlNamespacemanager)
        End If
    End Function

    ''' <summary>
    ''' Measures take precedence over divide, matching how the constructor fills them. The unit
    ''' element is assigned through ByRef before any child is added, so on a False return the caller
    ''' may still hold a partly built element.
    ''' </summary>
    Public Function tryGetXElement(ByRef xeUnit As XElement, xmlNamespaceManager As XmlNamespaceManager) As Boolean

        xeUnit = New XElement(xbrlSpec.xbrli + "unit", New XAttribute("id", id))

        If Not (Me.measures Is Nothing) Then
            Dim xeMeasure As XElement = Nothing

            For Each measure In measures
                If measure.tryGetXElement(xeMeasure, xmlNamespaceManager, True) Then
                    xeUnit.Add(xeMeasure)
                Else
                    Return False
                End If
            Next
            ' A measures list with no entries yields True and a unit element with only its id.
            Return True
        ElseIf Not (divide Is Nothing) Then
            Dim xeDivide As XElement = Nothing
            If (divide.tryGetXElement(xeDivide, xmlNamespaceManager)) Then
                xeUnit.Add(xeDivide)
                Return True
            End If
        End If

        Return False
    End Function

    Public Overrides Function ToString() As String
        ToString = id
    End Function

    Public Class classDivide
        Public Sub New(newUnit As classXbrlUnit, xe As XElement, xmlNamespacemanager As XmlNamespaceManager)
            unit = newUnit

            ' The text of each part is trimmed and read as a measure qualified name, for example a
            ' numerator holding a currency measure and a denominator holding a shares measure.
            Dim sxmlQualifiedNameNumerator = xmlGetElementValueString(xe, xbrlSpec.xbrli + "unitNumerator", Nothing).Trim()
            Dim sxmlQualifiedNameDenominator = xmlGetElementValueString(xe, xbrlSpec.xbrli + "unitDenominator", Nothing).Trim()

            If Not (tryGetMeasure(unitNumeratorMeasure, sxmlQualifiedNameNumerator, xmlNamespacemanager)) Then Throw New unitMeasureMissingException(sxmlQualifiedNameNumerator)
            If Not (tryGetMeasure(unitDenominatorMeasure, sxmlQualifiedNameDenominator, xmlNamespacemanager)) Then Throw New unitMeasureMissingException(sxmlQualifiedNameDenominator)
        End Sub

        ''' <summary>
        ''' Builds a divide from measures that are already resolved, without reading any XML.
        ''' </summary>
        Public Sub New(newUnit As classXbrlUnit, newUnitNumeratorMeasure As classXbrlMeasures.classMeasure, newUnitDenominatorMeasure As classXbrlMeasures.classMeasure)
            unit = newUnit
            unitNumeratorMeasure = newUnitNumeratorMeasure
            unitDenominatorMeasure = newUnitDenominatorMeasure
        End Sub

        ''' <summary>
        ''' Back-reference to the owning unit; no code in this class reads it.
        ''' </summary>
        Private Property unit As classXbrlUnit
        Public Property unitNumeratorMeasure As classXbrlMeasures.classMeasure
        Public Property unitDenominatorMeasure As classXbrlMeasures.classMeasure

        Public Function tryGetXElement(ByRef xe As XElement, xmlNamespaceManager As XmlNamespaceManager) As Boolean
            Dim sxmlNumerator As String = ""
            Dim sxmlDenominator As String = ""

            ' Both names must convert back to prefixed strings before anything is built; if either
            ' fails, xe is left unchanged.
            If (tryGetXmlQualifiedNameValue(sxmlNumerator, unitNumeratorMeasure.xmlQualifiedName, xmlNamespaceManager, True)) AndAlso _
                (tryGetXmlQualifiedNameValue(sxmlDenominator, unitDenominatorMeasure.xmlQualifiedName, xmlNamespaceManager, True)) Then
                xe = New XElement(xbrlSpec.xbrli + "divide", _
                                  New XElement(xbrlSpec.xbrli + "unitNumerator", New XElement(xbrlSpec.xbrli + "measure", sxmlNumerator)), _
                                  New XElement(xbrlSpec.xbrli + "unitDenominator", New XElement(xbrlSpec.xbrli + "measure", sxmlDenominator)))
                Return True
            Else
                Return False
            End If
        End Function
    End Class

    Public Property id As String
    Public Property measures As List(Of classXbrlMeasures.classMeasure)
    Public Property divide As classDivide

    ''' <summary>
    ''' Orders units by string comparison of their id values.
    ''' </summary>
    Public Shadows Function CompareTo(other As classXbrlUnit) As Integer Implements IComparable(Of classXbrlUnit).CompareTo
        Console.WriteLine("{0} {1} {2}", id, other.id, id.CompareTo(other.id).ToString())
        Return id.CompareTo(other.id)
    End Function
    ''' <summary>
    ''' Maps a unit to its id so it can be used as an attribute value; a Nothing unit yields
    ''' Nothing. The return type is not declared, so it is Object.
    ''' </summary>
    Public Shared Function getXAttributeValue(unit As classXbrlUnit)
        If Not (IsNothing(unit)) Then
            Return unit.id
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' A non-null unit gets its instance hash code. Since the class does not override GetHashCode,
    ''' that hash is based on the reference and not on id. A Nothing unit gets the default Integer,
    ''' 0.
    ''' </summary>
    Public Shared Overloads Function GetHashCode(unit As classXbrlUnit) As Integer
        If Not IsNothing(unit) Then
            Return unit.GetHashCode
        End If
    End Function
End Class

Public Class classXbrlUnitComparer : Implements IComparer(Of classXbrlUnit)

    ''' <summary>
    ''' Compares units by ToString, which returns id. Because CompareTo is used, the comparison is
    ''' culture-sensitive.
    ''' </summary>
    Public Function Compare(x As classXbrlUnit, y As classXbrlUnit) As Integer Implements IComparer(Of classXbrlUnit).Compare
        Return x.ToString.CompareTo(y.ToString)
    End Function
End Class

''' <summary>
''' Pairs a unit reference and a decimals value with a numeric flag and a count, for tallying facts
''' by unit and precision.
''' </summary>
Public Class classFactUnitByDecimal
    Public unitRef As String
    Public decimals As Double
    Public isNumeric As Boolean
    Public count As Integer

    ''' <summary>
    ''' Each read creates a new key object. Lookups must therefore use
    ''' classFactUnitByDecimalEqualityComparer, because the key class itself does not override
    ''' equality.
    ''' </summary>
    Public ReadOnly Property key As classFactUnitByDecimalKey
        Get
            Return New classFactUnitByDecimalKey(unitRef, decimals)
        End Get
    End Property
    Public Sub New(UnitRef As String, decimals As Double, isNumeric As Boolean, count As Integer)
        Me.unitRef = UnitRef
        Me.decimals = decimals
        Me.isNumeric = isNumeric
        Me.count = count
    End Sub
    Public Class classFactUnitByDecimalKey

        Public unitRef As String
        Public decimals As Double

        Public Sub New(newUnitRef As String, newDecimals As Double)
            unitRef = newUnitRef
            decimals = newDecimals
        End Sub
    End Class
    Public Class classFactUnitByDecimalEqualityComparer : Implements IEqualityComparer(Of classFactUnitByDecimalKey)
        ''' <summary>
        ''' Two keys match when their decimals are equal and their unit references are equal or both
        ''' Nothing. For example, ("u1", 2) matches ("u1", 2), (Nothing, 2) matches (Nothing, 2),
        ''' and ("u1", 2) does not match (Nothing, 2).
        ''' </summary>
        Public Overloads Function Equals(x As classFactUnitByDecimalKey, y As classFactUnitByDecimalKey) As Boolean Implements IEqualityComparer(Of classFactUnitByDecimalKey).Equals
            If x Is y Then Return True
            If x Is Nothing OrElse y Is Nothing Then
                Return False
            End If
            If (x.unitRef Is Nothing) Then
                If (y.unitRef Is Nothing) Then
                    Return (x.decimals = y.decimals)
                Else
                    Return False
                End If
            ElseIf (y.unitRef Is Nothing) Then
                Return False
            Else
                Return (x.unitRef = y.unitRef) AndAlso (x.decimals = y.decimals)
            End If
        End Function
        ''' <summary>
        ''' XORs the unit reference hash, or 0 when it is Nothing, with the decimals hash. Keys that
        ''' are equal under Equals therefore get the same hash, and a Nothing key hashes to 0.
        ''' </summary>
        Public Overloads Function GetHashCode(key As classFactUnitByDecimalKey) As Integer Implements IEqualityComparer(Of classFactUnitByDecimalKey).GetHashCode
            Dim hash As Integer = 0
            If (Not key Is Nothing) Then
                If (Not key.unitRef Is Nothing) Then
                    hash = key.unitRef.GetHashCode
                End If
                hash = hash Xor key.decimals.GetHashCode
            End If
            Return hash
        End Function
    End Class
End Class


Public Class unitRefNotFoundException : Inherits System.Exception
    Public Sub New(unitref As String)
        ' The reference is kept only in the exception's Data under the "unitref" key; the message
        ' stays the default one.
        MyBase.Data.Add("unitref", unitref)
    End Sub
End Class
