' Turns a bitmap into a Windows cursor with CreateIconIndirect. The bitmap is redrawn into a copy,
' made transparent and turned into two GDI bitmaps used as colour and mask; the hotspot is given
' in pixels, and fIcon False makes the result a cursor rather than an icon. The Finally block
' frees the GDI bitmaps and the copy whether or not creation succeeds.
Imports System.Runtime.InteropServices

Public Class cursorCreator
    ''' <summary>
    ''' Sequential layout makes the structure match the Win32 ICONINFO that is passed by reference.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)>
    Private Structure ICONINFO
        Public fIcon As Boolean
        Public xHotspot As Integer
        Public yHotspot As Integer
        Public hbmMask As IntPtr
        Public hbmColor As IntPtr
    End Structure

    Private Declare Function CreateIconIndirect Lib "user32.dll" (ByRef info As ICONINFO) As IntPtr
    ''' <summary>
    ''' This overload disposes bmp once the cursor is built.
    ''' </summary>
    Public Shared Function CreateCursor(bmp As Bitmap, xHotSpot As Integer, yHotSpot As Integer) As Cursor
        Return CreateCursor(bmp, xHotSpot, yHotSpot, True)
    End Function

    Public Shared Function CreateCursor(bmp As Bitmap, xHotSpot As Integer, yHotSpot As Integer, destroyOriginal As Boolean) As Cursor
        Dim newCursor As IntPtr = IntPtr.Zero
        Dim tmp As Bitmap = Nothing
        Dim tmpg As Graphics = Nothing
        Dim iconInfoData As New ICONINFO()
        Try


            tmp = New Bitmap(bmp.Width, bmp.Height)
            tmpg = Graphics.FromImage(tmp)
            'Caveat:  the cursor will be 'pixelated' when the application is resized because the size will not be changed - cursors do not change sizes much.
            tmpg.InterpolationMode = moduleSysGraphics.getInterpolationMode(False, "")
            tmpg.DrawImage(bmp, 0, 0)
            ' MakeTransparent with no colour argument uses the bottom-left pixel's colour as the
            ' transparent colour.
            tmp.MakeTransparent()
            iconInfoData.hbmColor = tmp.GetHbitmap()
            iconInfoData.hbmMask = tmp.GetHbitmap()
            iconInfoData.xHotspot = CInt(xHotSpot)
            iconInfoData.yHotspot = CInt(yHotSpot)
            iconInfoData.fIcon = False

            newCursor = CreateIconIndirect(iconInfoData)
            Return New Cursor(newCursor)
        Catch
            Throw
        Finally


            ' CreateIconIndirect copies the bitmaps it is given, so the GetHbitmap handles can be
            ' deleted right after the call.
            If iconInfoData.hbmColor <> IntPtr.Zero Then DeleteObject(iconInfoData.hbmColor)
            If iconInfoData.hbmMask <> IntPtr.Zero Then DeleteObject(iconInfoData.hbmMask)
            If tmpg IsNot Nothing Then tmpg.Dispose()
            If tmp IsNot Nothing Then tmp.Dispose()
            If destroyOriginal Then bmp.Dispose()
        End Try
    End Function

    Private Declare Function DestroyIcon Lib "user32.dll" (ByVal hIcon As IntPtr) As Int32
    Private Declare Function DeleteObject Lib "gdi32.dll" (ByVal hObject As IntPtr) As Boolean
End Class
