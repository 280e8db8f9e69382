''' <summary>
''' A resource that a module has loaded, carried by structResourceLoadedMessage.
''' </summary>
Public Class classModuleResource
End Class
