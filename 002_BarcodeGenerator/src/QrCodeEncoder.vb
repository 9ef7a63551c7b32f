' Encodes a string as a QR Code symbol of version 1 to 10 in byte mode and returns the result as a
' Boolean module matrix. Encode converts the text to UTF-8 and tries each version in turn until
' the output of BuildDataBits fits the data capacity given by the error-correction table.
' FinalizeData then pads those bits, and AddErrorCorrectionAndInterleave splits them into blocks,
' adds Reed-Solomon remainders and interleaves everything. BuildMatrix draws the function
' patterns, places the codeword bits in a zigzag and tries all eight masks, keeping the one with
' the lowest GetPenalty score. The matrix helpers share an Integer grid, in which -1 means not yet
' drawn, and a parallel isFunction grid that keeps data placement and masking away from pattern
' modules.
Option Strict On
Option Explicit On

Imports System.Text

''' <summary>
''' Encode uses no instance fields and every helper is Shared, so repeated calls on one instance do
''' not affect each other.
''' </summary>
Friend Class QrCodeEncoder
    Implements IBarcodeEncoder

    Private Const MinVersion As Integer = 1
    ''' <summary>
    ''' Sets the upper bound of the version search in Encode. QrEcTable and AlignmentPositions each
    ''' hold exactly ten versions, so this value cannot rise unless both are extended.
    ''' </summary>
    Private Const MaxVersion As Integer = 10

    ''' <summary>
    ''' Indexed first by version minus one and then by levelIndex in the order L, M, Q, H. Each
    ''' entry gives the EC codewords per block and one or two groups of (block count, data codewords
    ''' per block). For example, version 5 at Q has 2 blocks of 15 and 2 blocks of 16 data
    ''' codewords, for 62 in total, and each block gets 18 EC codewords.
    ''' </summary>
    Private Shared ReadOnly QrEcTable As EcBlocks()() =
    {
        New EcBlocks() {
            CreateEcBlocks(7, CreateBlockGroup(1, 19)),
            CreateEcBlocks(10, CreateBlockGroup(1, 16)),
            CreateEcBlocks(13, CreateBlockGroup(1, 13)),
            CreateEcBlocks(17, CreateBlockGroup(1, 9))
        },
        New EcBlocks() {
            CreateEcBlocks(10, CreateBlockGroup(1, 34)),
            CreateEcBlocks(16, CreateBlockGroup(1, 28)),
            CreateEcBlocks(22, CreateBlockGroup(1, 22)),
            CreateEcBlocks(28, CreateBlockGroup(1, 16))
        },
        New EcBlocks() {
            CreateEcBlocks(15, CreateBlockGroup(1, 55)),
            CreateEcBlocks(26, CreateBlockGroup(1, 44)),
            CreateEcBlocks(18, CreateBlockGroup(2, 17)),
            CreateEcBlocks(22, CreateBlockGroup(2, 13))
        },
        New EcBlocks() {
            CreateEcBlocks(20, CreateBlockGroup(1, 80)),
            CreateEcBlocks(18, CreateBlockGroup(2, 32)),
            CreateEcBlocks(26, CreateBlockGroup(2, 24)),
            CreateEcBlocks(16, CreateBlockGroup(4, 9))
        },
        New EcBlocks() {
            CreateEcBlocks(26, CreateBlockGroup(1, 108)),
            CreateEcBlocks(24, CreateBlockGroup(2, 43)),
            CreateEcBlocks(18, CreateBlockGroup(2, 15), CreateBlockGroup(2, 16)),
            CreateEcBlocks(22, CreateBlockGroup(2, 11), CreateBlockGroup(2, 12))
        },
        New EcBlocks() {
            CreateEcBlocks(18, CreateBlockGroup(2, 68)),
            CreateEcBlocks(16, CreateBlockGroup(4, 27)),
            CreateEcBlocks(24, CreateBlockGroup(4, 19)),
            CreateEcBlocks(28, CreateBlockGroup(4, 15))
        },
        New EcBlocks() {
            CreateEcBlocks(20, CreateBlockGroup(2, 78)),
            CreateEcBlocks(18, CreateBlockGroup(4, 31)),
            CreateEcBlocks(18, CreateBlockGroup(2, 14), CreateBlockGroup(4, 15)),
            CreateEcBlocks(26, CreateBlockGroup(4, 13), CreateBlockGroup(1, 14))
        },
        New EcBlocks() {
            CreateEcBlocks(24, CreateBlockGroup(2, 97)),
            CreateEcBlocks(22, CreateBlockGroup(2, 38), CreateBlockGroup(2, 39)),
            CreateEcBlocks(22, CreateBlockGroup(4, 18), CreateBlockGroup(2, 19)),
            CreateEcBlocks(26, CreateBlockGroup(4, 14), CreateBlockGroup(2, 15))
        },
        New EcBlocks() {
            CreateEcBlocks(30, CreateBlockGroup(2, 116)),
            CreateEcBlocks(22, CreateBlockGroup(3, 36), CreateBlockGroup(2, 37)),
            CreateEcBlocks(20, CreateBlockGroup(4, 16), CreateBlockGroup(4, 17)),
            CreateEcBlocks(24, CreateBlockGroup(4, 12), CreateBlockGroup(4, 13))
        },
        New EcBlocks() {
            CreateEcBlocks(18, CreateBlockGroup(2, 68), CreateBlockGroup(2, 69)),
            CreateEcBlocks(26, CreateBlockGroup(4, 43), CreateBlockGroup(1, 44)),
            CreateEcBlocks(24, CreateBlockGroup(6, 19), CreateBlockGroup(2, 20)),
            CreateEcBlocks(28, CreateBlockGroup(6, 15), CreateBlockGroup(2, 16))
        }
    }

    ''' <summary>
    ''' Throws ArgumentException when value is Nothing. An empty string is accepted and encodes as a
    ''' zero-length byte payload in version 1.
    ''' </summary>
    Public Function Encode(value As String, options As BarcodeOptions) As BarcodeResult Implements IBarcodeEncoder.Encode
        If value Is Nothing Then Throw New ArgumentException("QR Code value is required.", NameOf(value))

        ' The byte count, not the character count, drives both the length field and the capacity
        ' check.
        Dim payload = Encoding.UTF8.GetBytes(value)
        Dim version = 0
        Dim data As Byte() = Nothing
        Dim blocks As EcBlocks = Nothing

        ' Smallest-fit search. The bits are rebuilt for each candidate because the width of the
        ' length field depends on the version. For example, 20 ASCII bytes at M without ECI need
        ' 4+8+160 = 172 bits; version 1 M holds 16*8 = 128 bits and version 2 M holds 28*8 = 224
        ' bits, so version 2 is chosen.
        For candidate = 1 To MaxVersion
            blocks = GetEcBlocks(candidate, options.QrErrorCorrection)
            Dim bits = BuildDataBits(payload, candidate, options.QrUseEciUtf8)
            ' Because of Exit For, blocks keeps the entry for the version that fits, which the
            ' interleaving step needs. A failed search leaves version at 0 and throws before
            ' blocks is used.
            Dim capacity = blocks.TotalDataCodewords * 8
            If bits.Count <= capacity Then
                data = FinalizeData(bits, capacity)
                version = candidate
                Exit For
            End If
        Next

        If version = 0 Then
            Throw New ArgumentException(String.Format("The QR payload is too large for this no-third-party sample encoder. It supports QR versions {0}-{1}. Reduce data or extend the QR tables to version 40.", MinVersion, MaxVersion))
        End If

        ' The data is padded to exactly TotalDataCodewords, so the block split consumes all of it.
        ' DrawCodewords fills any data modules left after the codewords with light bits.
        Dim matrix = BuildMatrix(AddErrorCorrectionAndInterleave(data, blocks), version, options.QrErrorCorrection)
        Dim warnings As New List(Of String)()
        ' The lengths match only when every character is ASCII, because every other UTF-16 unit
        ' becomes more than one UTF-8 byte. That difference is what triggers the warning.
        If payload.Length <> value.Length Then
            warnings.Add("QR Code payload was encoded as UTF-8 so Arabic and other Unicode text can be scanned by UTF-8/ECI-aware readers.")
        End If

        Return New BarcodeResult() With {
            .Kind = BarcodeContentKind.Matrix2D,
            .Type = BarcodeType.QrCode,
            .Matrix = matrix,
            .HumanText = value,
            .EncodedText = value,
            .Warnings = warnings
        }
    End Function

    ''' <summary>
    ''' Returns only the segment header and payload, with no terminator or padding. With ECI enabled
    ''' it first writes mode 0111 and designator 26, the ECI number for UTF-8. It then writes byte
    ''' mode 0100 and a length field of 8 bits up to version 9 or 16 bits from version 10. For
    ''' example, 3 bytes at version 1 with ECI give 4+8+4+8+24 = 48 bits. The largest version-9
    ''' capacity is 232 codewords, so the 8-bit count never has to hold more than 255.
    ''' </summary>
    Private Shared Function BuildDataBits(payload As Byte(), version As Integer, useEciUtf8 As Boolean) As BitBuffer
        Dim bits = New BitBuffer()
        If useEciUtf8 Then
            bits.Append(7, 4)
            bits.Append(26, 8)
        End If
        bits.Append(4, 4)
        bits.Append(payload.Length, If(version <= 9, 8, 16))
        For Each b In payload
            bits.Append(b, 8)
        Next
        Return bits
    End Function

    ''' <summary>
    ''' Works on a clone so the caller's buffer stays unchanged. It adds up to four zero terminator
    ''' bits, fewer when the data ends within four bits of capacity, and then zero bits up to a byte
    ''' boundary. Because capacity is always a multiple of 8, this alignment never overshoots.
    ''' Alternating &amp;HEC and &amp;H11 bytes then fill the rest. For example, 172 bits with 224
    ''' capacity become 176 bits after the terminator, which is 22 bytes, followed by EC 11 EC 11 EC
    ''' 11.
    ''' </summary>
    Private Shared Function FinalizeData(bits As BitBuffer, capacityBits As Integer) As Byte()
        Dim bitsCopy = bits.Clone()
        ' When the data exactly fills capacity, this is 0 and Append adds nothing.
        Dim terminatorBits = Math.Min(4, capacityBits - bitsCopy.Count)
        bitsCopy.Append(0, terminatorBits)
        While bitsCopy.Count Mod 8 <> 0
            bitsCopy.AppendBit(False)
        End While

        Dim result As New List(Of Byte)(bitsCopy.ToBytes())
        Dim pad As Boolean = True
        While result.Count * 8 < capacityBits
            result.Add(If(pad, CByte(&HEC), CByte(&H11)))
            pad = Not pad
        End While

        Return result.ToArray()
    End Function

    ''' <summary>
    ''' Cuts the data into blocks in group order and computes each block's EC remainder. The running
    ''' offset relies on data.Length equaling TotalDataCodewords. Interleaving takes byte i of every
    ''' data block in turn and then byte i of every EC block. For example, with version 5 Q blocks
    ''' of 15, 15, 16 and 16 bytes, rows 0 to 14 take four bytes each and row 15 takes two, giving
    ''' 62 data bytes followed by 18×4 EC bytes.
    ''' </summary>
    Private Shared Function AddErrorCorrectionAndInterleave(data As Byte(), blocks As EcBlocks) As Byte()
        Dim dataBlocks As New List(Of Byte())()
        Dim errorBlocks As New List(Of Byte())()
        Dim offset = 0

        For Each group In blocks.Groups
            For i = 1 To group.Count
                Dim block(group.DataCodewords - 1) As Byte
                Buffer.BlockCopy(data, offset, block, 0, group.DataCodewords)
                offset += group.DataCodewords
                dataBlocks.Add(block)
                errorBlocks.Add(ReedSolomon.ComputeRemainder(block, blocks.EcCodewordsPerBlock))
            Next
        Next

        Dim result As New List(Of Byte)()
        ' Later groups can be one byte longer. Once the shorter blocks run out they are skipped,
        ' so their bytes are not repeated.
        For i = 0 To dataBlocks.Max(Function(b) b.Length) - 1
            For Each block In dataBlocks
                If i < block.Length Then result.Add(block(i))
            Next
        Next

        ' All EC blocks share the length EcCodewordsPerBlock, so no skip is needed here.
        For i = 0 To blocks.EcCodewordsPerBlock - 1
            For Each block In errorBlocks
                result.Add(block(i))
            Next
        Next

        Return result.ToArray()
    End Function

    ''' <summary>
    ''' The side length grows by 4 per version: version 1 is 21 and version 10 is 57. Every cell
    ''' starts at -1. DrawCodewords visits every cell that is not a function module, so by the time
    ''' the mask loop runs each cell holds 0 or 1.
    ''' </summary>
    Private Shared Function BuildMatrix(codewords As Byte(), version As Integer, level As QrErrorCorrectionLevel) As Boolean(,)
        Dim size = 21 + 4 * (version - 1)
        Dim modules(size - 1, size - 1) As Integer
        Dim isFunction(size - 1, size - 1) As Boolean

        For y = 0 To size - 1
            For x = 0 To size - 1
                modules(x, y) = -1
            Next
        Next

        DrawFunctionPatterns(modules, isFunction, version)
        DrawCodewords(modules, isFunction, codewords)

        Dim bestPenalty = Integer.MaxValue
        Dim bestModules(size - 1, size - 1) As Integer
        ' Each mask is tried on a copy, so the unmasked grid can be reused for the next one. The
        ' format bits, and the version bits from version 7, are drawn per candidate because they
        ' encode the mask and are included in the score. The strict < keeps the lowest-numbered
        ' mask when scores tie.
        For mask = 0 To 7
            Dim candidate = CType(modules.Clone(), Integer(,))
            ApplyMask(candidate, isFunction, mask)
            DrawFormatBits(candidate, isFunction, level, mask)
            If version >= 7 Then DrawVersionBits(candidate, isFunction, version)
            Dim penalty = GetPenalty(candidate)
            If penalty < bestPenalty Then
                bestPenalty = penalty
                bestModules = candidate
            End If
        Next

        Dim matrix(size - 1, size - 1) As Boolean
        For y = 0 To size - 1
            For x = 0 To size - 1
                ' A value of 1 becomes True, meaning a dark module.
                matrix(x, y) = bestModules(x, y) = 1
            Next
        Next

        Return matrix
    End Function

    ''' <summary>
    ''' Finders are drawn first so the isFunction test skips alignment centres that fall on them. At
    ''' version 2, for example, only the centre (18,18) out of the four pairs is drawn. Timing
    ''' modules alternate starting dark at index 8; because size is odd, size-9 is even and the
    ''' timing line also ends dark.
    ''' </summary>
    Private Shared Sub DrawFunctionPatterns(modules As Integer(,), isFunction As Boolean(,), version As Integer)
        Dim size = modules.GetLength(0)
        DrawFinder(modules, isFunction, 0, 0)
        DrawFinder(modules, isFunction, size - 7, 0)
        DrawFinder(modules, isFunction, 0, size - 7)

        Dim alignments = AlignmentPositions(version)
        For Each cy In alignments
            For Each cx In alignments
                If isFunction(cy, cx) Then Continue For
                DrawAlignment(modules, isFunction, cx, cy)
            Next
        Next

        For i = 8 To size - 9
            SetFunction(modules, isFunction, i, 6, i Mod 2 = 0)
            SetFunction(modules, isFunction, 6, i, i Mod 2 = 0)
        Next

        ReserveFormat(modules, isFunction)
        If version >= 7 Then ReserveVersion(modules, isFunction)
        ' This must follow ReserveFormat, which sets this same cell light. The cell is the single
        ' dark module at column 8, row size-8.
        SetFunction(modules, isFunction, 8, size - 8, True)
    End Sub

    ''' <summary>
    ''' Clears a 9×9 area first, which includes a one-module light separator clipped at the symbol
    ''' edges. It then draws a 7×7 dark ring, a light ring and a 3×3 dark core with its top-left
    ''' corner at (x, y).
    ''' </summary>
    Private Shared Sub DrawFinder(modules As Integer(,), isFunction As Boolean(,), x As Integer, y As Integer)
        For dy = -1 To 7
            For dx = -1 To 7
                Dim xx = x + dx
                Dim yy = y + dy
                If xx < 0 OrElse yy < 0 OrElse yy >= modules.GetLength(0) OrElse xx >= modules.GetLength(1) Then Continue For
                SetFunction(modules, isFunction, xx, yy, False)
            Next
        Next

        For dy = 0 To 6
            For dx = 0 To 6
                Dim black = dx = 0 OrElse dx = 6 OrElse dy = 0 OrElse dy = 6 OrElse (dx >= 2 AndAlso dx <= 4 AndAlso dy >= 2 AndAlso dy <= 4)
                SetFunction(modules, isFunction, x + dx, y + dy, black)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Cells at Chebyshev distance 0 or 2 from the centre are dark and those at distance 1 are
    ''' light, giving a dark centre, a light ring and a dark outer ring.
    ''' </summary>
    Private Shared Sub DrawAlignment(modules As Integer(,), isFunction As Boolean(,), centerX As Integer, centerY As Integer)
        For dy = -2 To 2
            For dx = -2 To 2
                Dim black = Math.Max(Math.Abs(dx), Math.Abs(dy)) <> 1
                SetFunction(modules, isFunction, centerX + dx, centerY + dy, black)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Marks both 15-bit format areas as function cells so that codewords avoid them. Index 6 is
    ''' skipped because the timing line already occupies it. The second loop covers 8 cells of row 8
    ''' at the right edge and 8 cells of column 8 at the bottom.
    ''' </summary>
    Private Shared Sub ReserveFormat(modules As Integer(,), isFunction As Boolean(,))
        Dim size = modules.GetLength(0)
        For i = 0 To 8
            If i <> 6 Then
                SetFunction(modules, isFunction, 8, i, False)
                SetFunction(modules, isFunction, i, 8, False)
            End If
        Next
        For i = 0 To 7
            SetFunction(modules, isFunction, size - 1 - i, 8, False)
            SetFunction(modules, isFunction, 8, size - 1 - i, False)
        Next
    End Sub

    ''' <summary>
    ''' Reserves two 6×3 areas: columns size-11 to size-9 in rows 0 to 5 beside the top-right
    ''' finder, and the transposed area beside the bottom-left finder.
    ''' </summary>
    Private Shared Sub ReserveVersion(modules As Integer(,), isFunction As Boolean(,))
        Dim size = modules.GetLength(0)
        For i = 0 To 5
            For j = 0 To 2
                SetFunction(modules, isFunction, size - 11 + j, i, False)
                SetFunction(modules, isFunction, i, size - 11 + j, False)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Takes (x, y) but stores at (y, x), because the grids are indexed by row and then column.
    ''' Every call flags the cell as a function cell, so DrawCodewords and ApplyMask skip it.
    ''' </summary>
    Private Shared Sub SetFunction(modules As Integer(,), isFunction As Boolean(,), x As Integer, y As Integer, black As Boolean)
        modules(y, x) = If(black, 1, 0)
        isFunction(y, x) = True
    End Sub

    ''' <summary>
    ''' Returns the row and column coordinates of alignment centres; DrawFunctionPatterns combines
    ''' every pair of them. It throws for any version above 10.
    ''' </summary>
    Private Shared Function AlignmentPositions(version As Integer) As Integer()
        Select Case version
            Case 1 : Return New Integer() {}
            Case 2 : Return {6, 18}
            Case 3 : Return {6, 22}
            Case 4 : Return {6, 26}
            Case 5 : Return {6, 30}
            Case 6 : Return {6, 34}
            Case 7 : Return {6, 22, 38}
            Case 8 : Return {6, 24, 42}
            Case 9 : Return {6, 26, 46}
            Case 10 : Return {6, 28, 50}
            Case Else
                Throw New ArgumentOutOfRangeException(NameOf(version))
        End Select
    End Function

    ''' <summary>
    ''' Walks two-column strips from the right edge leftward, alternating upward and downward, and
    ''' within each row takes the right column before the left. Bits are read most significant
    ''' first. bitIndex advances only on data cells, and once the codewords run out the remaining
    ''' cells get 0.
    ''' </summary>
    Private Shared Sub DrawCodewords(modules As Integer(,), isFunction As Boolean(,), codewords As Byte())
        Dim size = modules.GetLength(0)
        Dim bitIndex = 0
        Dim totalBits = codewords.Length * 8
        Dim upward = True

        Dim x = size - 1
        While x >= 1
            ' This fires only once. x passes through even values down to 8, then 6 becomes 5, and
            ' the last strips are (5,4), (3,2) and (1,0).
            If x = 6 Then x -= 1
            For vert = 0 To size - 1
                Dim yy = If(upward, size - 1 - vert, vert)
                For col = 0 To 1
                    Dim xx = x - col
                    If isFunction(yy, xx) Then Continue For
                    Dim bit = False
                    If bitIndex < totalBits Then
                        bit = ((codewords(bitIndex \ 8) >> (7 - (bitIndex Mod 8))) And 1) <> 0
                    End If
                    modules(yy, xx) = If(bit, 1, 0)
                    bitIndex += 1
                Next
            Next
            upward = Not upward
            x -= 2
        End While
    End Sub

    ''' <summary>
    ''' Flips only data cells where the mask condition holds. Format and version bits are drawn
    ''' after this call and are therefore never masked.
    ''' </summary>
    Private Shared Sub ApplyMask(modules As Integer(,), isFunction As Boolean(,), mask As Integer)
        Dim size = modules.GetLength(0)
        For y = 0 To size - 1
            For x = 0 To size - 1
                If Not isFunction(y, x) AndAlso MaskBit(mask, x, y) Then
                    modules(y, x) = modules(y, x) Xor 1
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Chooses one of eight conditions, with x as the column and y as the row; for example, mask 1
    ''' flips every even row. Any value outside 0 to 7 throws.
    ''' </summary>
    Private Shared Function MaskBit(mask As Integer, x As Integer, y As Integer) As Boolean
        Select Case mask
            Case 0 : Return (x + y) Mod 2 = 0
            Case 1 : Return y Mod 2 = 0
            Case 2 : Return x Mod 3 = 0
            Case 3 : Return (x + y) Mod 3 = 0
            Case 4 : Return ((y \ 2) + (x \ 3)) Mod 2 = 0
            Case 5 : Return (x * y Mod 2 + (x * y Mod 3)) = 0
            Case 6 : Return ((x * y Mod 2) + (x * y Mod 3)) Mod 2 = 0
            Case 7 : Return (((x + y) Mod 2) + (x * y Mod 3)) Mod 2 = 0
            Case Else : Throw New ArgumentOutOfRangeException(NameOf(mask))
        End Select
    End Function

    ''' <summary>
    ''' Forms 5 data bits from the 2-bit level code and the 3-bit mask, appends a 10-bit BCH
    ''' remainder over &amp;H537 and XORs the result with &amp;H5412. For example, level L with mask
    ''' 0 gives data 8, remainder &amp;H3D6 and format bits &amp;H77C4.
    ''' </summary>
    Private Shared Sub DrawFormatBits(modules As Integer(,), isFunction As Boolean(,), level As QrErrorCorrectionLevel, mask As Integer)
        Dim size = modules.GetLength(0)
        Dim data = (ErrorCorrectionFormatBits(level) << 3) Or mask
        Dim bits = (data << 10) Or BchRemainder(data << 10, &H537)
        bits = bits Xor &H5412

        ' The first copy places bits 0 to 5 down column 8, puts bit 6 at row 7 to skip timing row
        ' 6, puts bits 7 and 8 at (8,8) and (7,8), and runs bits 9 to 14 along row 8 from column 5
        ' down to 0.
        For i = 0 To 5
            SetFunction(modules, isFunction, 8, i, GetBit(bits, i))
        Next
        SetFunction(modules, isFunction, 8, 7, GetBit(bits, 6))
        SetFunction(modules, isFunction, 8, 8, GetBit(bits, 7))
        SetFunction(modules, isFunction, 7, 8, GetBit(bits, 8))
        For i = 9 To 14
            SetFunction(modules, isFunction, 14 - i, 8, GetBit(bits, i))
        Next

        For i = 0 To 7
            SetFunction(modules, isFunction, size - 1 - i, 8, GetBit(bits, i))
        Next
        For i = 8 To 14
            SetFunction(modules, isFunction, 8, size - 15 + i, GetBit(bits, i))
        Next
        SetFunction(modules, isFunction, 8, size - 8, True)
    End Sub

    ''' <summary>
    ''' Builds 18 bits from the 6-bit version and a 12-bit BCH remainder over &amp;H1F25, with no
    ''' XOR step; version 7, for example, gives &amp;H7C94. Bit i goes to row i\3, column size-11+(i
    ''' Mod 3), and is mirrored into the bottom-left area.
    ''' </summary>
    Private Shared Sub DrawVersionBits(modules As Integer(,), isFunction As Boolean(,), version As Integer)
        Dim size = modules.GetLength(0)
        Dim bits = (version << 12) Or BchRemainder(version << 12, &H1F25)
        For i = 0 To 17
            Dim black = GetBit(bits, i)
            Dim x = size - 11 + (i Mod 3)
            Dim y = i \ 3
            SetFunction(modules, isFunction, x, y, black)
            SetFunction(modules, isFunction, y, x, black)
        Next
    End Sub

    ''' <summary>
    ''' These 2-bit level codes follow a different order from levelIndex. Unknown levels fall back
    ''' to M's code, just as levelIndex falls back to M.
    ''' </summary>
    Private Shared Function ErrorCorrectionFormatBits(level As QrErrorCorrectionLevel) As Integer
        Select Case level
            Case QrErrorCorrectionLevel.L : Return 1
            Case QrErrorCorrectionLevel.M : Return 0
            Case QrErrorCorrectionLevel.Q : Return 3
            Case QrErrorCorrectionLevel.H : Return 2
            Case Else : Return 0
        End Select
    End Function

    ''' <summary>
    ''' Performs long division over GF(2). It XORs the generator, aligned under the highest set bit,
    ''' until value has fewer bits than the generator's degree. Callers pass non-negative values,
    ''' which BitLength needs because an arithmetic right shift of a negative number never reaches
    ''' zero.
    ''' </summary>
    Private Shared Function BchRemainder(value As Integer, generator As Integer) As Integer
        Dim generatorBits = BitLength(generator) - 1
        While BitLength(value) - 1 >= generatorBits
            value = value Xor (generator << (BitLength(value) - 1 - generatorBits))
        End While
        Return value
    End Function

    Private Shared Function BitLength(value As Integer) As Integer
        Dim result = 0
        While value <> 0
            result += 1
            value >>= 1
        End While
        Return result
    End Function

    Private Shared Function GetBit(value As Integer, index As Integer) As Boolean
        Return ((value >> index) And 1) <> 0
    End Function

    ''' <summary>
    ''' Adds four scores. A run of 5 or more same-colour modules in a row or column scores 3 plus 1
    ''' per extra module, so a run of 7 scores 5. Each 2×2 same-colour square scores 3, with
    ''' overlapping squares counted separately. Each finder-like 11-module sequence scores 40.
    ''' </summary>
    Private Shared Function GetPenalty(modules As Integer(,)) As Integer
        Dim size = modules.GetLength(0)
        Dim penalty = 0

        For y = 0 To size - 1
            Dim runColor = modules(y, 0)
            Dim runLength = 1
            For x = 1 To size - 1
                If modules(y, x) = runColor Then
                    runLength += 1
                Else
                    ' A run ended by a colour change is scored here. The last run in a line is
                    ' scored after the loop.
                    If runLength >= 5 Then penalty += 3 + (runLength - 5)
                    runColor = modules(y, x)
                    runLength = 1
                End If
            Next
            If runLength >= 5 Then penalty += 3 + (runLength - 5)
        Next

        For x = 0 To size - 1
            Dim runColor = modules(0, x)
            Dim runLength = 1
            For y = 1 To size - 1
                If modules(y, x) = runColor Then
                    runLength += 1
                Else
                    If runLength >= 5 Then penalty += 3 + (runLength - 5)
                    runColor = modules(y, x)
                    runLength = 1
                End If
            Next
            If runLength >= 5 Then penalty += 3 + (runLength - 5)
        Next

        For y = 0 To size - 2
            For x = 0 To size - 2
                Dim cellColor = modules(y, x)
                If modules(y, x + 1) = cellColor AndAlso modules(y + 1, x) = cellColor AndAlso modules(y + 1, x + 1) = cellColor Then
                    penalty += 3
                End If
            Next
        Next

        For y = 0 To size - 1
            ' size-11 is the last start index at which 11 modules still fit.
            For x = 0 To size - 11
                If MatchesFinderPenalty(modules, x, y, True) Then penalty += 40
            Next
        Next
        For x = 0 To size - 1
            For y = 0 To size - 11
                If MatchesFinderPenalty(modules, x, y, False) Then penalty += 40
            Next
        Next

        Dim darkCount = 0
        For y = 0 To size - 1
            For x = 0 To size - 1
                If modules(y, x) = 1 Then darkCount += 1
            Next
        Next
        Dim total = size * size
        ' Adds 10 for each full 5% step of dark share away from half. For example, 250 dark
        ' modules out of 441 give |5000-4410| \ 441 = 1, which adds 10.
        penalty += (Math.Abs(darkCount * 20 - total * 10) \ total) * 10
        Return penalty
    End Function

    ''' <summary>
    ''' Matches dark-light in a 1:1:3:1:1 ratio with four light modules on one side, in either
    ''' direction.
    ''' </summary>
    Private Shared Function MatchesFinderPenalty(modules As Integer(,), x As Integer, y As Integer, horizontal As Boolean) As Boolean
        Dim pattern1 = New Integer() {1, 0, 1, 1, 1, 0, 1, 0, 0, 0, 0}
        Dim pattern2 = New Integer() {0, 0, 0, 0, 1, 0, 1, 1, 1, 0, 1}
        Dim same1 = True
        Dim same2 = True
        For i = 0 To 10
            Dim value = If(horizontal, modules(y, x + i), modules(y + i, x))
            If value <> pattern1(i) Then same1 = False
            If value <> pattern2(i) Then same2 = False
        Next
        Return same1 OrElse same2
    End Function

    ''' <summary>
    ''' version must be between 1 and 10, otherwise the array index throws IndexOutOfRangeException.
    ''' </summary>
    Private Shared Function GetEcBlocks(version As Integer, level As QrErrorCorrectionLevel) As EcBlocks
        Return QrEcTable(version - 1)(levelIndex(level))
    End Function

    Private Shared Function levelIndex(level As QrErrorCorrectionLevel) As Integer
        Select Case level
            Case QrErrorCorrectionLevel.L : Return 0
            Case QrErrorCorrectionLevel.M : Return 1
            Case QrErrorCorrectionLevel.Q : Return 2
            Case QrErrorCorrectionLevel.H : Return 3
            Case Else : Return 1
        End Select
    End Function

    ''' <summary>
    ''' ParamArray lets each table entry pass one or two groups.
    ''' </summary>
    Private Shared Function CreateEcBlocks(ec As Integer, ParamArray groups As BlockGroup()) As EcBlocks
        Return New EcBlocks(ec, groups)
    End Function

    Private Shared Function CreateBlockGroup(count As Integer, dataCodewords As Integer) As BlockGroup
        Return New BlockGroup(count, dataCodewords)
    End Function

    ''' <summary>
    ''' Describes Count blocks that each carry DataCodewords data bytes.
    ''' </summary>
    Private Class BlockGroup
        Public ReadOnly Count As Integer
        Public ReadOnly DataCodewords As Integer

        Public Sub New(blockCount As Integer, codewordCount As Integer)
            Me.Count = blockCount
            Me.DataCodewords = codewordCount
        End Sub
    End Class

    ''' <summary>
    ''' EcCodewordsPerBlock applies to every block in every group, and the order of Groups sets the
    ''' order in which blocks are cut from the data.
    ''' </summary>
    Private Class EcBlocks
        Public ReadOnly EcCodewordsPerBlock As Integer
        Public ReadOnly Groups As List(Of BlockGroup)

        Public Sub New(ecPerBlock As Integer, blockGroups As IEnumerable(Of BlockGroup))
            Me.EcCodewordsPerBlock = ecPerBlock
            Me.Groups = New List(Of BlockGroup)(blockGroups)
        End Sub

        ''' <summary>
        ''' Recomputed on every access; Encode multiplies it by 8 to get the capacity in bits.
        ''' </summary>
        Public ReadOnly Property TotalDataCodewords As Integer
            Get
                Dim total = 0
                For Each group In Groups
                    total += group.Count * group.DataCodewords
                Next
                Return total
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Stores bits in write order as a list of Booleans.
    ''' </summary>
    Private Class BitBuffer
        Private ReadOnly _bits As List(Of Boolean)

        Public Sub New()
            _bits = New List(Of Boolean)()
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _bits.Count
            End Get
        End Property

        ''' <summary>
        ''' Writes the low bitCount bits of value, most significant first, and ignores any higher
        ''' bits. For example, Append(4, 4) adds 0, 1, 0, 0.
        ''' </summary>
        Public Sub Append(value As Integer, bitCount As Integer)
            If bitCount < 0 Then Throw New ArgumentOutOfRangeException(NameOf(bitCount))
            For i = bitCount - 1 To 0 Step -1
                AppendBit(((value >> i) And 1) <> 0)
            Next
        End Sub

        Public Sub AppendBit(bit As Boolean)
            _bits.Add(bit)
        End Sub

        ''' <summary>
        ''' Packs bits most significant first and zero-fills the low bits of a trailing partial
        ''' byte; FinalizeData calls it only after aligning to a byte boundary.
        ''' </summary>
        Public Function ToBytes() As Byte()
            Dim result(((_bits.Count + 7) \ 8) - 1) As Byte
            For i = 0 To _bits.Count - 1
                If _bits(i) Then result(i \ 8) = CByte(result(i \ 8) Or (1 << (7 - (i Mod 8))))
            Next
            Return result
        End Function

        Public Function Clone() As BitBuffer
            Dim copy As New BitBuffer()
            For Each b In _bits
                copy.AppendBit(b)
            Next
            Return copy
        End Function
    End Class

    ''' <summary>
    ''' Does arithmetic in GF(256) using exp and log tables.
    ''' </summary>
    Private NotInheritable Class ReedSolomon
        ''' <summary>
        ''' Shared field initialisers run in declaration order, so ExpTable is filled before
        ''' BuildLogTable reads it.
        ''' </summary>
        Private Shared ReadOnly ExpTable As Byte() = BuildExpTable()
        Private Shared ReadOnly LogTable As Byte() = BuildLogTable()

        Private Sub New()
        End Sub

        ''' <summary>
        ''' Entry i holds 2 to the power i. Each doubling is reduced by XOR with &amp;H11D whenever
        ''' it reaches 256. Entries 255 to 511 repeat the cycle so that Multiply can index log x +
        ''' log y, at most 508, without Mod 255.
        ''' </summary>
        Private Shared Function BuildExpTable() As Byte()
            Dim table(511) As Byte
            Dim value = 1
            For i = 0 To 254
                table(i) = CByte(value)
                value <<= 1
                If value >= 256 Then value = value Xor &H11D
            Next
            For i = 255 To 511
                table(i) = table(i - 255)
            Next
            Return table
        End Function

        ''' <summary>
        ''' Inverts ExpTable over its 255 non-zero values. Entry 0 is never read because Multiply
        ''' returns early on zero.
        ''' </summary>
        Private Shared Function BuildLogTable() As Byte()
            Dim table(255) As Byte
            For i = 0 To 254
                table(ExpTable(i)) = CByte(i)
            Next
            Return table
        End Function

        Private Shared Function Multiply(x As Integer, y As Integer) As Byte
            If x = 0 OrElse y = 0 Then Return 0
            Return ExpTable(CInt(LogTable(x)) + LogTable(y))
        End Function

        ''' <summary>
        ''' Builds the product of (x - 2^i) for i from 0 to degree-1. Coefficients are stored
        ''' highest degree first with the leading 1 left out. For example, degree 2 gives x²+3x+2,
        ''' which is stored as {3, 2}.
        ''' </summary>
        Private Shared Function ComputeDivisor(degree As Integer) As Byte()
            Dim result(degree - 1) As Byte
            result(degree - 1) = 1

            Dim root As Byte = 1
            For i = 0 To degree - 1
                For j = 0 To degree - 1
                    result(j) = Multiply(result(j), root)
                    If j + 1 < degree Then
                        result(j) = result(j) Xor result(j + 1)
                    End If
                Next
                root = Multiply(root, 2)
            Next

            Return result
        End Function

        ''' <summary>
        ''' Divides the data, with its first byte as the highest coefficient, by the divisor using a
        ''' shift register. Each byte XORs with the leading remainder term, the remainder shifts
        ''' left, and factor times the divisor is added. The degree bytes returned become the
        ''' block's EC codewords, and degree must be at least 1.
        ''' </summary>
        Public Shared Function ComputeRemainder(data As Byte(), degree As Integer) As Byte()
            Dim divisor = ComputeDivisor(degree)
            Dim result(degree - 1) As Byte

            For Each b In data
                Dim factor = b Xor result(0)
                For i = 0 To degree - 2
                    result(i) = result(i + 1)
                Next
                result(degree - 1) = 0
                For i = 0 To degree - 1
                    result(i) = result(i) Xor Multiply(divisor(i), factor)
                Next
            Next

            Return result
        End Function
    End Class
End Class
