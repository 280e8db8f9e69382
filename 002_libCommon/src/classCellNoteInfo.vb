''' <summary>
''' Holds the note indicator renderer and sticky-note style used for cell notes, with the note's
''' size, margins and shadow taken from twip-based defaults.
''' </summary>
Public Class classCellNoteInfo


	Property cellNoteIndicatorRenderer As New FarPoint.Win.Spread.TriangleNoteIndicatorRenderer(defaultNoteIndicatorcolor)
	Property stickyNoteStyleInfo As New FarPoint.Win.Spread.DrawingSpace.StickyNoteStyleInfo With {.CanSize = FarPoint.Win.Spread.DrawingSpace.Sizing.HeightAndWidth}

	Public Sub New()
		refresh()
	End Sub

	''' <summary>
	''' Converts each twip default to pixels; the constructor calls this, and it can be called again
	''' to reapply them.
	''' </summary>
	Sub refresh()
		With stickyNoteStyleInfo
			.Width = twipsToPixels(defaultStickyNoteSizeInTwips.Width)
			.Height = twipsToPixels(defaultStickyNoteSizeInTwips.Height)
			Dim paddingPx = twipsToPixels(defaultValueCellPaddingInTwips)
			.MarginLeft = paddingPx.Left
			.MarginTop = paddingPx.Top
			.MarginRight = paddingPx.Right
			.MarginBottom = paddingPx.Bottom
			.ShadowOffsetX = twipsToPixels(defaultStickyNoteShadowOffsetInTwips.X)
			.ShadowOffsetY = twipsToPixels(defaultStickyNoteShadowOffsetInTwips.Y)
		End With
	End Sub


End Class
