''' <summary>
''' Exception that places the supplied fact object in Data under key "factKey".
''' </summary>
Public Class factNotFoundException : Inherits System.Exception

    Public Sub New(factKey As classFacts.classFact)
        MyBase.New
        Data.Add("factKey", factKey)
    End Sub

End Class
