''' <summary>
''' Horizontal and vertical resolution, taken from a Graphics object or given directly.
''' </summary>
Public Class classDpi
    Public X As Single
    Public Y As Single
    Public Sub New(ByVal G As System.Drawing.Graphics)
        X = G.DpiX
        Y = G.DpiY
    End Sub
    Public Sub New(ByVal newX As UInt32, ByVal newY As UInt32)
        X = newX
        Y = newY
    End Sub
End Class
