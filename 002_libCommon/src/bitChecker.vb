Namespace bitChecker

    ''' <summary>
    ''' A set of bit indexes (for example the bitIndex of each scenario or segment of a context), kept
    ''' as 64-bit words so that contexts can be matched quickly. Index 0 is a valid bit. Two bit checks
    ''' are equal when they hold the same bits. The text form (getHex) is the words in hexadecimal,
    ''' lowest word first, joined by a separator; xmlGetAttributeBitCheck reads it back.
    ''' </summary>
    Public Class classBitCheck

        Private words As New List(Of ULong)

        ''' <summary>
        ''' capacity is the number of bits to make room for; the set starts empty.
        ''' </summary>
        Public Sub New(capacity As Integer)
            words.Capacity = Math.Max(1, (capacity + 63) \ 64)
        End Sub

        ''' <summary>
        ''' Sets the bit with this index. Negative indexes are ignored.
        ''' </summary>
        Public Sub add(bitIndex As Integer)
            If bitIndex < 0 Then Exit Sub
            Dim wordIndex As Integer = bitIndex \ 64
            While words.Count <= wordIndex
                words.Add(0UL)
            End While
            words(wordIndex) = words(wordIndex) Or (1UL << (bitIndex Mod 64))
        End Sub

        ''' <summary>
        ''' True when no bit is set.
        ''' </summary>
        Public ReadOnly Property isNull As Boolean
            Get
                Return words.All(Function(w) w = 0UL)
            End Get
        End Property

        ''' <summary>
        ''' The indexes of the set bits, in ascending order.
        ''' </summary>
        Public Function getBitIndexes() As IEnumerable(Of Integer)
            Dim l As New List(Of Integer)
            For wordIndex As Integer = 0 To words.Count - 1
                For bit As Integer = 0 To 63
                    If (words(wordIndex) And (1UL << bit)) <> 0UL Then l.Add(wordIndex * 64 + bit)
                Next
            Next
            Return l
        End Function

        ''' <summary>
        ''' The words as hexadecimal, lowest word first, joined by separator. Trailing empty words are
        ''' left out, so an empty set gives "0".
        ''' </summary>
        Public Function getHex(separator As String) As String
            Dim count As Integer = words.Count
            While count > 1 AndAlso words(count - 1) = 0UL
                count -= 1
            End While
            If count = 0 Then Return "0"
            Return String.Join(separator, words.Take(count).Select(Function(w) w.ToString("X")))
        End Function

        ''' <summary>
        ''' Reads the text that getHex wrote (words separated by a comma). A missing attribute gives an
        ''' empty bit check, so writing it back with xmlSetAttributeBitCheck works.
        ''' </summary>
        Public Shared Function xmlGetAttributeBitCheck(xa As XAttribute) As classBitCheck
            Dim bc As New classBitCheck(0)
            If xa Is Nothing OrElse String.IsNullOrWhiteSpace(xa.Value) Then Return bc
            For Each s As String In xa.Value.Split(","c)
                bc.words.Add(Convert.ToUInt64(s.Trim, 16))
            Next
            Return bc
        End Function

        ''' <summary>
        ''' True when every bit of b is also set in a. Nothing counts as the empty set.
        ''' </summary>
        Public Shared Function contains(a As classBitCheck, b As classBitCheck) As Boolean
            If b Is Nothing OrElse b.isNull Then Return True
            If a Is Nothing Then Return False
            For wordIndex As Integer = 0 To b.words.Count - 1
                Dim aWord As ULong = If(wordIndex < a.words.Count, a.words(wordIndex), 0UL)
                If (b.words(wordIndex) And Not aWord) <> 0UL Then Return False
            Next
            Return True
        End Function

        Public Overrides Function Equals(obj As Object) As Boolean
            Dim other As classBitCheck = TryCast(obj, classBitCheck)
            If other Is Nothing Then Return False
            Return contains(Me, other) AndAlso contains(other, Me)
        End Function

        Public Overrides Function GetHashCode() As Integer
            Dim hash As ULong = 0UL
            For Each w As ULong In words
                hash = hash Xor w
            Next
            Return (hash Xor (hash >> 32)).GetHashCode
        End Function

        ''' <summary>
        ''' Hash of a bit check that may be Nothing; Nothing gives 0, as does the empty set.
        ''' </summary>
        Public Overloads Shared Function GetHashCode(bc As classBitCheck) As Integer
            If bc Is Nothing Then Return 0
            Return bc.GetHashCode
        End Function

        Public Overrides Function ToString() As String
            Return getHex(",")
        End Function

    End Class

End Namespace
