''' <summary>
''' Reads enumAttributes metadata from single enum members through reflection. Each public function
''' first finds the member's field by its name, then fetches the one attribute attached to it. The
''' attribute class stores a name, an integer value, an order used for sorting, and an optional
''' title and tooltip that fall back to the name.
''' </summary>
Public Module moduleEnumAttributes

    Public Function getEnumAttributeValue(ByVal e As System.Enum, ByVal name As String) As Object
        ' Reads the named property late-bound, so the name "title" returns the attribute's title.
        ' A member without the attribute gives Nothing here, and the call then fails.
        Return CallByName(GetAttr(e), name, CallType.Get)
    End Function
    Public Function getEnumAttributesList(ByVal type As Type) As List(Of enumAttributes)
        Dim list As New List(Of enumAttributes)
        ' The list follows the order of Enum.GetValues, which sorts by value. A member lacking the
        ' attribute adds a Nothing entry.
        For Each entry As System.Enum In [Enum].GetValues(type)
            ' Collect descriptions:
            list.Add(DirectCast(Attribute.GetCustomAttribute(ForValue(entry), GetType(enumAttributes)), enumAttributes))
        Next
        Return list
    End Function
    Public Function getEnumAttributes(ByVal member As System.Enum) As enumAttributes
        ' Collect descriptions:
        Dim attr As Attribute = Attribute.GetCustomAttribute(ForValue(member), GetType(enumAttributes))
        Return DirectCast(attr, enumAttributes)
    End Function

    Private Function GetAttr(ByVal e As System.Enum) As enumAttributes
        Dim attr As Attribute = Attribute.GetCustomAttribute(ForValue(e), GetType(enumAttributes))
        Return DirectCast(attr, enumAttributes)
    End Function

    Private Function ForValue(ByVal e As System.Enum) As System.Reflection.MemberInfo
        ' A value with no declared name, such as a combination of flags, makes GetName return
        ' Nothing, and GetField then throws.
        Return e.GetType().GetField([Enum].GetName(e.GetType(), e))
    End Function
End Module

''' <summary>
''' Allowing only one instance keeps GetCustomAttribute from finding several matches.
''' </summary>
<AttributeUsage(AttributeTargets.Field Or AttributeTargets.Enum, AllowMultiple:=False)>
Public NotInheritable Class enumAttributes
    Inherits Attribute
    Implements IComparable(Of enumAttributes)

    Private _title As String
    Private _tooltip As String
    Private _name As String
    Private _value As Integer
    Private _order As Integer

    Public ReadOnly Property name As String
        Get
            Return _name
        End Get
    End Property
    Public ReadOnly Property value As Integer
        Get
            Return _value
        End Get
    End Property
    Public ReadOnly Property title As String
        Get
            ' An unset or empty title falls back to the name, as the tooltip does below.
            If String.IsNullOrEmpty(_title) Then Return _name
            Return _title
        End Get
    End Property
    Public ReadOnly Property tooltip As String
        Get
            If String.IsNullOrEmpty(_tooltip) Then Return _name
            Return _tooltip
        End Get
    End Property
    Public ReadOnly Property order As Integer
        Get
            Return _order
        End Get
    End Property

    Public Sub New(ByVal name As String, ByVal value As Integer, Optional ByVal title As String = Nothing, Optional tooltip As String = Nothing, Optional ByVal order As Integer = 0)
        _name = name
        _value = value
        _title = title
        _tooltip = tooltip
        _order = order
    End Sub
    Public Function CompareTo(other As enumAttributes) As Integer Implements IComparable(Of enumAttributes).CompareTo
        ' Sorts ascending by order, and equal orders compare as 0. A Nothing argument throws.
        Return order.CompareTo(other.order)
    End Function
    Public Overrides Function ToString() As String
        Return title
    End Function
End Class
