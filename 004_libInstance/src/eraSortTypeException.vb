''' <summary>
''' Exception that stores the two era objects in Data under keys "eraX" and "eraY".
''' </summary>
Public Class eraSortTypeException : Inherits System.Exception

    Public Sub New(eraX As classEras.classEra, eraY As classEras.classEra)
        MyBase.New
        Data.Add("eraX", eraX)
        Data.Add("eraY", eraY)
    End Sub

End Class
