''' <summary>
''' Watches mouse movement over one spread control and raises mouseItemChanged only when the cell or
''' area under the pointer changes. Subscribers fill the event args with a context menu and tooltip
''' text. After the event returns, the helper attaches that menu to the control and shows the text
''' in whichever of the two shared tooltips the args ask for.
''' </summary>
Public Class classWbMouseHelper
	Dim wb As FarPoint.Win.Spread.FpSpread
	Public cellInfo As classCellInfo

	Public Event mouseItemChanged As EventHandler(Of classWbMouseEventArgs)


	Public Sub New(wb As FarPoint.Win.Spread.FpSpread)
		Me.wb = wb
		AddHandler wb.MouseMove, AddressOf wb_MouseMove
	End Sub

	Private Sub wb_MouseMove(sender As Object, e As MouseEventArgs)
		Dim currentCellInfo As classCellInfo = getCellInfoFromPoint(Me.wb, e.X, e.Y)


		' Object.Equals goes through classCellInfo.Equals, so moving within the same cell raises
		' nothing.
		If Not Object.Equals(Me.cellInfo, currentCellInfo) Then

			Me.cellInfo = currentCellInfo

			Dim args As New classWbMouseEventArgs(Me.cellInfo)
			RaiseEvent mouseItemChanged(Me, args)
			If Not IsNothing(args.cm) Then
				ch.SetC1ContextMenu(wb, args.cm)
			End If
			' With no tooltip text, both tooltips are hidden and cleared.
			If String.IsNullOrEmpty(args.tooltip) Then
				tooltips.mainSttInfo.Hide()
				tooltips.mainSttAction.Hide()
				'reset tooltip size
				tooltips.mainSttInfo.SetToolTip(wb, "") 'otherwise it will be very slow
				tooltips.mainSttAction.SetToolTip(wb, "") 'otherwise it will be very slow
			End If

			' Only the tooltip of the requested type receives the text.
			If args.toolTipType = enumTooltipType.action Then
				tooltips.mainSttAction.Hide()
				tooltips.mainSttAction.SetToolTip(wb, args.tooltip)
			End If
			If args.toolTipType = enumTooltipType.info Then
				tooltips.mainSttInfo.Hide()
				tooltips.mainSttInfo.SetToolTip(wb, args.tooltip)
			End If

		End If
	End Sub


	Private Function getDefaultWbTooltip(cellInfo As classCellInfo) As String
		Return (Nothing)
	End Function


	Public Class classWbMouseEventArgs


		Public Property cellInfo As classCellInfo
		Public Property cm As C1.Win.C1Command.C1ContextMenu
		Public Property toolTipType As enumTooltipType

		Public Property tooltip As String


		Public Sub New(cellInfo As classCellInfo)
			Me.cellInfo = cellInfo
		End Sub

	End Class

End Class
