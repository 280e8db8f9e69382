''' <summary>
''' Describes one hit-test result in a spread control: the sheet, the kind of area hit, and the row
''' and column. Equality compares all four fields, so two lookups on the same spot compare equal.
''' The hash combines the same four fields with XOR.
''' </summary>
Public Class classCellInfo
	Public ws As FarPoint.Win.Spread.SheetView
	Public HitTestType As FarPoint.Win.Spread.HitTestType
	Public rowIndex As Integer
	Public columnIndex As Integer


	Public Overrides Function Equals(obj As Object) As Boolean
		Dim x As classCellInfo = TryCast(obj, classCellInfo)
		If x Is Nothing Then Return False
		Return Equals(Me, x)
	End Function


	Overloads Function Equals(x As classCellInfo, y As classCellInfo) As Boolean
		' Two Nothing values count as equal, and one Nothing never equals an instance.
		If x Is Nothing OrElse y Is Nothing Then Return x Is y
		Return (Object.Equals(x.ws, y.ws) AndAlso
				Object.Equals(x.HitTestType, y.HitTestType) AndAlso
				Object.Equals(x.rowIndex, y.rowIndex) AndAlso
				Object.Equals(x.columnIndex, y.columnIndex))
	End Function

	Public Overrides Function GetHashCode() As Integer
		Return Me.ws.GetHashCode Xor Me.HitTestType.GetHashCode Xor Me.rowIndex.GetHashCode Xor Me.columnIndex.GetHashCode
	End Function
	Public Overrides Function toString() As String
		Return $"ws:{ ws.TitleInfo.Text} HitTestType:{HitTestType.toString} rowIndex:{rowIndex} columnIndex:{columnIndex}"
	End Function
End Class
