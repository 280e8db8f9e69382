' Value types that mirror XML Schema simple types used by XBRL facts: range-checked integers, hex
' and base64 binary text, partial Gregorian dates, and a monetary amount that can also be NIL or
' INF. Most types keep one private field behind a default indexed property whose index is ignored,
' so callers read and write through value(0). Constructors and setters reject out-of-range input
' with ArgumentOutOfRangeException after resetting the field. The CType operators from String or
' Double go through those constructors, so conversions enforce the same ranges. The NIL and INF
' marker structures feed monetaryItem, which maps them to NaN and positive infinity when converted
' to Double.
Imports System.Xml
Imports libCommon

''' <summary>
''' Base type for integer.
''' </summary>
Public Structure nonPositiveInteger
	''' <summary>
	''' The index is unused. The setter accepts zero or less; anything else first resets the field
	''' to 0 and then throws, so a caught failed assignment leaves 0 rather than the prior value.
	''' </summary>
	Public Default Property value(index As Integer) As Integer
		Get
			Return _value
		End Get

		Set(value As Integer)
			If value <= 0 Then
				_value = value
			Else
				_value = 0
				Throw New ArgumentOutOfRangeException()
			End If
		End Set
	End Property

	Public Shared Widening Operator CType(ByVal o As nonPositiveInteger) As String
		Return o.ToString
	End Operator

	Public Shared Narrowing Operator CType(ByVal s As String) As nonPositiveInteger
		Return New nonPositiveInteger(s)
	End Operator

	Public Shared Widening Operator CType(ByVal o As nonPositiveInteger) As Double
		Return o.value(0)
	End Operator
	''' <summary>
	''' Accepts Int32.MinValue through 0, then CInt rounds to nearest with ties to even, so -0.4
	''' becomes 0 and -2.5 becomes -2.
	''' </summary>
	Public Shared Narrowing Operator CType(ByVal d As Double) As nonPositiveInteger
		If d < Int32.MinValue OrElse d > 0 Then
			Throw New ArgumentOutOfRangeException()
		Else
			Return New nonPositiveInteger(CInt(d))
		End If
	End Operator

	Private _value As Integer

	Public Sub New(ByVal i As Integer)
		If i <= 0 Then
			_value = i
		Else
			_value = 0
			Throw New ArgumentOutOfRangeException()
		End If
	End Sub

	Public Sub New(ByVal s As String)
		' TryParse writes _value directly; non-numeric text such as "abc", text beyond Int32
		' range, and positive results such as "7" all end in the exception.
		If Not Int32.TryParse(s, _value) OrElse _value > 0 Then
			_value = 0
			Throw New ArgumentOutOfRangeException()
		End If
	End Sub

	Public Overrides Function ToString() As String
		Return _value.ToString
	End Function

End Structure

''' <summary>
''' Base type for integer.
''' </summary>
Public Structure negativeInteger

	''' <summary>
	''' Accepts only values below zero; zero is rejected here, unlike in nonPositiveInteger.
	''' </summary>
	Public Default Property value(index As Integer) As Integer
		Get
			Return _value
		End Get

		Set(value As Integer)
			If value < 0 Then
				_value = value
			Else
				_value = 0
				Throw New ArgumentOutOfRangeException()
			End If
		End Set
	End Property

	Public Shared Widening Operator CType(ByVal o As negativeInteger) As String
		Return o.ToString
	End Operator

	Public Shared Narrowing Operator CType(ByVal s As String) As negativeInteger
		Return New negativeInteger(s)
	End Operator

	Public Shared Widening Operator CType(ByVal o As negativeInteger) As Double
		Return o.value(0)
	End Operator
	Public Shared Narrowing Operator CType(ByVal d As Double) As negativeInteger
		' The range check passes -0.4, but CInt rounds it to 0 and the Integer constructor then
		' throws, so values from -0.5 up to 0 still fail.
		If d < Int32.MinValue OrElse d >= 0 Then
			Throw New ArgumentOutOfRangeException()
		Else
			Return New negativeInteger(CInt(d))
		End If
	End Operator


	Private _value As Integer

	Public Sub New(ByVal i As Integer)
		If i < 0 Then
			_value = i
		Else
			_value = 0
			Throw New ArgumentOutOfRangeException()
		End If
	End Sub

	Public Sub New(ByVal s As String)
		' Both a parse failure and a zero or positive result throw.
		If Not Int32.TryParse(s, _value) OrElse _value >= 0 Then
			_value = -1
			Throw New ArgumentOutOfRangeException()
		End If
	End Sub

	Public Overrides Function ToString() As String
		Return _value.ToString
	End Function
End Structure

''' <summary>
''' Base types
'''   ¦
'''   +--xs:integer
'''     ¦
'''     +--xs:nonNegativeInteger
''' </summary>
Public Structure nonNegativeInteger

	''' <summary>
	''' Zero and above pass; a negative value resets the field to 0 and throws.
	''' </summary>
	Public Default Property value(index As Integer) As Integer
		Get
			Return _value
		End Get

		Set(value As Integer)
			If value >= 0 Then
				_value = value
			Else
				_value = 0
				Throw New ArgumentOutOfRangeException()
			End If
		End Set
	End Property

	Private _value As Integer

	Public Sub New(ByVal i As Integer)
		If i >= 0 Then
			_value = i
		Else
			_value = 0
			Throw New ArgumentOutOfRangeException()
		End If
	End Sub

	Public Sub New(ByVal s As String)
		If Not Int32.TryParse(s, _value) OrElse _value < 0 Then
			_value = 0
			Throw New ArgumentOutOfRangeException()
		End If
	End Sub

	Public Shared Widening Operator CType(ByVal o As nonNegativeInteger) As String
		Return o.ToString
	End Operator

	Public Shared Narrowing Operator CType(ByVal s As String) As nonNegativeInteger
		Return New nonNegativeInteger(s)
	End Operator

	Public Shared Widening Operator CType(ByVal o As nonNegativeInteger) As Double
		Return o.value(0)
	End Operator
	Public Shared Narrowing Operator CType(ByVal d As Double) As nonNegativeInteger
		' Accepts 0 through Int32.MaxValue; 0.4 rounds to 0 and is kept, while 2147483647.6 fails
		' the check before CInt could overflow.
		If d < 0 OrElse d > Int32.MaxValue Then
			Throw New ArgumentOutOfRangeException()
		Else
			Return New nonNegativeInteger(CInt(d))
		End If
	End Operator

	Public Overrides Function ToString() As String
		Return _value.ToString
	End Function

	Public Overloads Function ToString(ByVal decimals As Integer) As String

	End Function

End Structure

''' <summary>
''' Base type for integer.
''' </summary>
Public Structure positiveInteger
	''' <summary>
	''' Only values above zero pass; on rejection the field is set to 1 before the exception.
	''' </summary>
	Public Default Property value(index As Integer) As Integer
		Get
			Return _value
		End Get

		Set(value As Integer)
			If value > 0 Then
				_value = value
			Else
				_value = 1
				Throw New ArgumentOutOfRangeException()
			End If
		End Set
	End Property

	Public Shared Widening Operator CType(ByVal o As positiveInteger) As String
		Return o.ToString
	End Operator

	Public Shared Narrowing Operator CType(ByVal s As String) As positiveInteger
		Return New positiveInteger(s)
	End Operator

	Public Shared Widening Operator CType(ByVal o As positiveInteger) As Double
		Return o.value(0)
	End Operator
	Public Shared Narrowing Operator CType(ByVal d As Double) As positiveInteger
		' 0.3 passes the range check, but CInt gives 0 and the constructor throws; 1.5 rounds to
		' 2.
		If d <= 0 OrElse d > Int32.MaxValue Then
			Throw New ArgumentOutOfRangeException()
		Else
			Return New positiveInteger(CInt(d))
		End If
	End Operator


	Private _value As Integer

	Public Sub New(ByVal i As Integer)
		If i > 0 Then
			_value = i
		Else
			_value = 0
			Throw New ArgumentOutOfRangeException()
		End If
	End Sub

	Public Sub New(ByVal s As String)
		If Not Int32.TryParse(s, _value) OrElse _value <= 0 Then
			_value = -1
			Throw New ArgumentOutOfRangeException()
		End If
	End Sub
	Public Overrides Function ToString() As String
		Return _value.ToString
	End Function

End Structure


''' <summary>
''' Holds hexadecimal text as given; the String constructor and setter store anything, and digits
''' are parsed only by the Int16() conversion.
''' </summary>
Public Structure hexBinary

	Public Default Property value(index As Integer) As String
		Get
			Return _value
		End Get
		Set(value As String)
			_value = value
		End Set
	End Property
	Public Shared Widening Operator CType(ByVal o As hexBinary) As String
		Return o.ToString
	End Operator

	Public Shared Narrowing Operator CType(ByVal s As String) As hexBinary
		Return New hexBinary(s)
	End Operator

	Public Shared Widening Operator CType(ByVal o As hexBinary) As Int16()
		' Empty or missing text yields a one-element array holding 0, not an empty array.
		If String.IsNullOrEmpty(o.value(0)) Then
			Return New Int16(0) {}
		End If
		' Each element takes two characters, so an odd trailing character is dropped: "0aF" gives
		' len 1 and one element, 10.
		Dim len As Double = Math.Floor(o.value(0).Length / 2)
		Dim bin(len - 1) As Int16

		Dim lSub As String
		For i As Integer = 0 To len - 1
			lSub = o.value(0).Substring(i * 2, 2)
			' Each pair is at most FF, which is 255, so the UInt16 result fits in Int16.
			bin(i) = Convert.ToUInt16(lSub, 16)
		Next
		Return bin
	End Operator
	''' <summary>
	''' A missing or empty array returns a hexBinary holding empty text.
	''' </summary>
	Public Shared Narrowing Operator CType(ByVal s() As Int16) As hexBinary

		If s Is Nothing OrElse s.Count = 0 Then
			Return New hexBinary(String.Empty)
		Else
			' Each element becomes two upper-case hex digits, so {10, 255} gives "0AFF". Slots
			' past Count stay empty, and String.Join writes them as nothing.
			Dim lResult(s.Count * 2) As String
			For i = 0 To s.Count - 1
				lResult(i) = s(i).ToString("X2")
			Next
			Return New hexBinary(String.Join("", lResult))
		End If
	End Operator

	Private _value As String

	Public Sub New(ByVal s() As Int16)
		Dim lStrings(s.Count * 2) As String
		For i = 0 To s.Count - 1
			lStrings(i) = s(i).ToString("X2")
		Next
		Me.value(0) = String.Join("", lStrings)
	End Sub

	Public Sub New(ByVal value As String)

		Me.value(0) = value
	End Sub

	Public Overrides Function ToString() As String
		Return _value.ToString
	End Function
End Structure

Public Structure base64Binary

	Public Default Property value(index As Integer) As String
		Get
			Return _value
		End Get
		Set(value As String)
			_value = value
		End Set
	End Property
	Public Shared Widening Operator CType(ByVal o As base64Binary) As String
		Return o.ToString
	End Operator

	Public Shared Narrowing Operator CType(ByVal s As String) As base64Binary
		Return New base64Binary(s)
	End Operator

	Public Shared Widening Operator CType(ByVal o As base64Binary) As UInt32()
		' Empty text again yields one zero element.
		If String.IsNullOrEmpty(o.value(0)) Then
			Return New UInt32(0) {}
		End If
		' Decodes to bytes and reads them two at a time with BitConverter, in the machine's byte
		' order, widening each UInt16 to UInt32. An odd final byte is dropped.
		Dim lBytes() As Byte = Convert.FromBase64String(o.value(0))
		Dim len As Double = Math.Floor(lBytes.Length / 2)
		Dim bin(len - 1) As UInt32

		For i As Integer = 0 To len - 1
			bin(i) = BitConverter.ToUInt16(lBytes, i * 2)
		Next
		Return bin
	End Operator
	Public Shared Narrowing Operator CType(ByVal s() As Int16) As base64Binary

		' For a null or empty array the result is the default instance, whose text is Nothing.
		If s Is Nothing OrElse s.Count = 0 Then
			Return Nothing
		Else
			Return New base64Binary(s)
		End If
	End Operator

	Private _value As String

	''' <summary>
	''' Writes each Int16 as two bytes at offset i*2, so the UInt32() conversion recovers
	''' non-negative values. On a little-endian machine, {1} encodes as "AQA=".
	''' </summary>
	Public Sub New(ByVal s() As Int16)
		Dim lBytes(s.Count * 2 - 1) As Byte
		For i = 0 To s.Count - 1
			BitConverter.GetBytes(s(i)).CopyTo(lBytes, i * 2)
		Next
		Me.value(0) = Convert.ToBase64String(lBytes)
	End Sub

	Public Sub New(ByVal value As String)

		Me.value(0) = value
	End Sub

	Public Overrides Function ToString() As String
		Return _value.ToString
	End Function
End Structure

Public Structure duration

	Public Default Property value(index As Integer) As DateInterval
		Get
			Return _value
		End Get
		Set(value As DateInterval)
			_value = value
		End Set
	End Property

	Sub New(s As String)
	End Sub
	Private _value As DateInterval

	Public Shared Widening Operator CType(ByVal o As duration) As String
		Return o.ToString
	End Operator

	Public Shared Narrowing Operator CType(ByVal s As String) As duration
		Return New duration(s)
	End Operator

End Structure

Public Structure gYearMonth

	Public Default Property value(index As Integer) As String
		Get
			' Reading returns the normalized text from ToString, not the string last assigned.
			Return Me.ToString
		End Get
		Set(value As String)
			' XmlConvert parses the XSD text. The CStr and DateValue round trip through
			' current-culture text keeps only the date part and drops any time.
			_date = DateValue(CStr(XmlConvert.ToDateTime(value, XmlDateTimeSerializationMode.Unspecified)))
			' AddDays(1 - Day) moves to the first of the month: for the 15th it adds -14, so
			' "2012-07-15" is held as 2012-07-01.
			_date = _date.AddDays(-_date.Day + 1)
		End Set
	End Property
	Public ReadOnly Property year() As Integer
		Get
			Return _date.Year
		End Get
	End Property
	Public ReadOnly Property month() As Integer
		Get
			Return _date.Month
		End Get
	End Property

	Private _date As Date

	Sub New(s As String)
		Me.value(0) = s
	End Sub

	Public Shared Widening Operator CType(ByVal o As gYearMonth) As String
		Return o.ToString
	End Operator

	Public Shared Narrowing Operator CType(ByVal s As String) As gYearMonth
		Return New gYearMonth(s)
	End Operator

	Public Overrides Function ToString() As String
		' Prints only year and month, e.g. "2012-07".
		Return XmlConvert.ToString(_date, "yyyy-MM")
	End Function

End Structure

Public Structure gYear

	Public Default Property value(index As Integer) As String
		Get
			Return Me.ToString
		End Get
		Set(value As String)
			_date = DateValue(CStr(XmlConvert.ToDateTime(value, XmlDateTimeSerializationMode.Unspecified)))
			' Keeps only the year, pinned to 1 January.
			_date = New Date(_date.Year, 1, 1)
		End Set
	End Property
	Public ReadOnly Property year() As Integer
		Get
			Return _date.Year
		End Get
	End Property

	Private _date As Date

	Sub New(s As String)
		Me.value(0) = s
	End Sub

	Public Shared Widening Operator CType(ByVal o As gYear) As String
		Return o.ToString
	End Operator

	Public Shared Narrowing Operator CType(ByVal s As String) As gYear
		Return New gYear(s)
	End Operator

	Public Overrides Function ToString() As String
		Return XmlConvert.ToString(_date, "yyyy")
	End Function

End Structure
Public Structure gMonthDay

	Public Default Property value(index As Integer) As String
		Get
			Return Me.ToString
		End Get
		Set(value As String)
			_date = DateValue(CStr(XmlConvert.ToDateTime(value, XmlDateTimeSerializationMode.Unspecified)))
			' The year is fixed at 1904 so only month and day vary. 1904 is a leap year, so a 29
			' February day can still be constructed.
			_date = New Date(1904, _date.Month, _date.Day)
		End Set
	End Property
	Public ReadOnly Property month() As Integer
		Get
			Return _date.Month
		End Get
	End Property
	Public ReadOnly Property day() As Integer
		Get
			Return _date.Day
		End Get
	End Property

	Private _date As Date

	Sub New(ByVal s As String)
		Me.value(0) = s
	End Sub

	Public Shared Widening Operator CType(ByVal o As gMonthDay) As String
		Return o.ToString
	End Operator

	Public Shared Narrowing Operator CType(ByVal s As String) As gMonthDay
		Return New gMonthDay(s)
	End Operator

	Public Overrides Function ToString() As String

		Return XmlConvert.ToString(_date, "--MM-dd")
	End Function
End Structure
Public Structure gDay

	Public Default Property value(index As Integer) As String
		Get
			Return Me.ToString
		End Get
		Set(value As String)
			_date = DateValue(CStr(XmlConvert.ToDateTime(value, XmlDateTimeSerializationMode.Unspecified)))
			' Only the day survives, placed in January, whose 31 days fit any parsed day.
			_date = New Date(1904, 1, _date.Day)
		End Set
	End Property
	Public ReadOnly Property day() As Integer
		Get
			Return _date.Day
		End Get
	End Property

	Private _date As Date

	Sub New(ByVal s As String)
		Me.value(0) = s
	End Sub

	Public Shared Widening Operator CType(ByVal o As gDay) As String
		Return o.ToString
	End Operator

	Public Shared Narrowing Operator CType(ByVal s As String) As gDay
		Return New gDay(s)
	End Operator

	Public Overrides Function ToString() As String

		Return XmlConvert.ToString(_date, "---dd")
	End Function
End Structure
Public Structure gMonth

	Public Default Property value(index As Integer) As String
		Get
			Return Me.ToString
		End Get
		Set(value As String)
			_date = DateValue(CStr(XmlConvert.ToDateTime(value, XmlDateTimeSerializationMode.Unspecified)))
			' Keeps the month on day 1 of 1904, so day reads 1 after any assignment.
			_date = New Date(1904, _date.Month, 1)
		End Set
	End Property
	Public ReadOnly Property day() As Integer
		Get
			Return _date.Day
		End Get
	End Property

	Private _date As Date

	Sub New(ByVal s As String)
		Me.value(0) = s
	End Sub

	Public Shared Widening Operator CType(ByVal o As gMonth) As String
		Return o.ToString
	End Operator

	Public Shared Narrowing Operator CType(ByVal s As String) As gMonth
		Return New gMonth(s)
	End Operator

	Public Overrides Function ToString() As String

		Return XmlConvert.ToString(_date, "--MM")
	End Function
End Structure

''' <summary>
''' Marker value. monetaryItem's value property returns it for a nil amount and recognizes it on
''' assignment; as a Double it is NaN.
''' </summary>
Public Structure NIL

	Public Shared Widening Operator CType(ByVal o As NIL) As Double
		Return Double.NaN
	End Operator
	Public Shared Widening Operator CType(ByVal o As NIL) As String
		Return "NIL"
	End Operator
End Structure
''' <summary>
''' Marker for an infinite amount, recognized and returned by monetaryItem's value property.
''' </summary>
Public Structure INF
	Public Shared Widening Operator CType(ByVal o As INF) As Double
		Return Double.PositiveInfinity
	End Operator
	Public Shared Widening Operator CType(ByVal o As INF) As String
		Return "INF"
	End Operator
End Structure
''' <summary>
''' Decimal amount with two mutually exclusive special states, NIL and INF. The isNil and isInf
''' setters each clear the other flag, and while either flag is set decimalValue cannot be read.
''' </summary>
Public Structure monetaryItem

	''' <summary>
	''' The field is public, so writes to it bypass the flag handling in decimalValue.
	''' </summary>
	Public _decimalValue As Decimal
	Public Property decimalValue() As Decimal
		Get
			If _isNil OrElse _isInf Then Throw New InvalidExpressionException

			Return _decimalValue
		End Get
		Set(value As Decimal)
			' While a flag is set, any assigned amount is replaced by zero.
			If _isNil OrElse _isInf Then
				_decimalValue = Nothing
			Else
				_decimalValue = value
			End If

		End Set
	End Property
	Private _isInf As Boolean
	Private _isNil As Boolean

	Public Property isNil() As Boolean
		Get

			Return _isNil
		End Get
		Set(value As Boolean)
			_isNil = value
			' Clearing the flag does not restore an amount; after being set to NIL the amount
			' reads 0.
			If _isNil Then
				_isInf = False
				decimalValue = Nothing
			End If
		End Set
	End Property

	Public Property isInf() As Boolean
		Get
			Return _isInf
		End Get
		Set(value As Boolean)
			_isInf = value
			If _isInf Then
				_isNil = False
				decimalValue = Nothing
			End If
		End Set
	End Property

	Public Default Property value(index As Integer) As Object
		Get
			If isNil Then
				Return New NIL
			ElseIf isInf Then
				Return New INF
			Else
				Return decimalValue
			End If

		End Get

		Set(value As Object)
			' Dispatches on the runtime type, so a Nothing argument fails at GetType. A Decimal or
			' numeric value assigned while NIL or INF stays flagged and stores zero, because only
			' fromDouble clears the flags.
			Select Case value.GetType
				Case GetType(Decimal)
					decimalValue = CDec(value)
				Case GetType(Double)
					fromDouble(CDbl(value))
				Case GetType(monetaryItem)
					' Copies through Double, so a NIL source becomes NaN and then NIL again, and
					' Decimal digits beyond Double precision are lost.
					fromDouble(DirectCast(value, monetaryItem).toDouble)
				Case GetType(NIL)
					isNil = True
				Case GetType(INF)
					isInf = True
				Case Else
					' Integers and numeric text, e.g. 5 or "12.5", go through CDec. Otherwise
					' "nil" or "inf" in any letter case sets the matching flag.
					If IsNumeric(value) Then
						decimalValue = CDec(value)
					Else
						If value.ToString.ToUpper = "NIL" Then
							isNil = True
						ElseIf value.ToString.ToUpper = "INF" Then
							isInf = True
						Else
							Throw New ComponentModel.InvalidEnumArgumentException
						End If
					End If
			End Select

		End Set

	End Property

	Public Shared Narrowing Operator CType(ByVal o As monetaryItem) As Integer
		' Rounds to nearest with ties to even, so 2.5 gives 2. A NIL or INF item throws from
		' decimalValue.
		Return Convert.ToInt32(o.decimalValue)
	End Operator
	Public Shared Widening Operator CType(ByVal i As Integer) As monetaryItem
		Return New monetaryItem(i)
	End Operator
	Public Shared Narrowing Operator CType(ByVal o As monetaryItem) As Double
		If o.isNil Then
			Return Double.NaN
		ElseIf o.isInf Then
			Return Double.PositiveInfinity
		Else
			Return Convert.ToDouble(o.decimalValue)
		End If
	End Operator

	Public Shared Widening Operator CType(ByVal d As Double) As monetaryItem
		Return New monetaryItem(d)
	End Operator

	Public Shared Narrowing Operator CType(ByVal s As String) As monetaryItem
		Return New monetaryItem(s)
	End Operator
	Public Shared Widening Operator CType(ByVal o As monetaryItem) As String
		Return o.ToString
	End Operator

	Public Shared Operator +(ByVal mi1 As monetaryItem, ByVal mi2 As monetaryItem) As monetaryItem
		' NIL takes precedence over INF, so NIL + INF gives NIL. Two plain amounts are added as
		' Decimal.
		If mi1.isNil OrElse mi2.isNil Then
			Return New monetaryItem("NIL")
		ElseIf mi1.isInf OrElse mi2.isInf Then
			Return New monetaryItem("INF")
		Else
			Return New monetaryItem(mi1.decimalValue + mi2.decimalValue)
		End If
	End Operator

	Public Shared Operator -(ByVal mi1 As monetaryItem, ByVal mi2 As monetaryItem) As monetaryItem
		If mi1.isNil OrElse mi2.isNil Then
			Return New monetaryItem("NIL")
		ElseIf mi1.isInf OrElse mi2.isInf Then
			Return New monetaryItem("INF")
		Else
			Return New monetaryItem(mi1.decimalValue - mi2.decimalValue)
		End If
	End Operator

	Public Shared Operator =(ByVal mi1 As monetaryItem, ByVal mi2 As monetaryItem) As Boolean
		' Equals compares both sides as Double. Two NIL items are therefore unequal, because NaN
		' never equals NaN, while two INF items are equal.
		Return mi1.Equals(mi2)
	End Operator

	Public Shared Operator <>(ByVal mi1 As monetaryItem, ByVal mi2 As monetaryItem) As Boolean
		Return Not mi1.Equals(mi2)
	End Operator
	Public Shared Operator <(ByVal mi1 As monetaryItem, ByVal mi2 As monetaryItem) As Boolean
		' Ordering also uses Double: any comparison involving NIL is False, and INF sorts above
		' every amount.
		Return mi1.toDouble < mi2.toDouble
	End Operator
	Public Shared Operator >(ByVal mi1 As monetaryItem, ByVal mi2 As monetaryItem) As Boolean
		Return mi1.toDouble > mi2.toDouble
	End Operator
	Public Shared Operator <=(ByVal mi1 As monetaryItem, ByVal mi2 As monetaryItem) As Boolean
		Return mi1.toDouble <= mi2.toDouble
	End Operator
	Public Shared Operator >=(ByVal mi1 As monetaryItem, ByVal mi2 As monetaryItem) As Boolean
		Return mi1.toDouble >= mi2.toDouble
	End Operator

	Sub New(value As Object)
		Me.value(0) = value
	End Sub

	Public Overrides Function Equals(obj As Object) As Boolean
		' obj goes through the value setter, so a number, numeric text, or a NIL or INF marker can
		' be compared; any other text throws.
		Dim mi As New monetaryItem(obj)
		Return toDouble = mi.toDouble
	End Function

	Public Overrides Function ToString() As String
		If isNil Then
			Return "NIL"
		ElseIf isInf Then
			Return "INF"
		Else
			' Formatted via Double, so 12.50 prints as "12.5".
			Return Convert.ToDouble(decimalValue).ToString
		End If
	End Function

	Sub fromDouble(d As Double)

		' Negative infinity falls to the last branch, where the Decimal constructor throws
		' OverflowException.
		If Double.IsNaN(d) Then
			Me.isNil = True
		ElseIf Double.IsPositiveInfinity(d) Then
			Me.isInf = True
		Else
			' The flags are cleared before assigning, because the decimalValue setter stores zero
			' while either is set.
			Me.isNil = False
			Me.isInf = False
			Me.decimalValue = New Decimal(d)
		End If
	End Sub

	''' <summary>
	''' Used by Equals, the ordering operators and the monetaryItem branch of the value setter.
	''' </summary>
	Private Function toDouble() As Double
		If Me.isNil Then
			Return Double.NaN
		ElseIf Me.isInf Then
			Return Double.PositiveInfinity
		Else
			Return Convert.ToDouble(Me.decimalValue)
		End If
	End Function

End Structure
