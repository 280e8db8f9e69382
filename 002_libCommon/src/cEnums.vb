Imports System.Security

#Region "class validation"

''' <summary>
''' A structure that holds the definition of a duration data type.
''' </summary>
''' <remarks>This structure creates a duration data type by assigning the value
''' as a string in the pattern 'PnYnMnDTnHnMnS'. This string is consistent with the
''' XML datatype provided by Microsoft.
''' </remarks>
Public Structure durationDataType

    ''' <summary>
    ''' Holds the duration text unchanged. Any string, including Nothing or text not in the
    ''' pattern, is accepted.
    ''' </summary>
    Public Property value() As String

    ''' <summary>
    ''' Returns an empty timespan; the value is not parsed.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property timespan As TimeSpan
        Get
            Dim returnValue As TimeSpan

            Return returnValue
        End Get
    End Property

    ''' <summary>
    ''' Creates the duration data type
    ''' </summary>
    ''' <param name="value"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal value As String)
        Me.value = value
    End Sub

    ''' <summary>
    ''' Converts the duration data type to a string
    ''' </summary>
    ''' <param name="d"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Widening Operator CType(ByVal d As durationDataType) As String

        ' A default-constructed structure has value Nothing, so this conversion returns
        ' Nothing rather than an empty string.
        Return d.value

    End Operator

    ''' <summary>
    ''' Converts a string in the pattern "PnYnMnDTnHnMnS" to a durationDataType
    ''' </summary>
    ''' <param name="s"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Narrowing Operator CType(ByVal s As String) As durationDataType

        ' Narrowing, so under Option Strict a string needs an explicit CType to become a
        ' duration. The text is stored as given and is not checked against the pattern.
        Return New durationDataType(s)

    End Operator

End Structure
#End Region
