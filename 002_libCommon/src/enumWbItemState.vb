''' <summary>
''' State of an item shown in a workbook, as bits that can be combined and tested with And. The bits
''' are those of moduleSysEnums.enumRecordState (added = new), so a record state can be tested with
''' these values.
''' </summary>
<Flags>
Public Enum enumWbItemState
    none = 0
    added = 1
    changed = 2
    removed = 4
    [error] = 16
End Enum
