''' <summary>
''' Carries one progress snapshot from the resolver: cumulative item counts and summed byte totals
''' over tracked streams, each percentage returning 0 when its denominator is not positive.
''' </summary>
Public Class xmlUrlResolverEventArgs
    Inherits EventArgs

    Public Property itemsRequested As Integer
    Public Property itemsReceived As Integer
    Public ReadOnly Property itemsPercentComplete As Single
        Get
            If itemsRequested > 0 Then
                ' For example, 3 received of 4 requested gives 0.75 before forceBetween is applied
                ' with bounds 0 and 1.
                Return forceBetween(0, 1, itemsReceived / itemsRequested)
            Else
                Return 0
            End If
        End Get
    End Property

    Public Property totalLength As Long
    Public Property totalBytesRead As Long
    Public ReadOnly Property bytesPercentComplete As Single
        Get
            If totalLength > 0 Then
                Return forceBetween(0, 1, totalBytesRead / totalLength)
            Else
                Return 0
            End If
        End Get
    End Property

    Sub New(itemsRequested As Integer, itemsReceived As Integer, totalLength As Long, totalBytesRead As Long)
        Me.itemsRequested = itemsRequested
        Me.itemsReceived = itemsReceived
        Me.totalLength = totalLength
        Me.totalBytesRead = totalBytesRead
    End Sub

End Class
