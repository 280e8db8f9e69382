' Defines two custom FarPoint CalcEngine formula functions by overriding FunctionInfo. NIL takes
' no arguments and always yields the not-available error. RANGETOTAL takes exactly one cell
' reference and returns the cube of that cell's value, with Name supplying the formula name and
' MinArgs/MaxArgs bounding the argument count.
Imports FarPoint.CalcEngine
''' <summary>
''' 定義函數。回傳NotAvailable之函數。
''' </summary>
Public Class classNilFunction
    Inherits FunctionInfo
    Public Sub New()
    End Sub
    Public Overrides ReadOnly Property Name() As String
        Get
            Return "NIL"
        End Get
    End Property
    Public Overrides ReadOnly Property MinArgs() As Integer
        Get
            Return 0
        End Get
    End Property
    Public Overrides ReadOnly Property MaxArgs() As Integer
        Get
            Return 0
        End Get
    End Property
    Public Overrides Function Evaluate(ByVal args() As Object) As Object
        Return CalcError.NotAvailable
    End Function

End Class
''' <summary>
''' 定義函數。傳回參照儲存格值之立方。
''' </summary>
Public Class classRangeTotalFunction
    Inherits FunctionInfo
    Public Sub New()
    End Sub
    Public Overrides ReadOnly Property Name() As String
        Get
            Return "RANGETOTAL"
        End Get
    End Property
    Public Overrides ReadOnly Property MinArgs() As Integer
        Get
            Return 1
        End Get
    End Property
    Public Overrides ReadOnly Property MaxArgs() As Integer
        Get
            Return 1
        End Get
    End Property
    Public Overrides Function Evaluate(ByVal args() As Object) As Object
        Dim ret As Double
        ' Any argument that is not a reference, such as a literal number, yields the value error.
        If Not TypeOf args(0) Is CalcReference Then
            Return CalcError.Value
        Else
            Dim refValue As CalcReference = CType(args(0), CalcReference)
            Dim objValue As Object
            ' Reads only the single cell at the reference's own Row and Column.
            objValue = refValue.GetValue(refValue.Row, refValue.Column)
            Try
                ' A cell holding 2 gives 8.0. If the conversion throws, the error is swallowed and
                ' ret stays 0.
                ret = Math.Pow(CalcConvert.ToDouble(objValue), 3)
            Catch
            End Try
            Return ret
        End If
    End Function
End Class
