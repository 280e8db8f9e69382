' Holds module-wide spreadsheet column lookups and the entry-point function-key list, plus the
' methods for computing contract completion, each tagged with display text.
Imports FarPoint.Win.Spread
Imports FarPoint.Win.Spread.CellType
Imports libCommon
Imports libCommon.tVariableValue
Imports libCommon.EnumExtensions
Imports libCommon.IEnumValueExtensions
Imports FarPoint.Win

Partial Public Module modGlobal
    Public gEntryPointFunctionKeys As String()
    ''' <summary>
    ''' Maps a column abbreviation to its index, while gSpreadSheetColumnName maps the other way;
    ''' both start empty until filled.
    ''' </summary>
    Public gSpreadSheetColumnAbbr As New Dictionary(Of String, Integer)
    Public gSpreadSheetColumnName As New Dictionary(Of Integer, String)
End Module

Public Enum enumContractCompletionCalculationMethod
    <enumAttributes("costToCost", 0, "Cost to cost", Nothing, 0)> costToCost = 0
    <enumAttributes("costPlus", 1, "Cost plus", Nothing, 1)> costPlus = 1
    <enumAttributes("fixedPercentComplete", 2, "Fixed percent complete", Nothing, 2)> fixedPercentComplete = 2
    ''' <summary>
    ''' Its value 4 leaves 3 unused, so stored values are not contiguous.
    ''' </summary>
    <enumAttributes("fixedContractEarnings", 4, "Fixed contract earnings", Nothing, 3)> fixedContractEarnings = 4
End Enum
