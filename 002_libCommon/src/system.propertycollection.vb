''' <summary>
''' Serializable collection that adds nothing to classBasePropertyCollection.
''' </summary>
<Serializable()>
Public Class classPropertyCollection

    Inherits classBasePropertyCollection


End Class
