' Adds a spreadsheet formula function named NULL that takes no arguments and always evaluates to
' the calc engine's null error value.
Imports FarPoint.CalcEngine
Imports libCommon.moduleWbGeneral
Imports GrapeCity.CalcEngine
Imports GrapeCity
Public Class classNullFunction

    Inherits FarPoint.CalcEngine.FunctionInfo

    Public Overrides ReadOnly Property Name As String
        Get
            Return "NULL"
        End Get
    End Property
    Public Overrides ReadOnly Property MinArgs As Integer
        Get
            Return 0
        End Get
    End Property
    Public Overrides ReadOnly Property MaxArgs As Integer
        Get
            Return 0
        End Get
    End Property

    Public Overrides Function Evaluate(args() As Object) As Object
        ' Ignores args and returns the engine's null error in every case.
        Return FarPoint.CalcEngine.CalcError.Null
    End Function

End Class
