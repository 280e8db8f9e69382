''' <summary>
''' Holds one serializable cache entry as raw bytes, either UTF-8 text or its compressed form,
''' tagged with a kind. The string constructor picks the encoding from zipped, and value,
''' decompressedData and memoryStream undo it on read, so zipped must stay matched to how data was
''' produced.
''' </summary>
<Serializable>
Public Class classCacheItem

    Public Property type As enumCacheItemType
    Public Property zipped As Boolean
    Public Property data As Byte()

    Public ReadOnly Property value As String
        Get
            If zipped Then
                Return decompressByteArrayToString(data)
            Else
                Return System.Text.Encoding.UTF8.GetString(data)
            End If
        End Get
    End Property

    Public ReadOnly Property decompressedData As Byte()
        Get
            If zipped Then
                Return decompressByteArray(data)
            Else
                Return data
            End If
        End Get
    End Property

    Public ReadOnly Property memoryStream As IO.MemoryStream
        Get
            ' Each call builds a new stream over the decompressed bytes, so every reader starts at
            ' position zero.
            Return New IO.MemoryStream(decompressedData)
        End Get
    End Property

    Public Sub New()
    End Sub

    Public Sub New(type As enumCacheItemType, zipped As Boolean, s As String)
        Me.type = type
        Me.zipped = zipped
        If zipped Then
            data = compressStringToByteArray(s)
        Else
            data = System.Text.Encoding.UTF8.GetBytes(s)
        End If

    End Sub

End Class
