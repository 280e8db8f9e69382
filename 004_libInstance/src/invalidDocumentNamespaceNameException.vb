''' <summary>
''' Exception that stores the given namespace name in a public field, leaving the base message at
''' its default.
''' </summary>
Public Class invalidDocumentNamespaceNameException : Inherits Exception
    Public applicationNamespaceName As String

    Sub New(applicationNamespaceName As String)
        Me.applicationNamespaceName = applicationNamespaceName
    End Sub

End Class
