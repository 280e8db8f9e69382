' Holds small value types used when reading XBRL taxonomies. An href is split into an address and
' an id, with equality, hashing and ordering. There is a concept type record, and a documentation
' element that converts to and from an XElement. A parser reads role type definitions of the form
' "number - type - title". A holder for the decimals attribute maps each value to display text.
' classHref round-trips through its value property, and classXbrlDocumentation round-trips through
' its xElement property.
Imports System.Xml
Imports System.Xml.Linq
Imports System.Xml.XPath
Imports libCommon.moduleSysEnums
Imports libCommon.moduleSys
Imports libCommon.moduleSysGeneral
Imports libCommon.moduleLibrary
Imports libCommon.moduleUnitOfMeasure
Imports libCommon.moduleFile
Imports libCommon.moduleXml
Imports clXBRL.moduleXbrlGeneral
Imports libCommon
Imports System.Xml.Schema

''' -----------------------------------------------------------------------------------
''' <summary>
'''   References an element </summary>
''' -----------------------------------------------------------------------------------
Public Class classHref
  Implements IComparable(Of classHref)

  ''' -----------------------------------------------------------------------------------
  ''' <summary>
  '''   Namespace prefix of a taxonomy or taxonomy schema element (e.g.,
  '''   "http://www.nltaxonomie.nl/2013/xbrl/sbr-nl-bd-rpt_jaarrekening_onderneming-2013-07-09.xsd"
  '''   ) </summary>
  ''' -----------------------------------------------------------------------------------
  Public Property address() As String

  ''' -----------------------------------------------------------------------------------
  ''' <summary>
  '''   Id within that namespace (e.g., "RecordedAccrualsNotRealised-2012")
  '''   ec-cd_NL_CODE-2013-03-31.xsd#ec-cd_ULTIMATE_CONTROLLING_COMPANY_1_0_ULTIMATE_CONTROLLING_COMPANY_LEI
  ''' NULL_2013-03-31" </summary>
  ''' -----------------------------------------------------------------------------------
  Public Property id() As String

  Public Property value() As String
    Get
      ' Joins the two parts with "#". The setter hands the whole text to xmlHrefSplit to fill both
      ' parts again.
      Return address & "#" & id
    End Get
    Set(value As String)
      ' The auto-properties are passed ByRef, so Visual Basic copies whatever xmlHrefSplit assigns
      ' back into address and id when the call returns.
      xmlHrefSplit(value, address, id)
    End Set
  End Property

  Public Sub New(value As String)
    xmlHrefSplit(value, address, id)
  End Sub

  ''' <summary>
  ''' Stores both parts as given, with no splitting, so an id containing "#" stays whole here.
  ''' </summary>
  Public Sub New(newPrefix As String, newId As String)
    Me.address = newPrefix
    Me.id = newId
  End Sub

  ''' -----------------------------------------------------------------------------------
  ''' <summary>
  '''   Indicates if a href uses a absolute or relative address </summary>
  ''' <param name="href"> Href</param>
  ''' -----------------------------------------------------------------------------------
  Public Shared Function isRelativeAddress(ByVal href As classHref)
    ' RelativeOrAbsolute lets a bare file name such as "ec-cd_NL_CODE-2013-03-31.xsd" parse as a
    ' relative Uri. A value with a scheme gives IsAbsoluteUri True, so the function returns False.
    Dim uri As New Uri(href.address, UriKind.RelativeOrAbsolute)

    Return Not uri.IsAbsoluteUri
  End Function

  Public Overrides Function Equals(obj As Object) As Boolean
    Dim comparedHref As classHref

    comparedHref = TryCast(obj, classHref)
    ' Nothing and objects of other types compare unequal instead of throwing.
    If comparedHref Is Nothing Then Return False

    ' Both parts must match, which agrees with GetHashCode and CompareTo, so hrefs built by
    ' different constructors with the same parts are equal.
    Return (address = comparedHref.address) AndAlso (id = comparedHref.id)
  End Function

  Public Overrides Function GetHashCode() As Integer
    ' XOR of the two part hashes keeps equal hrefs on equal hashes. Swapping address and id gives
    ' the same hash, which only causes a collision.
    Return address.GetHashCode() Xor id.GetHashCode()
  End Function

  Public Overrides Function ToString() As String
    Return value
  End Function

  Public Function CompareTo(other As classHref) As Integer Implements IComparable(Of classHref).CompareTo
    Dim ret As integer
    ' Sorts by address first and then by id, so all hrefs into one schema sit together.
    ' String.CompareTo is culture-sensitive.
    ret = address.CompareTo(other.address)
    If ret = 0 Then ret = id.CompareTo(other.id)
    Return ret
  End Function
End Class

''' -----------------------------------------------------------------------------------
''' <summary>
'''   Class containing type information </summary>
''' -----------------------------------------------------------------------------------
Public Class classConceptType

  Public Property xmlQualifiedName As System.Xml.XmlQualifiedName

  Public Property documentation As classXbrlDocumentation

  Public Property valueType As Type

  Public Sub New(ByVal xmlQualifiedName As System.Xml.XmlQualifiedName)

    Me.xmlQualifiedName = xmlQualifiedName
    ' Defaults to a String value type and empty documentation, so readers of a concept built from
    ' a name alone get values rather than Nothing.
    valueType = GetType(String)
    documentation = New classXbrlDocumentation("", "")

  End Sub

  Public Sub New(ByVal xmlQualifiedName As System.Xml.XmlQualifiedName, ByVal valueType As Type, ByVal documentation As classXbrlDocumentation)

    Me.xmlQualifiedName = xmlQualifiedName
    Me.valueType = valueType
    Me.documentation = documentation

  End Sub

End Class

''' -----------------------------------------------------------------------------------
''' <summary>
'''   Documentation element </summary>
''' -----------------------------------------------------------------------------------
Public Class classXbrlDocumentation

  Public Property lang() As String

  Public Property value() As String

  Public Property xElement() As XElement
    Get
      ' Builds a new element on each read, with lang placed in the xbrlSpec.xml namespace.
      ' Changing the returned element does not change this object.
      Return New XElement("documentation", New XAttribute(xbrlSpec.xml + "lang", lang), Me.value)
    End Get
    Set(value As XElement)
      lang = xmlGetAttributeString(value.Attribute(xbrlSpec.xml + "lang"), "")
      ' XElement.Value concatenates all descendant text, so nested markup is flattened to plain
      ' text.
      Me.value = value.Value
    End Set
  End Property

  Public Sub New(ByVal newXElement As XElement)
    Me.xElement = newXElement
  End Sub

  Public Sub New(Optional ByVal newLang As String = "", Optional ByVal newValue As String = "")
    lang = newLang
    value = newValue
  End Sub

  Public Shared Function [get](ByVal newXElement As XElement) As classXbrlDocumentation
    Dim documentation As classXbrlDocumentation = Nothing

    ' Returns Nothing for a missing element, so the result of an Element lookup can be passed
    ' straight in.
    If newXElement IsNot Nothing Then
      documentation = New classXbrlDocumentation(newXElement)
    End If
    Return documentation
  End Function
End Class

Public Class classXbrlRoleTypeDefinition

  Public ReadOnly Property number As Integer
  Public ReadOnly Property sNumber As String

  Public ReadOnly Property type As String
  Public ReadOnly Property title As String

  Public Sub New(ByVal definition As String)
    parse(definition, type, number, title)
  End Sub

  Public Shared Function combine(ByVal type As enumPresentationType, ByVal number As Integer, ByVal title As String)
    ' Produces the layout that parse reads. Number 3 and title "Balance" give "3 - " followed by
    ' the type name after uppercaseFirstLetter, then " - Balance".
    Return number.ToString & " - " & uppercaseFirstLetter(type.ToString) & " - " & title.ToString
  End Function

  Public Shared Sub parse(ByVal definition As String,
                          ByRef type As enumPresentationType,
                          ByRef number As Integer,
                          ByRef title As String)
    ' Defaults are set first, so text with fewer than three hyphen-separated parts leaves type
    ' Unknown, number 0 and title "".
    type = enumPresentationType.Unknown
    number = 0
    title = ""

    ' At most three parts are taken, so a title keeps its hyphens: "1 - Note - Long-term" gives the title "Long-term".
    Dim rolTypeDef As String() = definition.Split(New Char() {"-"c}, 3)

    If rolTypeDef.Count > 2 Then
      ' A non-numeric first part fails TryParse and leaves number 0, but the title is still taken.
      Integer.TryParse(rolTypeDef(0).Trim, number)
      ' The True argument makes the enum name match regardless of case.
      [Enum].TryParse(Of enumPresentationType)(rolTypeDef(1).Trim, True, type)
      title = rolTypeDef(2).Trim
    End If

  End Sub

End Class


''' -----------------------------------------------------------------------------------
''' <summary>
'''   Class contains the meaning of the decimals attribute
'''   https://www.xbrl.org/Specification/XBRL-2.1/REC-2003-12-31/XBRL-2.1-REC-2003-12-31+corrected-errata-2013-02-20.htm#_4.6.2
''' </summary>
''' -----------------------------------------------------------------------------------
Public Class classDecimals

  Property value As Double

  Public ReadOnly Property isINF As Boolean
    Get
      ' Positive infinity stands for "INF", as ToString shows.
      Return Double.IsPositiveInfinity(Me.value)
    End Get
  End Property

  Public ReadOnly Property isDefault As Boolean
    Get
      ' Negative infinity marks the "default" case, as ToString shows.
      Return Double.IsNegativeInfinity(Me.value)
    End Get
  End Property

  Public ReadOnly Property title
    Get
      Return uppercaseFirstLetter(ToString)
    End Get
  End Property

  Public Sub New(ByVal value As Double)
    ' parse turns out-of-range values into NaN, which ToString shows as "unknown".
    Me.value = parse(value)
  End Sub

  Public Shared Narrowing Operator CType(d As Double) As classDecimals
    Return New classDecimals(classDecimals.parse(d))
  End Operator

  Public Shared Widening Operator CType(decimals As classDecimals) As Double
    Return decimals.value
  End Operator

  Public Shared Function parse(ByVal d As Double) As Double
    ' Both infinities and NaN pass through unchanged. Any other value that between rejects becomes
    ' NaN.
    If between(d, 5, -15) _
       OrElse Double.IsNegativeInfinity(d) _
       OrElse Double.IsPositiveInfinity(d) _
       OrElse Double.IsNaN(d) Then
      Return d
    Else
      Return Double.NaN
    End If
  End Function

  Public Shared Overloads Function ToString(ByVal value As Double) As String
    Select Case value
      ' A Double case range also matches fractions. CInt rounds to even, so 1.5 gives power(-2)
      ' and 2.5 also gives power(-2). Whole values map directly, so 2 gives power(-2) and -3 gives
      ' power(3).
      Case -11 To 5
        Return power(CInt(-value))
      Case Double.NegativeInfinity
        Return "default"
      Case Double.PositiveInfinity
        Return "INF"
      Case Else
        ' NaN fails every Case comparison, so it can only be caught here.
        If Double.IsNaN(value) Then
          Return "unknown"
        End If
        ' Finite values outside -11 to 5 are shown in parentheses, so -13 gives "(-13)".
        Return "(" & value.ToString & ")"
    End Select

  End Function

  Public Overrides Function ToString() As String
    Return ToString(Me.value)
  End Function

End Class
