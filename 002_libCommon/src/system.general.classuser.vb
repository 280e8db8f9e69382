''' <summary>
''' Holds one sign-on identifier string, which starts out empty.
''' </summary>
Public Class classUser

#Region "properties"
    Public Property signOnId As String = ""
#End Region

End Class
