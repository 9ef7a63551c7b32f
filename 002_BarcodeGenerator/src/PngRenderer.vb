' Encodes a barcode as PNG bytes: Render takes an RGB pixel buffer from the raster renderer and
' writes the signature, then the IHDR, one IDAT and IEND chunks, in that order, into one stream.
' Each pixel row gets a filter byte, and the rows are packed into a zlib stream of uncompressed
' stored blocks that ends in an Adler-32 checksum. WriteChunk frames every chunk with its length
' and CRC.
Imports System.IO

Friend NotInheritable Class PngRenderer
    Private Sub New()
    End Sub

    Public Shared Function Render(ByVal result As BarcodeResult, ByVal options As BarcodeOptions) As Byte()
        Dim width As Integer = 0
        Dim height As Integer = 0
        ' width and height are read only after this call, so IHDR and the row loop use whatever
        ' values RenderRgb leaves in them.
        Dim rgb As Byte() = RasterRenderer.RenderRgb(result, options, width, height)
        Using ms As New MemoryStream()
            ms.Write(New Byte() {137, 80, 78, 71, 13, 10, 26, 10}, 0, 8)

            ' IHDR
            Using ihdr As New MemoryStream()
                WriteUInt32BE(ihdr, CUInt(width))     ' width
                WriteUInt32BE(ihdr, CUInt(height))    ' height
                ihdr.WriteByte(8) ' bit depth
                ihdr.WriteByte(2) ' color type: truecolor RGB
                ihdr.WriteByte(0) ' compression
                ihdr.WriteByte(0) ' filter
                ihdr.WriteByte(0) ' interlace
                WriteChunk(ms, "IHDR", ihdr.ToArray())
            End Using

            ' IDAT
            Dim raw As Byte()
            Using rawMs As New MemoryStream()
                ' filter byte 0 for each row
                For y As Integer = 0 To height - 1
                    rawMs.WriteByte(0)
                    ' Rows are packed at three bytes per pixel. For width 10 and y 2, the row
                    ' starts at byte 60 and spans 30 bytes. Filter type 0 before it leaves those
                    ' bytes unchanged.
                    Dim rowOffset As Integer = y * width * 3
                    rawMs.Write(rgb, rowOffset, width * 3)
                Next
                raw = rawMs.ToArray()
            End Using

            WriteChunk(ms, "IDAT", BuildZlibStoredBlocks(raw))

            ' IEND
            WriteChunk(ms, "IEND", New Byte() {})
            Return ms.ToArray()
        End Using
    End Function

    Private Shared Function BuildZlibStoredBlocks(ByVal data As Byte()) As Byte()
        If data Is Nothing Then data = New Byte() {}
        Using ms As New MemoryStream()
            ' zlib header: CMF=0x78, FLG=0x01 (check bits etc.)
            ms.WriteByte(&H78)
            ' 0x7801 is a multiple of 31, which the zlib header check requires.
            ms.WriteByte(&H1)

            ' stored blocks: max 65535 bytes each
            Dim idx As Integer = 0
            ' Do...Loop While runs at least once, so empty data still gets one final empty block.
            ' 70000 bytes give blocks of 65535 and 4465, and only the second is marked final.
            Do
                Dim remaining As Integer = data.Length - idx
                Dim blockLen As Integer = Math.Min(&HFFFF, Math.Max(0, remaining))
                Dim isFinal As Boolean = (idx + blockLen) >= data.Length
                ' block header
                ms.WriteByte(If(isFinal, CByte(1), CByte(0)))
                WriteUInt16LE(ms, CUShort(blockLen))
                ' NLEN is the one's complement of LEN, so a 4465-byte block gets 61070.
                WriteUInt16LE(ms, CUShort((&HFFFF Xor blockLen) And &HFFFF)) ' nlen
                If blockLen > 0 Then
                    ms.Write(data, idx, blockLen)
                End If
                idx += blockLen
            Loop While idx < data.Length

            ' Adler-32
            WriteUInt32BE(ms, Adler32(data))
            Return ms.ToArray()
        End Using
    End Function

    Private Shared Function Adler32(ByVal data As Byte()) As UInt32
        Dim a As UInt32 = 1
        Dim b As UInt32 = 0
        If data IsNot Nothing Then
            For i As Integer = 0 To data.Length - 1
                ' Reducing modulo 65521 at each step keeps both sums well inside UInt32. For the
                ' single byte 1, the result is 0x00020002.
                a = (a + data(i)) Mod 65521UI
                b = (b + a) Mod 65521UI
            Next
        End If
        Return (b << 16) Or a
    End Function

    Private Shared Sub WriteChunk(ByVal ms As Stream, ByVal type As String, ByVal data As Byte())
        Dim typeBytes As Byte() = System.Text.Encoding.ASCII.GetBytes(type)
        If data Is Nothing Then data = New Byte() {}
        ' The length counts only the data, while the CRC covers type plus data. So IEND has length
        ' 0 and a CRC over its four type bytes.
        WriteUInt32BE(ms, CUInt(data.Length))
        ms.Write(typeBytes, 0, typeBytes.Length)
        ms.Write(data, 0, data.Length)

        ' CRC over type + data
        Dim crcInput(typeBytes.Length + data.Length - 1) As Byte
        Buffer.BlockCopy(typeBytes, 0, crcInput, 0, typeBytes.Length)
        If data.Length > 0 Then
            Buffer.BlockCopy(data, 0, crcInput, typeBytes.Length, data.Length)
        End If
        WriteUInt32BE(ms, Crc32.Compute(crcInput))
    End Sub

    ''' <summary>
    ''' Deflate block lengths are little-endian, whereas PNG and zlib fields use the big-endian
    ''' writer below.
    ''' </summary>
    Private Shared Sub WriteUInt16LE(ByVal ms As Stream, ByVal value As UInt16)
        Dim v As Integer = value
        ms.WriteByte(CByte(v And &HFF))
        ms.WriteByte(CByte((v >> 8) And &HFF))
    End Sub

    Private Shared Sub WriteUInt32BE(ByVal ms As Stream, ByVal value As UInt32)
        ms.WriteByte(CByte((value >> 24) And &HFFUI))
        ms.WriteByte(CByte((value >> 16) And &HFFUI))
        ms.WriteByte(CByte((value >> 8) And &HFFUI))
        ms.WriteByte(CByte(value And &HFFUI))
    End Sub
End Class
