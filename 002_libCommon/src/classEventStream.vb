''' <summary>
''' A read stream around another stream that counts the bytes read and raises action when it is
''' added, while it is read and when it closes, so that classXmlUrlResolver can report the progress of
''' all the streams it handed out. Disposing it closes the inner stream.
''' </summary>
Public Class classEventStream
    Inherits IO.Stream

    Public Enum enumAction
        added
        read
        closing
    End Enum

    Public Event action(sender As Object, e As enumAction)

    Private ReadOnly stream As IO.Stream
    Private closed As Boolean = False

    Public ReadOnly Property uri As Uri
    Public ReadOnly Property tag As Object
    Public ReadOnly Property bytesRead As Long

    Public Sub New(uri As Uri, stream As IO.Stream, Optional tag As Object = Nothing)
        Me.uri = uri
        Me.stream = stream
        Me.tag = tag
    End Sub

    ''' <summary>
    ''' Adds byteCount to bytesRead and raises action.
    ''' </summary>
    Public Sub update(newAction As enumAction, byteCount As Long)
        _bytesRead += byteCount
        RaiseEvent action(Me, newAction)
    End Sub

    Public Overrides Function Read(buffer() As Byte, offset As Integer, count As Integer) As Integer
        Dim n As Integer = stream.Read(buffer, offset, count)
        If n > 0 Then update(enumAction.read, n)
        Return n
    End Function

    Public Overrides ReadOnly Property CanRead As Boolean
        Get
            Return stream IsNot Nothing AndAlso stream.CanRead
        End Get
    End Property

    Public Overrides ReadOnly Property CanSeek As Boolean
        Get
            Return stream IsNot Nothing AndAlso stream.CanSeek
        End Get
    End Property

    Public Overrides ReadOnly Property CanWrite As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' The length of the inner stream, or 0 where it is not known (a web response stream).
    ''' </summary>
    Public Overrides ReadOnly Property Length As Long
        Get
            If stream Is Nothing OrElse Not stream.CanSeek Then Return 0
            Return stream.Length
        End Get
    End Property

    Public Overrides Property Position As Long
        Get
            Return stream.Position
        End Get
        Set(value As Long)
            stream.Position = value
        End Set
    End Property

    Public Overrides Sub Flush()
        stream.Flush()
    End Sub

    Public Overrides Function Seek(offset As Long, origin As IO.SeekOrigin) As Long
        Return stream.Seek(offset, origin)
    End Function

    Public Overrides Sub SetLength(value As Long)
        Throw New NotSupportedException()
    End Sub

    Public Overrides Sub Write(buffer() As Byte, offset As Integer, count As Integer)
        Throw New NotSupportedException()
    End Sub

    ''' <summary>
    ''' Raises closing once, then closes the inner stream.
    ''' </summary>
    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing AndAlso Not closed Then
            closed = True
            update(enumAction.closing, 0)
            If stream IsNot Nothing Then stream.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

End Class
