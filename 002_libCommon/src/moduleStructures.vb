''' <summary>
''' Pairs a fact's decimal value with its raw and formatted text forms.
''' </summary>
Public Module moduleStructures
    Public Structure factValue
        Dim value As Decimal
        Dim rawString As String
        Dim formattedValue As String
        Dim formattedValueByDecimals As String

    End Structure
End Module
