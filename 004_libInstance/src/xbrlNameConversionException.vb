''' <summary>
''' Exception that records the given xbrlName object in Data under key "xbrlName".
''' </summary>
Public Class xbrlNameConversionException : Inherits System.Exception

    Public Sub New(xbrlName As classXbrlName)
        MyBase.New
        Data.Add("xbrlName", xbrlName)
    End Sub

End Class
