Partial Public Interface ITab
End Interface
