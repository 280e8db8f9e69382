Imports System.Timers

Partial Public Module moduleSysGeneral


End Module
