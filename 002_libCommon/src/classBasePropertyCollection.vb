''' <summary>
''' Base of classPropertyCollection. It holds nothing of its own.
''' </summary>
<Serializable()>
Public Class classBasePropertyCollection
End Class
