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
            ' Mirrors the hotspot with the picture: x 5 in a 48-wide bitmap becomes 42.
            xHotspot = bmp.Width - 1 - xHotspot
        End If
        ' Off Windows there is no user32, so the cursor is read from a .cur image instead.
        If Environment.OSVersion.Platform <> PlatformID.Win32NT Then
            Dim curCursor As Cursor = createCursorFromCurImage(bmp, xHotspot, yHotspot)
            bmp.Dispose()
            Return curCursor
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

        System.Runtime.InteropServices.Marshal.FreeHGlobal(ptrIcon)
        ' The bitmaps can go once the cursor exists, because CreateIconIndirect copies them.
        DeleteObject(tmp.hbmMask)
        DeleteObject(tmp.hbmColor)
        bmp.Dispose()

        Return New Cursor(cursorHandle)
    End Function

    ''' <summary>
    ''' A cursor read from a .cur image of bmp: one 32-bit (BGRA) entry with the hotspot, whose AND
    ''' mask marks the fully transparent pixels.
    ''' </summary>
    Private Shared Function createCursorFromCurImage(bmp As Bitmap, xHotspot As Integer, yHotspot As Integer) As Cursor
        Dim w As Integer = bmp.Width, h As Integer = bmp.Height
        Dim maskStride As Integer = ((w + 31) \ 32) * 4
        Dim imageSize As Integer = w * h * 4 + maskStride * h
        Using ms As New IO.MemoryStream, bw As New IO.BinaryWriter(ms)
            ' Cursor directory (reserved, type 2, one entry) and its entry, the image following at 22.
            bw.Write(0US) : bw.Write(2US) : bw.Write(1US)
            bw.Write(CByte(w And 255)) : bw.Write(CByte(h And 255)) : bw.Write(CByte(0)) : bw.Write(CByte(0))
            bw.Write(CUShort(xHotspot)) : bw.Write(CUShort(yHotspot))
            bw.Write(40 + imageSize) : bw.Write(22)
            ' BITMAPINFOHEADER; the height counts the colour rows and the mask rows.
            bw.Write(40) : bw.Write(w) : bw.Write(h * 2) : bw.Write(1US) : bw.Write(32US)
            bw.Write(0) : bw.Write(imageSize) : bw.Write(0) : bw.Write(0) : bw.Write(0) : bw.Write(0)
            ' Rows run bottom-up.
            For y As Integer = h - 1 To 0 Step -1
                For x As Integer = 0 To w - 1
                    bw.Write(bmp.GetPixel(x, y).ToArgb())
                Next
            Next
            For y As Integer = h - 1 To 0 Step -1
                Dim row(maskStride - 1) As Byte
                For x As Integer = 0 To w - 1
                    If bmp.GetPixel(x, y).A = 0 Then row(x \ 8) = row(x \ 8) Or CByte(&H80 >> (x Mod 8))
                Next
                bw.Write(row)
            Next
            bw.Flush()
            ms.Position = 0
            Return New Cursor(ms)
        End Using
    End Function
End Class
