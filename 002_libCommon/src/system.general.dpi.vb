''' <summary>
''' Pairs a read size and a buffer size, both in bytes, which the constructor sets together.
''' </summary>
Public Structure structReadByteSize
    Public readByteSize As Integer
    Public bufferByteSize As Integer

    Public Sub New(readByteSize As Integer, bufferByteSize As Integer)
        Me.readByteSize = readByteSize
        Me.bufferByteSize = bufferByteSize
    End Sub

End Structure
