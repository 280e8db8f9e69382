Partial Module moduleSysGeneral

End Module
