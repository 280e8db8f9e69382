''' <summary>
''' Holds one shared debug form that the whole project can reach.
''' </summary>
Public Module moduleDebug
    Public fDebug As formDebug

End Module
