''' <summary>
''' Natural sort order for strings: runs of digits compare by their numeric value, so "item 9" comes
''' before "item 10", and the text between them compares as text (current culture, case-insensitive
''' first, then case-sensitive to keep the order total). Nothing sorts before every string.
''' </summary>
Public Class AlphanumComparator
    Implements IComparer(Of String)

    Public Function Compare(x As String, y As String) As Integer Implements IComparer(Of String).Compare
        If x Is Nothing OrElse y Is Nothing Then
            Return If(x Is Nothing, If(y Is Nothing, 0, -1), 1)
        End If

        Dim ix As Integer = 0
        Dim iy As Integer = 0
        While ix < x.Length AndAlso iy < y.Length
            Dim chunkX As String = getChunk(x, ix)
            Dim chunkY As String = getChunk(y, iy)
            Dim result As Integer
            If Char.IsDigit(chunkX(0)) AndAlso Char.IsDigit(chunkY(0)) Then
                result = compareNumbers(chunkX, chunkY)
            Else
                result = String.Compare(chunkX, chunkY, StringComparison.CurrentCultureIgnoreCase)
            End If
            If result <> 0 Then Return result
        End While

        ' The shorter string (fewer chunks left) comes first; equal text falls back to a
        ' case-sensitive comparison.
        If ix < x.Length Then Return 1
        If iy < y.Length Then Return -1
        Return String.Compare(x, y, StringComparison.CurrentCulture)
    End Function

    ''' <summary>
    ''' Returns the run of digits or of non-digits starting at index and moves index past it.
    ''' </summary>
    Private Shared Function getChunk(s As String, ByRef index As Integer) As String
        Dim start As Integer = index
        Dim isDigit As Boolean = Char.IsDigit(s(index))
        While index < s.Length AndAlso Char.IsDigit(s(index)) = isDigit
            index += 1
        End While
        Return s.Substring(start, index - start)
    End Function

    ''' <summary>
    ''' Compares two digit runs by value without converting them, so runs of any length work.
    ''' </summary>
    Private Shared Function compareNumbers(a As String, b As String) As Integer
        Dim trimmedA As String = a.TrimStart("0"c)
        Dim trimmedB As String = b.TrimStart("0"c)
        If trimmedA.Length <> trimmedB.Length Then Return trimmedA.Length.CompareTo(trimmedB.Length)
        Dim result As Integer = String.CompareOrdinal(trimmedA, trimmedB)
        If result <> 0 Then Return Math.Sign(result)
        ' Same value: fewer leading zeros first.
        Return a.Length.CompareTo(b.Length)
    End Function

End Class
