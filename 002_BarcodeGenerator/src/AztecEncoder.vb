' Turns a string into an Aztec symbol returned as a Boolean module matrix indexed (row, column).
' Encode normalizes the text by UnicodeMode, takes its UTF-8 bytes, and wraps them in binary-shift
' chunks. It then picks the smallest compact symbol, falling back to a full one, whose capacity
' fits the bit-stuffed words plus a minimum of check words, and fills the rest of that capacity
' with Reed-Solomon check words. Data bits are laid out in two-module-thick layers from the
' outside in, followed by the bullseye, the reference grid (full symbols only) and the mode
' message. SelectSymbol and Encode both run StuffBits and TotalBitsInLayer, so the two must stay
' in agreement.
Imports System.Text

Friend Class AztecEncoder
    Implements IBarcodeEncoder

    Public Function Encode(value As String, options As BarcodeOptions) As BarcodeResult Implements IBarcodeEncoder.Encode
        If value Is Nothing Then
            Throw New ArgumentException("Aztec value is required.", NameOf(value))
        End If
        ' A missing options object falls back to a default BarcodeOptions instead of failing; the
        ' empty-string check comes after this.
        If options Is Nothing Then
            options = New BarcodeOptions()
        End If
        If value.Length = 0 Then
            Throw New ArgumentException("Aztec value is required.", NameOf(value))
        End If

        Dim warnings As New List(Of String)()
        Dim payload As String = PreparePayload(value, options, warnings)
        Dim bytes As Byte() = Encoding.UTF8.GetBytes(payload)

        If bytes.Length = 0 Then
            Throw New ArgumentException("Aztec payload is empty after normalization.", NameOf(value))
        End If

        ' Order matters: StuffBits needs the word size of the chosen symbol, and stuffing may add
        ' bits, so the word count is taken after stuffing and rounded up. For example, 45 stuffed
        ' bits with 6-bit words give 8 words, and the short last word is filled out with ones in
        ' GenerateCheckBits.
        Dim highLevelBits As BitList = EncodeBinaryShift(bytes)
        Dim symbol As AztecSymbol = SelectSymbol(highLevelBits)
        Dim stuffedBits As BitList = StuffBits(highLevelBits, symbol.WordSize)
        Dim messageWordCount As Integer = CInt(Math.Ceiling(stuffedBits.Count / CDbl(symbol.WordSize)))
        Dim totalBits As Integer = TotalBitsInLayer(symbol.Layers, symbol.Compact)
        Dim messageBits As BitList = GenerateCheckBits(stuffedBits, totalBits, symbol.WordSize, messageWordCount)

        Return New BarcodeResult() With {
            .Kind = BarcodeContentKind.Matrix2D,
            .Type = BarcodeType.Aztec,
            .Matrix = BuildMatrix(messageBits, symbol, messageWordCount),
            .HumanText = value,
            .EncodedText = payload,
            .Warnings = warnings
        }
    End Function

    ''' <summary>
    ''' Utf8Base64 delegates the conversion to TextNormalizer. Reject throws on any UTF-16 char
    ''' above 0x7F, surrogate halves included. Every other mode passes the text through unchanged,
    ''' only adding a warning when it contains non-ASCII characters.
    ''' </summary>
    Private Shared Function PreparePayload(value As String, options As BarcodeOptions, warnings As IList(Of String)) As String
        Select Case options.UnicodeMode
            Case UnicodeEncodingMode.Utf8Base64
                Return TextNormalizer.ToUtf8Base64Payload(value, options.UnicodePayloadPrefix, warnings, "Aztec")
            Case UnicodeEncodingMode.Reject
                For Each ch As Char In value
                    If AscW(ch) > &H7F Then
                        Throw New ArgumentException("Aztec UnicodeMode.Reject allows ASCII payloads only.")
                    End If
                Next
                Return value
            Case Else
                If ContainsNonAscii(value) AndAlso warnings IsNot Nothing Then
                    warnings.Add("Aztec payload was encoded as UTF-8 bytes. Verify scanner character-set settings before production use.")
                End If
                Return value
        End Select
    End Function

    Private Shared Function EncodeBinaryShift(bytes As Byte()) As BitList
        Dim bits As New BitList()
        Dim offset As Integer = 0

        While offset < bytes.Length
            ' Binary shift lets the built-in encoder handle arbitrary validated UTF-8 bytes
            ' without the full Aztec text-mode table state machine.
            Dim chunk As Integer = Math.Min(31, bytes.Length - offset)
            ' Each chunk starts with the 5-bit shift code 31 and a 5-bit length, so one chunk
            ' carries at most 31 bytes. For example, 40 bytes become chunks of 31 and 9 bytes: (10
            ' + 248) + (10 + 72) = 340 bits.
            bits.Append(31, 5)
            bits.Append(chunk, 5)

            For i As Integer = 0 To chunk - 1
                bits.Append(bytes(offset + i), 8)
            Next

            offset += chunk
        End While

        Return bits
    End Function

    ''' <summary>
    ''' Pass 1 tries compact symbols with 1 to 4 layers, and pass 0 tries full symbols with 1 to 32.
    ''' The first size whose capacity holds the message words plus max(3, ceil(25%)) check words
    ''' wins. For example, the 340 bits above at 8-bit words make about 43 words if stuffing adds
    ''' none. Three compact layers hold 408 \ 8 = 51 words, which is less than 43 + 11 = 54, so four
    ''' layers (608 \ 8 = 76 words) are chosen.
    ''' </summary>
    Private Shared Function SelectSymbol(highLevelBits As BitList) As AztecSymbol
        For pass As Integer = 1 To 0 Step -1
            Dim compactPreferred As Boolean = pass = 1
            Dim maxLayers As Integer = If(compactPreferred, 4, 32)

            For layers As Integer = 1 To maxLayers
                Dim wordSize As Integer = WordSizeForLayers(layers)
                ' Stuffing is recomputed for every candidate because it depends on the word size,
                ' which changes with the layer count.
                Dim stuffedCount As Integer = StuffBits(highLevelBits, wordSize).Count
                Dim messageWordCount As Integer = CInt(Math.Ceiling(stuffedCount / CDbl(wordSize)))
                Dim dataWords As Integer = TotalBitsInLayer(layers, compactPreferred) \ wordSize
                Dim minimumCheckWords As Integer = Math.Max(3, CInt(Math.Ceiling(messageWordCount * 0.25)))

                If messageWordCount + minimumCheckWords <= dataWords Then
                    Return New AztecSymbol(compactPreferred, layers, wordSize)
                End If
            Next
        Next

        Throw New ArgumentException("Aztec payload is too large for this built-in encoder. Reduce the data or split the label payload.")
    End Function

    ''' <summary>
    ''' The mask covers every bit of a word except the lowest; with 6-bit words it is 111110. Bits
    ''' past the end of the input read as ones, and every appended word is wordSize bits long.
    ''' </summary>
    Private Shared Function StuffBits(bits As BitList, wordSize As Integer) As BitList
        Dim result As New BitList()
        Dim mask As Integer = (1 << wordSize) - 2
        Dim offset As Integer = 0

        While offset < bits.Count
            Dim word As Integer = 0

            For i As Integer = 0 To wordSize - 1
                If offset + i >= bits.Count OrElse bits.GetBit(offset + i) Then
                    word = word Or (1 << (wordSize - 1 - i))
                End If
            Next

            ' If the upper wordSize-1 bits are all ones, they are emitted with a 0 appended and
            ' only wordSize-1 input bits are consumed. If they are all zeros, a 1 is appended
            ' instead. The input bit that was displaced starts the next word, so, for example,
            ' 111111 becomes 111110 and that last 1 is read again. Offset always advances by at
            ' least wordSize-1, so the loop ends.
            If (word And mask) = mask Then
                result.Append(word And mask, wordSize)
                offset += wordSize - 1
            ElseIf (word And mask) = 0 Then
                result.Append(word Or 1, wordSize)
                offset += wordSize - 1
            Else
                result.Append(word, wordSize)
                offset += wordSize
            End If
        End While

        Return result
    End Function

    ''' <summary>
    ''' Also serves the mode message, with 4-bit words. The message bits are packed most significant
    ''' bit first, and positions past the end read as ones. Every remaining word of capacity becomes
    ''' a check word.
    ''' </summary>
    Private Shared Function GenerateCheckBits(stuffedBits As BitList, totalBits As Integer, wordSize As Integer, messageWordCount As Integer) As BitList
        Dim dataWordCount As Integer = totalBits \ wordSize

        If messageWordCount > dataWordCount Then
            Throw New ArgumentException("Aztec payload exceeds selected symbol capacity.")
        End If

        ' A zero messageWordCount declares an empty array here. That can only happen for the mode
        ' message path, which always passes 2 or 4.
        Dim messageWords(messageWordCount - 1) As Integer
        For wordIndex As Integer = 0 To messageWordCount - 1
            Dim value As Integer = 0
            For bit As Integer = 0 To wordSize - 1
                Dim bitIndex As Integer = wordIndex * wordSize + bit
                If bitIndex >= stuffedBits.Count OrElse stuffedBits.GetBit(bitIndex) Then
                    value = value Or (1 << (wordSize - 1 - bit))
                End If
            Next
            messageWords(wordIndex) = value
        Next

        Dim checkWordCount As Integer = dataWordCount - messageWordCount
        Dim checkWords As Integer() = ReedSolomon.ComputeRemainder(messageWords, checkWordCount, wordSize)
        Dim result As New BitList()
        ' Capacity that is not a whole number of words is filled with leading zero bits. For
        ' example, one compact layer has 104 bits, which at 6-bit words gives 17 words and 2 zero
        ' bits in front.
        Dim padding As Integer = totalBits Mod wordSize

        If padding > 0 Then
            result.Append(0, padding)
        End If

        For Each word In messageWords
            result.Append(word, wordSize)
        Next

        For Each word In checkWords
            result.Append(word, wordSize)
        Next

        If result.Count <> totalBits Then
            Throw New InvalidOperationException("Aztec error-corrected bit stream length did not match the selected symbol capacity.")
        End If

        Return result
    End Function

    Private Shared Function BuildMatrix(messageBits As BitList, symbol As AztecSymbol, messageWordCount As Integer) As Boolean(,)
        ' Base size is the matrix without reference-grid lines. The alignment map sends base
        ' coordinates to real ones, and for compact symbols it is the identity.
        Dim baseMatrixSize As Integer = If(symbol.Compact, 11 + symbol.Layers * 4, 14 + symbol.Layers * 4)
        Dim alignmentMap(baseMatrixSize - 1) As Integer
        Dim matrixSize As Integer

        If symbol.Compact Then
            matrixSize = baseMatrixSize
            For i As Integer = 0 To alignmentMap.Length - 1
                alignmentMap(i) = i
            Next
        Else
            matrixSize = baseMatrixSize + 1 + 2 * ((baseMatrixSize \ 2 - 1) \ 15)
            Dim origCenter As Integer = baseMatrixSize \ 2
            Dim center As Integer = matrixSize \ 2
            For i As Integer = 0 To origCenter - 1
                Dim newOffset As Integer = i + i \ 15
                alignmentMap(origCenter - i - 1) = center - newOffset - 1
                alignmentMap(origCenter + i) = center + newOffset + 1
            Next
        End If

        Dim matrix(matrixSize - 1, matrixSize - 1) As Boolean
        ' Every draw step only sets modules to True, so no later step clears what an earlier one
        ' drew.
        DrawDataLayers(matrix, alignmentMap, baseMatrixSize, symbol, messageBits)
        Dim center2 As Integer = matrixSize \ 2
        DrawBullseye(matrix, center2, If(symbol.Compact, 5, 7))

        If Not symbol.Compact Then
            DrawReferenceGrid(matrix, baseMatrixSize)
        End If

        DrawModeMessage(matrix, symbol, messageWordCount)
        Return matrix
    End Function

    ''' <summary>
    ''' Layer 0 is the outermost ring. Each layer is two modules thick, and rowSize modules long per
    ''' side, with two bits at each position across the thickness. The sides run left side downward,
    ''' bottom rightward, right side upward, then top leftward, each taking rowSize × 2 bits. So a
    ''' layer uses rowSize × 8 bits; one compact layer has rowSize 13, which is 104 bits and matches
    ''' TotalBitsInLayer.
    ''' </summary>
    Private Shared Sub DrawDataLayers(matrix As Boolean(,), alignmentMap As Integer(), baseMatrixSize As Integer, symbol As AztecSymbol, messageBits As BitList)
        Dim rowOffset As Integer = 0

        For layer As Integer = 0 To symbol.Layers - 1
            Dim rowSize As Integer = (symbol.Layers - layer) * 4 + If(symbol.Compact, 9, 12)
            Dim low As Integer = layer * 2
            Dim high As Integer = baseMatrixSize - 1 - low

            For i As Integer = 0 To rowSize - 1
                Dim columnOffset As Integer = i * 2

                For j As Integer = 0 To 1
                    SetIfBit(matrix, alignmentMap(low + j), alignmentMap(low + i), messageBits, rowOffset + columnOffset + j)
                    SetIfBit(matrix, alignmentMap(low + i), alignmentMap(high - j), messageBits, rowOffset + rowSize * 2 + columnOffset + j)
                    SetIfBit(matrix, alignmentMap(high - j), alignmentMap(high - i), messageBits, rowOffset + rowSize * 4 + columnOffset + j)
                    SetIfBit(matrix, alignmentMap(high - i), alignmentMap(low + j), messageBits, rowOffset + rowSize * 6 + columnOffset + j)
                Next
            Next

            rowOffset += rowSize * 8
        Next
    End Sub

    ''' <summary>
    ''' Out-of-range bit indexes are ignored. The matrix is indexed (y, x), so x is the column.
    ''' </summary>
    Private Shared Sub SetIfBit(matrix As Boolean(,), x As Integer, y As Integer, bits As BitList, bitIndex As Integer)
        If bitIndex >= 0 AndAlso bitIndex < bits.Count AndAlso bits.GetBit(bitIndex) Then
            matrix(y, x) = True
        End If
    End Sub

    ''' <summary>
    ''' Draws square outlines at every even distance from the center up to size, with distance 0
    ''' being the single center module. Compact symbols get rings 0, 2 and 4, and full symbols get 0
    ''' through 6. The six corner modules then mark orientation: three at top-left, two at
    ''' top-right, and one beside the bottom-right corner.
    ''' </summary>
    Private Shared Sub DrawBullseye(matrix As Boolean(,), center As Integer, size As Integer)
        For i As Integer = 0 To size Step 2
            Dim low As Integer = center - i
            Dim high As Integer = center + i

            For j As Integer = low To high
                SetModule(matrix, j, center - i)
                SetModule(matrix, j, center + i)
                SetModule(matrix, center - i, j)
                SetModule(matrix, center + i, j)
            Next
        Next

        SetModule(matrix, center - size, center - size)
        SetModule(matrix, center - size + 1, center - size)
        SetModule(matrix, center - size, center - size + 1)
        SetModule(matrix, center + size, center - size)
        SetModule(matrix, center + size, center - size + 1)
        SetModule(matrix, center + size, center + size - 1)
    End Sub

    Private Shared Sub DrawReferenceGrid(matrix As Boolean(,), baseMatrixSize As Integer)
        Dim matrixSize As Integer = matrix.GetLength(0)
        Dim center As Integer = matrixSize \ 2

        ' The lines run through the center and every 16 modules out from it, where the
        ' alignment map leaves room for them.
        For offset As Integer = center Mod 16 To matrixSize - 1 Step 16

            ' Along each line only modules with the same parity as the center are set, so the
            ' lines alternate and stay dark where they cross the center.
            For i As Integer = center And 1 To matrixSize - 1 Step 2
                SetModule(matrix, offset, i)
                SetModule(matrix, i, offset)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Compact symbols store layers−1 in 2 bits and words−1 in 6, protected by 5 check words over
    ''' 4-bit words (28 bits). Full symbols use 5 and 11 bits with 6 check words (40 bits). Append
    ''' keeps only the low bits, but SelectSymbol's check-word minimum bounds the word count at 60
    ''' for compact and 1331 for full, so both fit their fields.
    ''' </summary>
    Private Shared Sub DrawModeMessage(matrix As Boolean(,), symbol As AztecSymbol, messageWordCount As Integer)
        Dim modeData As New BitList()

        If symbol.Compact Then
            modeData.Append(symbol.Layers - 1, 2)
            modeData.Append(messageWordCount - 1, 6)
            modeData = GenerateCheckBits(modeData, 28, 4, 2)
            DrawCompactModeMessage(matrix, modeData)
        Else
            modeData.Append(symbol.Layers - 1, 5)
            modeData.Append(messageWordCount - 1, 11)
            modeData = GenerateCheckBits(modeData, 40, 4, 4)
            DrawFullModeMessage(matrix, modeData)
        End If
    End Sub

    ''' <summary>
    ''' The 28 bits sit 7 per side in the ring at distance 5: top left to right, right side top to
    ''' bottom, bottom right to left, left side bottom to top.
    ''' </summary>
    Private Shared Sub DrawCompactModeMessage(matrix As Boolean(,), modeBits As BitList)
        Dim center As Integer = matrix.GetLength(0) \ 2

        For i As Integer = 0 To 6
            If modeBits.GetBit(i) Then
                SetModule(matrix, center - 3 + i, center - 5)
            End If

            If modeBits.GetBit(i + 7) Then
                SetModule(matrix, center + 5, center - 3 + i)
            End If

            If modeBits.GetBit(20 - i) Then
                SetModule(matrix, center - 3 + i, center + 5)
            End If

            If modeBits.GetBit(27 - i) Then
                SetModule(matrix, center - 5, center - 3 + i)
            End If
        Next
    End Sub

    Private Shared Sub DrawFullModeMessage(matrix As Boolean(,), modeBits As BitList)
        Dim center As Integer = matrix.GetLength(0) \ 2

        For i As Integer = 0 To 9
            ' i + i \ 5 skips the center module of each side, where the reference grid line runs,
            ' so 10 bits fill positions −5 to −1 and 1 to 5.
            Dim x As Integer = i + i \ 5

            If modeBits.GetBit(i) Then
                SetModule(matrix, center - 5 + x, center - 7)
            End If

            If modeBits.GetBit(i + 10) Then
                SetModule(matrix, center + 7, center - 5 + x)
            End If

            If modeBits.GetBit(29 - i) Then
                SetModule(matrix, center - 5 + x, center + 7)
            End If

            If modeBits.GetBit(39 - i) Then
                SetModule(matrix, center - 7, center - 5 + x)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Writes outside the matrix are silently dropped, which lets the bullseye and mode-message
    ''' code skip bounds checks.
    ''' </summary>
    Private Shared Sub SetModule(matrix As Boolean(,), x As Integer, y As Integer)
        If y >= 0 AndAlso y < matrix.GetLength(0) AndAlso x >= 0 AndAlso x < matrix.GetLength(1) Then
            matrix(y, x) = True
        End If
    End Sub

    ''' <summary>
    ''' Gives the total bits across all layers, not a single layer: each layer adds 8 × its side
    ''' length. For example, compact with 2 layers gives (88 + 32) × 2 = 240 = 136 + 104.
    ''' </summary>
    Private Shared Function TotalBitsInLayer(layers As Integer, compact As Boolean) As Integer
        Return ((If(compact, 88, 112)) + 16 * layers) * layers
    End Function

    ''' <summary>
    ''' Every size returned here, plus 4 for the mode message, has a field in
    ''' GaloisField.ForWordSize.
    ''' </summary>
    Private Shared Function WordSizeForLayers(layers As Integer) As Integer
        If layers <= 2 Then
            Return 6
        ElseIf layers <= 8 Then
            Return 8
        ElseIf layers <= 22 Then
            Return 10
        Else
            Return 12
        End If
    End Function

    Private Shared Function ContainsNonAscii(value As String) As Boolean
        For Each ch As Char In value
            If AscW(ch) > &H7F Then
                Return True
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' Immutable record of the chosen symbol; SelectSymbol creates it and the later steps only read
    ''' it.
    ''' </summary>
    Private NotInheritable Class AztecSymbol
        Public ReadOnly Compact As Boolean
        Public ReadOnly Layers As Integer
        Public ReadOnly WordSize As Integer

        Public Sub New(isCompact As Boolean, layerCount As Integer, wordBits As Integer)
            Me.Compact = isCompact
            Me.Layers = layerCount
            Me.WordSize = wordBits
        End Sub
    End Class

    Private NotInheritable Class BitList
        Private ReadOnly _bits As New List(Of Boolean)()

        Public ReadOnly Property Count As Integer
            Get
                Return _bits.Count
            End Get
        End Property

        ''' <summary>
        ''' Writes the low bitCount bits of value, most significant first; higher bits are dropped,
        ''' and a count of zero appends nothing.
        ''' </summary>
        Public Sub Append(value As Integer, bitCount As Integer)
            If bitCount < 0 Then
                Throw New ArgumentOutOfRangeException(NameOf(bitCount))
            End If

            For i As Integer = bitCount - 1 To 0 Step -1
                AppendBit(((value >> i) And 1) <> 0)
            Next
        End Sub

        Public Sub AppendBit(value As Boolean)
            _bits.Add(value)
        End Sub

        ''' <summary>
        ''' Relies on the List indexer, so an index past Count throws; callers that may read past
        ''' the end check Count first.
        ''' </summary>
        Public Function GetBit(index As Integer) As Boolean
            Return _bits(index)
        End Function
    End Class

    Private NotInheritable Class ReedSolomon
        Private Sub New()
        End Sub

        ''' <summary>
        ''' Long division of the data polynomial, with coefficients from highest to lowest, by a
        ''' monic generator of the given degree. Because the leading coefficient is 1, each step's
        ''' factor is the current leading term itself, and the last degree entries are the check
        ''' words. A degree of zero returns no words and skips building the field.
        ''' </summary>
        Public Shared Function ComputeRemainder(data As Integer(), degree As Integer, wordSize As Integer) As Integer()
            If degree < 0 Then
                Throw New ArgumentOutOfRangeException(NameOf(degree))
            End If

            If degree = 0 Then
                Return New Integer(-1) {}
            End If

            Dim field As GaloisField = GaloisField.ForWordSize(wordSize)
            Dim generator As Integer() = ComputeGenerator(field, degree)
            Dim result(data.Length + degree - 1) As Integer
            Array.Copy(data, result, data.Length)

            For i As Integer = 0 To data.Length - 1
                Dim factor As Integer = result(i)
                If factor <> 0 Then
                    For j As Integer = 1 To generator.Length - 1
                        result(i + j) = result(i + j) Xor field.Multiply(generator(j), factor)
                    Next
                End If
            Next

            Dim remainder(degree - 1) As Integer
            Array.Copy(result, data.Length, remainder, 0, degree)
            Return remainder
        End Function

        ''' <summary>
        ''' Multiplies out (x − α^1)…(x − α^degree), highest coefficient first; in a
        ''' characteristic-2 field subtraction is XOR. Degree d yields d + 1 coefficients.
        ''' </summary>
        Private Shared Function ComputeGenerator(field As GaloisField, degree As Integer) As Integer()
            Dim result As New List(Of Integer)()
            result.Add(1)

            For i As Integer = 0 To degree - 1
                Dim factor As Integer = field.Exp(i + 1)
                Dim [next](result.Count) As Integer

                For j As Integer = 0 To result.Count - 1
                    [next](j) = [next](j) Xor result(j)
                    [next](j + 1) = [next](j + 1) Xor field.Multiply(result(j), factor)
                Next

                result = New List(Of Integer)([next])
            Next

            Return result.ToArray()
        End Function
    End Class

    Private NotInheritable Class GaloisField
        Private ReadOnly _exp As Integer()
        Private ReadOnly _log As Integer()
        Private ReadOnly _size As Integer

        ''' <summary>
        ''' Fills the antilog table by repeated doubling, reducing by the primitive polynomial
        ''' whenever the value reaches the field size. In GF(16) with 0x13, for example, 8 doubles
        ''' to 16, and 16 Xor 0x13 And 15 gives 3. The table is stored twice over so that Multiply
        ''' can add two logs without a modulo.
        ''' </summary>
        Private Sub New(wordSize As Integer, primitive As Integer)
            _size = 1 << wordSize
            Dim mask As Integer = _size - 1
            _exp = New Integer(mask * 2 - 1) {}
            _log = New Integer(_size - 1) {}

            Dim x As Integer = 1
            For i As Integer = 0 To mask - 1
                _exp(i) = x
                _log(x) = i
                x <<= 1

                If x >= _size Then
                    x = (x Xor primitive) And mask
                End If
            Next

            For i As Integer = mask To _exp.Length - 1
                _exp(i) = _exp(i - mask)
            Next
        End Sub

        ''' <summary>
        ''' A new field is built on every call, so each ComputeRemainder pays for building the
        ''' tables.
        ''' </summary>
        Public Shared Function ForWordSize(wordSize As Integer) As GaloisField
            Select Case wordSize
                Case 4
                    Return New GaloisField(4, &H13)
                Case 6
                    Return New GaloisField(6, &H43)
                Case 8
                    Return New GaloisField(8, &H12D)
                Case 10
                    Return New GaloisField(10, &H409)
                Case 12
                    Return New GaloisField(12, &H1069)
                Case Else
                    Throw New ArgumentOutOfRangeException(NameOf(wordSize), "Unsupported Aztec Reed-Solomon word size.")
            End Select
        End Function

        ''' <summary>
        ''' Powers wrap modulo size−1, and negative results are shifted up into range before the
        ''' lookup.
        ''' </summary>
        Public Function Exp(power As Integer) As Integer
            Dim mask As Integer = _size - 1
            Dim normalizedPower As Integer = power Mod mask
            If normalizedPower < 0 Then
                normalizedPower += mask
            End If
            Return _exp(normalizedPower)
        End Function

        ''' <summary>
        ''' Zero has no logarithm (its _log entry is never set), so it is handled here before the
        ''' table lookup.
        ''' </summary>
        Public Function Multiply(x As Integer, y As Integer) As Integer
            If x = 0 OrElse y = 0 Then
                Return 0
            End If

            Return _exp(_log(x) + _log(y))
        End Function
    End Class
End Class
