''' <summary>
''' Holds over- and underline settings (how many lines above and below, where each sits, and whether
''' they show) and converts them between constructor arguments, a comma-separated name=value string,
''' and namespaced XML attributes. The string constructor reads pairs with the same key names that
''' getAttributeValue writes. xAttributes and [get] form a separate XML round trip that stores
''' visibility under "linesAreVisible" instead of "areVisible". Equality compares all five fields.
''' </summary>
Public Class classLines
    Implements IEquatable(Of classLines)
    Public overlineCount As Integer
    Public underlineCount As Integer
    Public overlineAlignment As enumAlignment
    Public underlineAlignment As enumAlignment
    Public areVisible As Boolean

    Sub New(ByVal attributeValue As String)
        ' On null or empty input every field keeps its type default: counts 0, alignments the
        ' enum's zero value, areVisible False. These are not the defaults of the
        ' optional-parameter constructor.
        If String.IsNullOrEmpty(attributeValue) Then Exit Sub

        For Each item As String In attributeValue.Split(",")
            ' Skips empty items, such as the middle one in "overlineCount=1,,underlineCount=2".
            If String.IsNullOrEmpty(item) Then Continue For

            Dim itemContent As String() = item.Split("=")
            ' Ignores items without exactly one "=". For example, "overlineCount=1=2" splits into
            ' three parts and is dropped.
            If itemContent.Count <> 2 Then Continue For
            Select Case itemContent(0).Trim()
                Case "overlineCount"
                    ' TryParse writes 0 to the field when parsing fails, so a bad value resets the
                    ' count. The count then goes through forceBetween with bounds 0 and 2.
                    Integer.TryParse(itemContent(1), Me.overlineCount)
                    Me.overlineCount = forceBetween(0, 2, Me.overlineCount)
                Case "overlineAlignment"
                    ' A name that is not in the enum makes TryParse store the enum's zero value,
                    ' not keep the earlier value.
                    [Enum].TryParse(itemContent(1), Me.overlineAlignment)
                Case "underlineCount"
                    Integer.TryParse(itemContent(1), Me.underlineCount)
                    Me.underlineCount = forceBetween(0, 2, Me.underlineCount)
                Case "underlineAlignment"
                    [Enum].TryParse(itemContent(1), Me.underlineAlignment)
                Case "areVisible"
                    ' Accepts "True" or "False" in any case. Anything else sets areVisible to
                    ' False.
                    Boolean.TryParse(itemContent(1), Me.areVisible)
            End Select
        Next

    End Sub
    Sub New(Optional ByVal overlineCount As Integer = 0,
            Optional ByVal underlineCount As Integer = 0,
            Optional ByVal overlineAlignment As enumAlignment = enumAlignment.VAlignTop,
            Optional ByVal underlineAlignment As enumAlignment = enumAlignment.VAlignBottom,
            Optional ByVal areVisible As Boolean = True)
        Me.overlineCount = overlineCount
        Me.underlineCount = underlineCount
        Me.overlineAlignment = overlineAlignment
        Me.underlineAlignment = underlineAlignment
        Me.areVisible = areVisible
    End Sub
    ''' <summary>
    ''' Implements IEquatable. Nothing compares unequal. Otherwise the result is True only when all
    ''' five fields match.
    ''' </summary>
    Public Overloads Function isEqual(ByVal other As classLines) As Boolean Implements IEquatable(Of classLines).Equals
        If IsNothing(other) Then Return False
        Return (Me.overlineCount = other.overlineCount AndAlso
            Me.underlineCount = other.underlineCount AndAlso
            Me.overlineAlignment = other.overlineAlignment AndAlso
            Me.underlineAlignment = other.underlineAlignment AndAlso
            Me.areVisible = other.areVisible)
    End Function
    ''' <summary>
    ''' Returns False for Nothing or any object that is not a classLines. Otherwise it uses the
    ''' field-by-field comparison in isEqual.
    ''' </summary>
    Public Overloads Overrides Function Equals(ByVal obj As Object) As Boolean
        Dim other As classLines = TryCast(obj, classLines)

        If IsNothing(other) Then Return False

        Return Me.isEqual(other)
    End Function
    ''' <summary>
    ''' Nested stringAdd calls join the five name=value pairs with ", " in a fixed order: overline
    ''' count, overline alignment, underline count, underline alignment, visibility.
    ''' </summary>
    Public Shared Function getAttributeValue(ByVal lines As classLines) As String
        Return stringAdd(
            stringAdd(
            stringAdd(
            stringAdd("overlineCount=" & lines.overlineCount.ToString, "overlineAlignment=" & lines.overlineAlignment.ToString, ", "),
            "underlineCount=" & lines.underlineCount.ToString, ", "),
            "underlineAlignment=" & lines.underlineAlignment.ToString, ", "),
            "areVisible=" & lines.areVisible.ToString, ", ")
    End Function
    ''' <summary>
    ''' The visibility attribute is named "linesAreVisible" here, and [get] reads that name back.
    ''' </summary>
    Public Function xAttributes() As XAttribute()
        Return New XAttribute() {
            New XAttribute(applicationNamespace + "overlineCount", Me.overlineCount.ToString),
            New XAttribute(applicationNamespace + "overlineAlignment", Me.overlineAlignment.ToString),
            New XAttribute(applicationNamespace + "underlineCount", Me.underlineCount.ToString),
            New XAttribute(applicationNamespace + "underlineAlignment", Me.underlineAlignment.ToString),
            New XAttribute(applicationNamespace + "linesAreVisible", Me.areVisible.ToString)
}
    End Function
    ''' <summary>
    ''' Any missing attribute falls back to count 0, bottomRight alignment, or not visible. These
    ''' differ from the optional-parameter constructor's VAlignTop/VAlignBottom and True.
    ''' </summary>
    Public Shared Function [get](ByVal xe As XElement) As classLines
        Dim overlineCount As Integer = xmlGetAttributeInteger(xe.Attribute(applicationNamespace + "overlineCount"), 0)
        Dim overlineAlignment As enumAlignment = xmlGetAttributeAlignment(xe.Attribute(applicationNamespace + "overlineAlignment"), enumAlignment.bottomRight)
        Dim underlineCount As Integer = xmlGetAttributeInteger(xe.Attribute(applicationNamespace + "underlineCount"), 0)
        Dim underlineAlignment As enumAlignment = xmlGetAttributeAlignment(xe.Attribute(applicationNamespace + "underlineAlignment"), enumAlignment.bottomRight)
        Dim areVisible As Boolean = xmlGetAttributeBoolean(xe.Attribute(applicationNamespace + "linesAreVisible"), False)
        Return New classLines(overlineCount, underlineCount, overlineAlignment, underlineAlignment, areVisible)
    End Function

End Class
