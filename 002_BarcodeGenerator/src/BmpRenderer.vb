' Encodes the RGB raster from RasterRenderer.RenderRgb as an uncompressed 24-bit BMP file in
' memory. The raster is read row-major, three bytes per pixel, top row first. The output is the
' 54-byte header, then the rows from the bottom up, with each pixel reordered to blue, green, red
' and each row padded to a four-byte boundary.
Imports System

Friend NotInheritable Class BmpRenderer
    Private Sub New()
    End Sub

    Public Shared Function Render(result As BarcodeResult, options As BarcodeOptions) As Byte()
        Dim width As Integer = 0
        Dim height As Integer = 0
        ' RenderRgb reports the raster size through width and height, and every size below is
        ' derived from them.
        Dim rgb = RasterRenderer.RenderRgb(result, options, width, height)

        'Minimal 24-bit BMP encoder (BITMAPFILEHEADER + BITMAPINFOHEADER + bottom-up pixel data)
        'Row stride is DWORD-aligned.
        Dim rowStride = (((width * 3) + 3) \ 4) * 4
        ' Example: width 5 gives 15 pixel bytes per row, which rounds up to a stride of 16 with
        ' one pad byte.
        Dim pixelBytes = rowStride * height
        Dim fileSize = 54 + pixelBytes

        Using stream = New System.IO.MemoryStream()
            Using writer = New System.IO.BinaryWriter(stream)
                'BITMAPFILEHEADER (14 bytes)
                writer.Write(CByte(66))        '"B"
                writer.Write(CByte(77))        '"M"
                ' BinaryWriter writes integers little-endian, as BMP requires, and fileSize counts
                ' both headers (14 + 40 = 54) plus the padded pixel rows.
                writer.Write(fileSize)
                writer.Write(CShort(0))
                writer.Write(CShort(0))
                writer.Write(54)

                'BITMAPINFOHEADER (40 bytes)
                writer.Write(40)
                writer.Write(width)
                ' A positive height tells readers that the rows are stored bottom-up, which
                ' matches the reversed row loop below.
                writer.Write(height)
                writer.Write(CShort(1))        'planes
                writer.Write(CShort(24))       'bits per pixel
                writer.Write(0)                'BI_RGB, no compression
                writer.Write(pixelBytes)
                writer.Write(2835)             '~72 DPI horizontal
                writer.Write(2835)             '~72 DPI vertical
                writer.Write(0)                'colors used
                writer.Write(0)                'important colors

                Dim padCount = rowStride - (width * 3)
                Dim padding = If(padCount > 0, New Byte(padCount - 1) {}, Array.Empty(Of Byte)())

                'Pixel data is stored bottom-up and in BGR order.
                For y = height - 1 To 0 Step -1
                    For x = 0 To width - 1
                        Dim index = (((y * width) + x) * 3)
                        writer.Write(rgb(index + 2))
                        writer.Write(rgb(index + 1))
                        writer.Write(rgb(index))
                    Next

                    If padding.Length > 0 Then writer.Write(padding)
                Next
            End Using

            Return stream.ToArray()
        End Using
    End Function
End Class
