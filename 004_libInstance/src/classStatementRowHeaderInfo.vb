' Takes a mouse point over a Spread sheet and describes the row header under it, if any. It
' records the row index, the line item stored as that header cell's value, the header cell
' rectangle, and the rectangle of the small header image at the current zoom. It also records
' whether the point falls inside that image. tryGet fills a new instance and returns True only
' when the hit is a row header with a non-negative row.
Imports FarPoint.Win.Spread
Imports libCommon

Public Class classStatementRowHeaderInfo
    Public rowIndex As Integer
    Public lineItem As classLineItem

    Public point As Point
    Public rectangle As Rectangle
    Public imageRectangle As Rectangle
    Public isInImage As Boolean = False

    Public Shared Function tryGet(ByRef info As classStatementRowHeaderInfo, ws As SheetView, point As Point) As Boolean
        Dim success As Boolean
        Dim spread As FpSpread = ws.FpSpread
        Dim hitInfo As HitTestInformation
        Dim headerInfo As New HeaderHitTestInformation
        success = False
        hitInfo = spread.HitTest(point.X, point.Y)
        If Not IsNothing(hitInfo) Then
            headerInfo = hitInfo.HeaderInfo
            If hitInfo.Type = HitTestType.RowHeader Then
                ' info is replaced on every row-header hit, even when the row then turns out to be
                ' negative and False is returned.
                info = New classStatementRowHeaderInfo()
                info.rowIndex = headerInfo.Row
                If info.rowIndex > -1 Then
                    info.rectangle = spread.GetRootWorkbook().GetRowHeaderCellRectangle(hitInfo.RowViewport, info.rowIndex, 0)
                    info.lineItem = CType(ws.RowHeader.Cells(info.rowIndex, 0).Value, classLineItem)
                    ' The image size is the default small size in twips, scaled by the sheet zoom
                    ' and then converted to pixels, so the image hit area follows the zoom.
                    Dim imageSize As Size = twipsToPixels(zoomSize(defaultSmallImageSizeInTwips, ws.ZoomFactor))
                    info.imageRectangle = classWsRowHeaderRenderer.getImageRectangle(CType(info.lineItem, classWsRow), imageSize, info.rectangle)
                    info.isInImage = info.imageRectangle.Contains(point)
                    success = True
                End If
            End If
        End If
        Return success
    End Function

    Public Enum enumOver
        minus = -1
        [nothing] = 0
        plus = 1
        equals = 2
    End Enum

End Class
