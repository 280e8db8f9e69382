''' <summary>
''' Keeps a ribbon zoom combo, trackbar and button in step with the zoom of the current spread
''' control. Changes made in the ribbon set the state to zoom and write the factor to the active
''' sheet. Zooming done on the spread itself sets the state to userZooming. Either state starts a
''' 500 ms timer whose tick settles the state to zoomed. Reaching zoomed raises zoomingComplete and
''' repaints the visible rows. The updatingZoomControls flag stops the helper's own writes to the
''' controls from being handled as user input.
''' </summary>
Public Class classWbZoomHelper
	Dim WithEvents rcbZoom As C1.Win.Ribbon.RibbonComboBox
	Dim WithEvents rtbZoom As C1.Win.Ribbon.RibbonTrackBar
	Dim WithEvents rbZoom As C1.Win.Ribbon.RibbonButton

	''' <summary>
	''' An index into this array is both the combo item index and the trackbar value.
	''' </summary>
	Dim zoomSettings() As Single = {0.3, 0.4, 0.5, 0.6, 0.7, 0.75, 0.8, 0.85, 0.9, 0.95, 1.0, 1.25, 1.5, 1.75, 2.0, 2.25, 2.5, 2.75, 3, 3.5, 4}
	Dim WithEvents zoomTimer As New System.Windows.Forms.Timer

	Event zooming As EventHandler(Of zoomingEventArgs)
	Event zoomingComplete As EventHandler(Of EventArgs)

	Public Class zoomingEventArgs

		Public Property zoomingState As enumZoomingState
		Public Property zoomFactor As Single

		Public Sub New(newZoomingState As enumZoomingState, newZoomFactor As Single)
			zoomingState = newZoomingState
			zoomFactor = newZoomFactor
		End Sub

	End Class

	Public Sub New(newRcbZoom As C1.Win.Ribbon.RibbonComboBox, newRtbZoom As C1.Win.Ribbon.RibbonTrackBar, newRbZoom As C1.Win.Ribbon.RibbonButton)
		rcbZoom = newRcbZoom
		rtbZoom = newRtbZoom
		rbZoom = newRbZoom

		For Each zoomItem In zoomSettings
			' Each item shows the factor as a percentage (0.75 as 75 %) and keeps the raw factor
			' in Tag, which rcbZoom_changed reads back.
			rcbZoom.Items.Add(zoomItem.ToString("p0")).Tag = zoomItem
		Next

		Using gr = rcbZoom.StatusBar.CreateGraphics()
			rcbZoom.TextAreaWidth = getOptimizedRcbTextAreaWidth(gr, rcbZoom)
		End Using

		rtbZoom.Minimum = 0
		rtbZoom.Maximum = zoomSettings.Count - 1
		rtbZoom.StepFrequency = 1

		' (21 - 1) / 2 = 10 selects 1.0, the 100% preset.
		rcbZoom.SelectedIndex = (zoomSettings.Count - 1) / 2
	End Sub


	Public Property zoomingState As enumZoomingState
		Get
			Return (_zoomingState)
		End Get
		Set(newZoomingState As enumZoomingState)
			_zoomingState = newZoomingState


			' This is a bitwise test, so any state sharing a bit with userZooming or zoom keeps
			' the timer running.
			If (newZoomingState And (enumZoomingState.userZooming + enumZoomingState.zoom)) Then
				'last message is a zoom event
				'set timer. when there is no more zoom wheel events for a time, its actual zoom
				zoomTimer.Interval = 500
				zoomTimer.Enabled = True
			Else
				' In the settled state: stop the timer, announce completion, and invalidate each
				' viewport's visible rows, clamping the bottom row to the sheet's last row.
				zoomTimer.Enabled = False
				RaiseEvent zoomingComplete(wb, EventArgs.Empty)
				If Not IsNothing(wb) AndAlso Not IsNothing(wb.ActiveSheet) Then
					For i As Integer = 0 To wb.GetRowViewportCount - 1
						Dim fromRow = wb.GetViewportTopRow(i)
						Dim toRow = Math.Min(wb.GetViewportBottomRow(i), wb.ActiveSheet.RowCount - 1)
						wb.ActiveSheet.Rows(fromRow, toRow).Invalidate()
					Next
				End If
			End If

		End Set
	End Property
	Private _zoomingState As enumZoomingState

	Public Property zoomFactor As Single
		Get
			Return (_zoomFactor)
		End Get
		Set(newZoomFactor As Single)
			_zoomFactor = newZoomFactor
			' A factor that arrives during userZooming comes from the spread's own zoom event, so
			' it is not written back to the sheet.
			If (zoomingState = enumZoomingState.zoom) AndAlso Not IsNothing(wb) AndAlso Not IsNothing(wb.ActiveSheet) Then
				wb.ActiveSheet.ZoomFactor = _zoomFactor
			End If
			' This changes the combo and trackbar; updatingZoomControls keeps their handlers from acting on it.
			Me.setZoomControls(_zoomFactor)
			RaiseEvent zooming(wb, New zoomingEventArgs(_zoomingState, _zoomFactor))
		End Set
	End Property
	Private _zoomFactor As Single

	Public Property wb As FarPoint.Win.Spread.FpSpread
		Get
			Return (_wb)
		End Get
		Set(newWb As FarPoint.Win.Spread.FpSpread)

			' On a new control, the state settles first, the handlers move from the old control to
			' the new one, and the new sheet's factor is then loaded into the controls.
			If objectsDifferent(_wb, newWb) Then
				zoomingState = enumZoomingState.zoomed

				If Not IsNothing(_wb) Then
					RemoveHandler _wb.GotFocus, AddressOf wb_gotFocus

					RemoveHandler _wb.ActiveSheetChanged, AddressOf wb_ActiveSheetChanged
					RemoveHandler _wb.UserZooming, AddressOf wb_userZooming

				End If
				_wb = newWb
				If Not IsNothing(_wb) Then _wb.MinZoomFactor = 0.4

				If Not IsNothing(_wb) Then
					AddHandler _wb.GotFocus, AddressOf wb_gotFocus
					AddHandler _wb.ActiveSheetChanged, AddressOf wb_ActiveSheetChanged
					AddHandler _wb.UserZooming, AddressOf wb_userZooming
					If Not IsNothing(_wb.ActiveSheet) Then
						zoomFactor = _wb.ActiveSheet.ZoomFactor
					Else

						zoomFactor = _wb.ZoomFactor
					End If

					wb.MinZoomFactor = WB_MINIMUM_ZOOM
				End If
			End If
		End Set
	End Property
	Private _wb As FarPoint.Win.Spread.FpSpread




	Private Sub wb_gotFocus(sender As Object, e As EventArgs)
		wb = sender
	End Sub

	Private Sub wb_userZooming(sender As Object, e As FarPoint.Win.Spread.ZoomEventArgs)
		zoomingState = enumZoomingState.userZooming
		zoomFactor = e.NewZoomFactor
	End Sub
	Private Sub wb_ActiveSheetChanged(sender As Object, e As EventArgs)
		zoomingState = enumZoomingState.zoomed
		If Not IsNothing(wb.ActiveSheet) Then

			zoomFactor = wb.ActiveSheet.ZoomFactor
		End If
	End Sub

	Private Sub rcbZoom_changed(sender As Object, e As EventArgs) Handles rcbZoom.SelectedIndexChanged,
		rcbZoom.ChangeCommitted
		' A SelectedIndex of -1 (typed text) falls back to 1. The result is clamped to the allowed
		' zoom range.
		If zoomingState <> enumZoomingState.userZooming AndAlso Not updatingZoomControls Then
			Dim newZoomFactor As Single = 1
			If (rcbZoom.SelectedIndex > -1) Then newZoomFactor = rcbZoom.SelectedItem.Tag
			zoomingState = enumZoomingState.zoom
			zoomFactor = forceBetween(WB_MINIMUM_ZOOM, WB_MAXIMUM_ZOOM, newZoomFactor)
		End If
	End Sub

	Private Sub rtbZoom_ValueChanged(sender As Object, e As EventArgs) Handles rtbZoom.ValueChanged
		If zoomingState <> enumZoomingState.userZooming AndAlso Not updatingZoomControls Then
			zoomingState = enumZoomingState.zoom
			zoomFactor = Me.zoomSettings(Me.rtbZoom.Value)
		End If
	End Sub

	Private Sub rbZoom_Click(sender As Object, e As EventArgs) Handles rbZoom.Click
		' Ctrl+click resets the zoom to 100%; a plain click shows or hides the combo and trackbar
		' together.
		If My.Computer.Keyboard.CtrlKeyDown Then
			zoomingState = enumZoomingState.zoom
			zoomFactor = 1
		Else
			If rcbZoom.Visible Then
				rcbZoom.Visible = False
				rtbZoom.Visible = False
			Else
				rcbZoom.Visible = True
				rtbZoom.Visible = True
			End If
		End If
	End Sub

	Private Sub setZoomControls(zoomFactor As Single)
		' The combo selects the nearest preset, but its text shows the exact factor, so 1.1
		' displays as 110 % while the trackbar sits on the nearest preset.
		Dim nearestZoomIndex As Integer = moduleSysControls.getRcbIndexNearest(Me.rcbZoom, zoomFactor)
		updatingZoomControls = True
		Try
			rcbZoom.SelectedIndex = nearestZoomIndex
			rcbZoom.Text = zoomFactor.ToString("P0")
			rtbZoom.Value = nearestZoomIndex
		Finally
			updatingZoomControls = False
		End Try
	End Sub
	Private updatingZoomControls As Boolean

	Private Sub zoomTimer_Tick(sender As Object, e As EventArgs) Handles zoomTimer.Tick
		' Fires once after zooming stops; settling to zoomed raises zoomingComplete and repaints.
		zoomTimer.Enabled = False
		zoomingState = enumZoomingState.zoomed
	End Sub

End Class
