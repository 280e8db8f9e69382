' Adds a shared file-name setting to the partial global module.
Partial Public Module modGlobal
    Public gTabChangedFlagFileName As String
End Module
