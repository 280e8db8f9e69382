''' <summary>
''' Builds a Windows cursor from a bitmap scaled by the screen scaling factor.
''' </summary>
Public Class cursorCreator
    'https://www.codeproject.com/Tips/1168381/How-to-Create-Custom-Mouse-Cursor-Programmatically
    Private Structure IconInfo
        Public fIcon As Boolean
        Public xHotspot As Integer
        Public yHotspot As Integer
        Public hbmMask As IntPtr
        Public hbmColor As IntPtr
    End Structure

    <System.Runtime.InteropServices.DllImportAttribute("user32.dll")>
    Private Shared Function CreateIconIndirect(ByVal pIconInfo As IntPtr) As IntPtr
    End Function

    <System.Runtime.InteropServices.DllImportAttribute("user32.dll", CharSet:=System.Runtime.InteropServices.CharSet.Auto)>
    Public Shared Function DestroyIcon(ByVal handle As IntPtr) As Boolean
    End Function

    <System.Runtime.InteropServices.DllImportAttribute("gdi32.dll")>
    Public Shared Function DeleteObject(ByVal hObject As IntPtr) As Boolean
    End Function

    Public Shared Function CreateCursor(ByVal bmp As Bitmap, ByVal xHotspot As Integer, ByVal yHotspot As Integer, Optional ByVal flip As Boolean = False) As Cursor
        Dim SF As Single = getScalingFactor()

        ' The hotspot is not scaled, so it is given in pixels of the scaled bitmap. A factor of
        ' 1.5 makes a 32x32 picture 48x48.
        bmp = New Bitmap(bmp, CInt(bmp.Width * SF), CInt(bmp.Height * SF))
        If flip Then
            bmp.RotateFlip(RotateFlipType.RotateNoneFlipX)
            ' Mirrors the hotspot with the picture: x 5 in a 48-wide bitmap becomes 43.
            xHotspot = bmp.Width - xHotspot
        End If
        Dim tmp As New IconInfo()
        tmp.xHotspot = xHotspot
        tmp.yHotspot = yHotspot
        ' False marks this as a cursor, so the hotspot fields are used.
        tmp.fIcon = False
        tmp.hbmMask = bmp.GetHbitmap()
        tmp.hbmColor = bmp.GetHbitmap()

        ' CreateIconIndirect takes a pointer, so the structure is copied to unmanaged memory.
        Dim ptrIcon As IntPtr = System.Runtime.InteropServices.Marshal.AllocHGlobal(System.Runtime.InteropServices.Marshal.SizeOf(tmp))
        System.Runtime.InteropServices.Marshal.StructureToPtr(tmp, ptrIcon, True)

        Dim cursorHandle As IntPtr = CreateIconIndirect(ptrIcon)

        DestroyIcon(ptrIcon)
        ' The bitmaps can go once the cursor exists, because CreateIconIndirect copies them.
        DeleteObject(tmp.hbmMask)
        DeleteObject(tmp.hbmColor)

        Return New Cursor(cursorHandle)
    End Function
End Class
