' Stand-in for FarPoint Spread's calc engine (not the vendor's code), written from this project's calls: the values
' custom functions see and return. FunctionInfo is subclassed by classNullFunction, classNilFunction and
' classRangeTotalFunction (002_libCommon: Overrides Name, MinArgs, MaxArgs, Evaluate(args() As Object)); CalcError.Null,
' .NotAvailable and .Value are returned by them and compared by reference and by exact type (moduleWbGeneral.cellValues.vb
' wsValueIsError/wsValueIsNil); CalcReference (Row, Column, GetValue) and CalcConvert.ToDouble serve RANGETOTAL.

Imports System.Globalization

Namespace FarPoint.CalcEngine

    ''' <summary>A formula error value. Each error exists once, so errors compare by reference; ToString gives "#N/A" etc.</summary>
    Public NotInheritable Class CalcError
        Private ReadOnly text As String

        Private Sub New(text As String)
            Me.text = text
        End Sub

        Public Shared ReadOnly Null As New CalcError("#NULL!")
        Public Shared ReadOnly DivideByZero As New CalcError("#DIV/0!")
        Public Shared ReadOnly Value As New CalcError("#VALUE!")
        Public Shared ReadOnly Reference As New CalcError("#REF!")
        Public Shared ReadOnly Name As New CalcError("#NAME?")
        Public Shared ReadOnly Number As New CalcError("#NUM!")
        Public Shared ReadOnly NotAvailable As New CalcError("#N/A")

        ''' <summary>The error written as text in a formula ("#N/A"), or Nothing.</summary>
        Friend Shared Function fromText(text As String) As CalcError
            For Each e In {Null, DivideByZero, Value, Reference, Name, Number, NotAvailable}
                If String.Equals(e.text, text, StringComparison.OrdinalIgnoreCase) Then Return e
            Next
            Return Nothing
        End Function

        Public Overrides Function ToString() As String
            Return text
        End Function
    End Class

    ''' <summary>
    ''' A custom function. The engine calls Evaluate with the evaluated arguments (a reference argument arrives as a
    ''' CalcReference) when the call has MinArgs..MaxArgs arguments; otherwise the call gives #VALUE!.
    ''' </summary>
    Public MustInherit Class FunctionInfo
        Public MustOverride ReadOnly Property Name As String
        Public MustOverride ReadOnly Property MinArgs As Integer
        Public MustOverride ReadOnly Property MaxArgs As Integer
        Public MustOverride Function Evaluate(args() As Object) As Object
    End Class

    ''' <summary>A range handed to a custom function. Row/Column are the 0-based top-left indices; GetValue takes sheet indices.</summary>
    Public Class CalcReference
        Private ReadOnly source As ICalcSource
        Private ReadOnly sheetName As String
        Public ReadOnly Property Row As Integer
        Public ReadOnly Property Column As Integer
        Public ReadOnly Property RowCount As Integer
        Public ReadOnly Property ColumnCount As Integer

        Friend Sub New(source As ICalcSource, sheetName As String, row As Integer, column As Integer, rowCount As Integer, columnCount As Integer)
            Me.source = source
            Me.sheetName = sheetName
            Me.Row = row
            Me.Column = column
            Me.RowCount = rowCount
            Me.ColumnCount = columnCount
        End Sub

        ''' <summary>The evaluated value of the cell (row, column) of the referenced sheet; Nothing for an empty cell.</summary>
        Public Function GetValue(row As Integer, column As Integer) As Object
            Return source.GetCalcValue(sheetName, row, column)
        End Function
    End Class

    ''' <summary>Conversions of formula values.</summary>
    Public NotInheritable Class CalcConvert
        Private Sub New()
        End Sub

        ''' <summary>
        ''' Empty is 0, TRUE 1, FALSE 0, numbers as they are, text that reads as a number its number. Anything else
        ''' (an error value, other text) throws InvalidCastException.
        ''' </summary>
        Public Shared Function ToDouble(value As Object) As Double
            Dim number As Object = CalcOperations.toNumber(value)
            If TypeOf number Is Double Then Return DirectCast(number, Double)
            Throw New InvalidCastException("The value " & Convert.ToString(value, CultureInfo.CurrentCulture) & " is not a number.")
        End Function
    End Class

    ''' <summary>The value rules shared by the operators, SUM and CalcConvert.</summary>
    Friend NotInheritable Class CalcOperations
        Private Sub New()
        End Sub

        Friend Shared Function isNumber(value As Object) As Boolean
            Select Case Type.GetTypeCode(If(value Is Nothing, GetType(Object), value.GetType))
                Case TypeCode.Double, TypeCode.Single, TypeCode.Decimal, TypeCode.Int16, TypeCode.Int32, TypeCode.Int64,
                     TypeCode.UInt16, TypeCode.UInt32, TypeCode.UInt64, TypeCode.Byte, TypeCode.SByte
                    Return True
            End Select
            Return False
        End Function

        ''' <summary>A Double for a value arithmetic accepts; a CalcError (the value's own, or #VALUE!) otherwise.</summary>
        Friend Shared Function toNumber(value As Object) As Object
            Dim number As Double
            If value Is Nothing OrElse TypeOf value Is DBNull Then Return 0.0
            If TypeOf value Is CalcError Then Return value
            If isNumber(value) Then Return Convert.ToDouble(value, CultureInfo.InvariantCulture)
            If TypeOf value Is Boolean Then Return If(DirectCast(value, Boolean), 1.0, 0.0)
            If TypeOf value Is Date Then Return DirectCast(value, Date).ToOADate
            If TypeOf value Is String Then
                Dim text = DirectCast(value, String).Trim
                If Double.TryParse(text, NumberStyles.Float Or NumberStyles.AllowThousands, CultureInfo.CurrentCulture, number) OrElse
                   Double.TryParse(text, NumberStyles.Float, CultureInfo.InvariantCulture, number) Then Return number
            End If
            Return CalcError.Value
        End Function

        ''' <summary>The text "&amp;" joins: empty is "", TRUE/FALSE upper case, numbers in the current culture.</summary>
        Friend Shared Function toText(value As Object) As String
            If value Is Nothing OrElse TypeOf value Is DBNull Then Return ""
            If TypeOf value Is Boolean Then Return If(DirectCast(value, Boolean), "TRUE", "FALSE")
            Return Convert.ToString(value, CultureInfo.CurrentCulture)
        End Function

        ''' <summary>Order of two values: numbers before text before booleans; text compares without case; empty matches 0, "" and FALSE.</summary>
        Friend Shared Function compare(a As Object, b As Object) As Integer
            If a Is Nothing OrElse TypeOf a Is DBNull Then a = emptyLike(b)
            If b Is Nothing OrElse TypeOf b Is DBNull Then b = emptyLike(a)
            Dim rankA = rank(a), rankB = rank(b)
            If rankA <> rankB Then Return rankA.CompareTo(rankB)
            Select Case rankA
                Case 0
                    Return CDbl(toNumber(a)).CompareTo(CDbl(toNumber(b)))
                Case 1
                    Return String.Compare(toText(a), toText(b), StringComparison.CurrentCultureIgnoreCase)
                Case Else
                    Return DirectCast(a, Boolean).CompareTo(DirectCast(b, Boolean))
            End Select
        End Function

        Private Shared Function emptyLike(other As Object) As Object
            If TypeOf other Is String Then Return ""
            If TypeOf other Is Boolean Then Return False
            Return 0.0
        End Function

        Private Shared Function rank(value As Object) As Integer
            If TypeOf value Is Boolean Then Return 2
            If TypeOf value Is String Then Return 1
            Return 0
        End Function

    End Class

End Namespace
