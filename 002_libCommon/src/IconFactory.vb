Imports System.IO

''' <summary>
''' Writes PNG bitmaps into one multi-size ICO file.
''' </summary>
Public Class IconFactory

    ''' <summary>
    ''' 256 is the largest size an ICO entry can describe; its width and height bytes store it as 0.
    ''' </summary>
    Public Const MaxIconWidth As Int32 = 256, MaxIconHeight As Int32 = 256

    Private Const HeaderReserved As UInt16 = 0, HeaderIconType As UInt16 = 1, HeaderLength As Byte = 6

    Private Const EntryReserved As Byte = 0, EntryLength As Byte = 16

    Private Const PngColorsInPalette As Byte = 0, PngColorPlanes As UInt16 = 1

    Public Shared Function getIcon(ByVal svg As Byte(), Optional ByVal reColor As Color = Nothing) As Icon
        ' Each size is rendered from the vector data rather than scaled from another bitmap.
        Dim _sizes As Integer() = {16, 24, 32, 48, 64, 96, 128, 224, 256}

        Dim _bmps As New List(Of Bitmap)
        Dim _pngStreams As New List(Of MemoryStream)
        Using msIcon As New MemoryStream
            Using th As New classVectorGraphics
                For Each _s As Integer In _sizes
                    ' getResourceBitmap is given twips, so pixel sizes are converted first.
                    Dim _sz As Size = pixelsToTwips(New Size(_s, _s))
                    Dim _bmp As Image = th.getResourceBitmap(svg, _sz, reColor)

                    ' Saving as PNG and reloading gives a bitmap whose RawFormat is PNG, which
                    ' ThrowForInvalidPngs requires.
                    Dim tmpPngStream As New MemoryStream
                    _bmp.Save(tmpPngStream, System.Drawing.Imaging.ImageFormat.Png)
                    _bmp.Dispose()
                    Dim img As Bitmap = New Bitmap(tmpPngStream)
                    _bmps.Add(img)
                    _pngStreams.Add(tmpPngStream)
                Next
            End Using
            IconFactory.SavePngsAsIcon(_bmps, msIcon)
            ' Rewind so Icon reads from the start of the written data.
            msIcon.Position = 0
            Try
                getIcon = New Icon(msIcon)
            Catch ex As ArgumentException
                ' A runtime that cannot read PNG icon entries (Mono) gets the icon from the 32 pixel bitmap.
                getIcon = Icon.FromHandle(_bmps(2).GetHicon())
            Finally
                For Each _b As Bitmap In _bmps
                    _b.Dispose()
                Next
                For Each _ms As MemoryStream In _pngStreams
                    _ms.Dispose()
                Next
            End Try
        End Using
    End Function

    ''' <summary>
    '''     Saves list of Png's as a mult-resolution Ico file.
    ''' </summary>
    ''' <param name="images">List of pngs to be saved as Ico. Each image must be Png 32bppArgb and less than or equal to 256 x 256.</param>
    ''' <param name="stream">Destination stream.</param>
    ''' <exception cref="ArgumentNullException">Thrown when images or stream is null.</exception>
    ''' <exception cref="InvalidOperationException">
    '''     Thrown when any image if not Png 32bppArgb or image is larger than 256 x 256, or there are no
    '''     valid images specified.
    ''' </exception>
    Public Shared Sub SavePngsAsIcon(ByVal images As IEnumerable(Of Bitmap), ByRef stream As Stream)
        If images Is Nothing Then Throw New ArgumentNullException("images")

        If stream Is Nothing Then Throw New ArgumentNullException("stream")

        ThrowForInvalidPngs(images)

        ' Entries are written smallest first, ordered by width, then by height.
        Dim orderedImages As Bitmap() = images.OrderBy(Function(i) i.Width).ThenBy(Function(i) i.Height).ToArray

        '' http://www.codeproject.com/Articles/19045/Manipulating-ICO-files-in-C
        '' http://blogs.msdn.com/b/oldnewthing/archive/2010/10/19/10078285.aspx
        '' write out the header

        Using writer As New BinaryWriter(stream, System.Text.Encoding.ASCII, True)
            '' ICONDIR structure
            writer.Write(HeaderReserved)
            ' Type 1 marks an icon file rather than a cursor file.
            writer.Write(HeaderIconType)
            writer.Write(CUShort(orderedImages.Length))

            Dim imageArrays As New Dictionary(Of UInt32, Byte())()
            Dim dwImageBytes As UInt32 = 0
            ' Image data starts after the 6-byte header and one 16-byte entry per image. For nine
            ' images that is 6 + 144 = 150.
            Dim dwImageOffset As UInt32 = CUInt(HeaderLength + (EntryLength * orderedImages.Length))

            '' Add image entries and file data
            For i As Integer = 0 To orderedImages.Length - 1
                Dim img As Bitmap = orderedImages(i)

                '' ICONDIRENTRY structure
                Dim imageBytes As Byte() = CreateImageBuffer(img)
                ' Each image follows the previous one. If the first PNG is 800 bytes, the second
                ' starts at 950.
                Dim imageOffset As UInt32 = dwImageOffset + dwImageBytes

                writer.Write(GetIconWidth(img))
                '   BYTE    bWidth;          // Width, in pixels, of the image
                writer.Write(GetIconHeight(img))
                '   BYTE    bHeight;         // Height, in pixels, of the image
                writer.Write(PngColorsInPalette)
                '   BYTE    bColorCount;     // Number of colors in image (0 if >=8bpp)
                writer.Write(EntryReserved)
                '   BYTE    bReserved;       // Reserved

                writer.Write(PngColorPlanes)
                '   WORD    wPlanes;         // Color Planes
                writer.Write(CUShort(Image.GetPixelFormatSize(img.PixelFormat)))
                '   WORD    wBitCount;       // Bits per pixel
                writer.Write(CUInt(imageBytes.Length))
                '   DWORD   dwBytesInRes;     // How many bytes in this resource?
                writer.Write(imageOffset)
                '   DWORD   dwImageOffset;    // Where in the file is this image?

                dwImageBytes += CUInt(imageBytes.Length)

                '' Write to the image data collection
                imageArrays.Add(imageOffset, imageBytes)
            Next

            '' write out the image data
            For Each pair As KeyValuePair(Of UInt32, Byte()) In imageArrays
                ' Offsets are absolute, so the stream must be seekable and start at position 0
                ' when this method begins.
                writer.BaseStream.Seek(pair.Key, SeekOrigin.Begin)
                writer.Write(pair.Value)
            Next
        End Using
    End Sub

    Private Shared Sub ThrowForInvalidPngs(ByVal images As IEnumerable(Of Bitmap))
        For Each png As Bitmap In images
            If png.PixelFormat <> Imaging.PixelFormat.Format32bppArgb Then Throw New InvalidOperationException(String.Format("Required pixel format is PixelFormat.{0}.", Imaging.PixelFormat.Format32bppArgb.ToString()))
            ' The PNG bytes are copied into the file unchanged, so the source must already be PNG.
            If Not Equals(png.RawFormat.Guid, Imaging.ImageFormat.Png.Guid) Then Throw New InvalidOperationException("Required image format is a portable network graphic (png).")

            If png.Width > MaxIconWidth OrElse png.Height > MaxIconHeight Then Throw New InvalidOperationException(String.Format("Dimensions must be less than or equal to {0}x{1}", MaxIconWidth, MaxIconHeight))
        Next
    End Sub

    Private Shared Function GetIconHeight(ByVal bmp As Bitmap) As Byte
        ' 0 stands for 256. Larger sizes are rejected earlier, so CByte cannot overflow.
        GetIconHeight = If((bmp.Height = MaxIconHeight), CByte(0), CByte(bmp.Height))
    End Function

    Private Shared Function GetIconWidth(ByVal bmp As Bitmap) As Byte
        GetIconWidth = If((bmp.Width = MaxIconWidth), CByte(0), CByte(bmp.Width))
    End Function

    Private Shared Function CreateImageBuffer(ByVal bmp As Bitmap) As Byte()
        Using ms = New MemoryStream
            ' Saving in RawFormat keeps the PNG encoding the entry describes.
            bmp.Save(ms, bmp.RawFormat)
            CreateImageBuffer = ms.ToArray()
        End Using
    End Function
End Class
