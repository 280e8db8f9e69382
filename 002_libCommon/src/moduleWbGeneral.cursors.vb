' Builds cursors from vector-graphics resources and installs them on a spread control: getWbCursor
' renders the resource at the default large image size and places the hotspot at the matching
' point, and setWbCursors assigns the result to one cursor type.
Imports FarPoint.Win
Imports FarPoint.Win.Spread
Imports GrapeCity.Windows.SpreadSheet.Data
Imports libCommon.classUndoRedoData
Imports GrapeCity.Windows.SpreadSheet
Imports System.Net.Http

Partial Public Module moduleWbGeneral

#Region "Mouse Cursors"

#Region "wb Cursors"
  Private Sub setWbCursors(ByVal wb As FpSpread, ByVal v As classVectorGraphics, ByVal cursorType As CursorType, ByVal resource As Byte(), ByVal svgSize As Size, ByVal relativeOffset As Point)
    Dim obj As System.Windows.Forms.Cursor
    obj = getWbCursor(v, resource, svgSize, relativeOffset)
    wb.SetCursor(cursorType, obj)
  End Sub
  Function getWbCursor(ByVal v As classVectorGraphics, ByVal resource As Byte(), ByVal svgSize As Size, ByVal relativeOffset As Point) As System.Windows.Forms.Cursor
    Dim ptTwips As Point
    ' Scales the hotspot from SVG units to twips by proportion, e.g. offset (8,4) on a 16x16 SVG
    ' lands at half the width and a quarter of the height.
    ptTwips = New Point(CInt(relativeOffset.X / svgSize.Width * defaultLargeImageSizeInTwips.Width), CInt(relativeOffset.Y / svgSize.Height * defaultLargeImageSizeInTwips.Height))
    Dim ptPixels As Point = twipsToPixels(ptTwips)
    Dim bm As New Bitmap(v.getResourceBitmap(resource, defaultLargeImageSizeInTwips, Nothing))
    Return cursorCreator.CreateCursor(bm, ptPixels.X, ptPixels.Y, False)
  End Function
#End Region

#End Region


End Module
