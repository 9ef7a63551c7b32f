' Turns a string into a square ECC200 Data Matrix module grid through a fixed pipeline in Encode.
' TextNormalizer reduces the text to ASCII and EncodeAsciiCodewords turns it into codewords.
' DataMatrixSymbolInfo.Lookup then picks the smallest table entry that holds them and PadCodewords
' fills the rest of its capacity. DataMatrixReedSolomon appends check codewords,
' DataMatrixDefaultPlacement lays every codeword into a data-only grid, and BuildSymbolMatrix
' wraps that grid in finder and alignment patterns. Apart from the read-only symbol table and
' Galois-field tables, nothing is shared between calls.
Imports System

Friend Class DataMatrixEncoder
    Implements IBarcodeEncoder

    Public Function Encode(value As String, options As BarcodeOptions) As BarcodeResult Implements IBarcodeEncoder.Encode
        If value Is Nothing Then Throw New ArgumentException("Data Matrix value is required.", NameOf(value))

        If options Is Nothing Then options = New BarcodeOptions()

        ' Pre-process
        Dim warnings = New System.Collections.Generic.List(Of String)
        ' The predicate admits characters 0-127. Any other handling is left to TextNormalizer,
        ' which may append to warnings; these are returned as Warnings.
        Dim asciiValue = TextNormalizer.PrepareForLimitedAscii(value, Function(ch As Char) ch >= ChrW(0) AndAlso ch <= ChrW(127), options, "Data Matrix", warnings)
        ' The check runs on the normalizer's output, so a value that normalizes to nothing is
        ' rejected the same way as a null one.
        If String.IsNullOrEmpty(asciiValue) Then Throw New ArgumentException("Data Matrix value is required.", NameOf(value))

        ' Encode codewords
        Dim codewords = EncodeAsciiCodewords(asciiValue, options)
        ' Lookup returns the first entry whose capacity fits. For example, 10 codewords skip 10x10
        ' (3), 12x12 (5) and 14x14 (8) and land on 16x16 (12).
        Dim symbolInfo = DataMatrixSymbolInfo.Lookup(codewords.Count)
        If symbolInfo Is Nothing Then Throw New ArgumentException("Data Matrix payload is too large for this built-in ECC200 encoder. It supports square symbols up to 52 x 52 modules. Reduce the data or extend the symbol table.")

        ' Pad to full capacity
        PadCodewords(codewords, symbolInfo.DataCodewords)

        ' Compute RS error codewords
        ' 52x52 interleaves two blocks: block b takes every second codeword from b, and its
        ' check codewords go back to the same interleaved positions.
        Dim blocks = If(symbolInfo.SymbolRows = 52, 2, 1)
        ' errors is sized for all blocks and each block writes slots i*blocks+b. For 52x52 (84
        ' check codewords, two blocks of 42), block 0 fills the even slots and block 1 the odd
        ' slots.
        Dim errors = New Byte(symbolInfo.ErrorCodewords - 1) {}
        For b = 0 To blocks - 1
            Dim block = b
            ' The indexed Where overload keeps positions b, b+blocks, b+2*blocks and so on. With
            ' one block it keeps every codeword.
            Dim blockData = codewords.Where(Function(c, i) i Mod blocks = block).ToArray()
            Dim blockErrors = DataMatrixReedSolomon.Compute(blockData, symbolInfo.ErrorCodewords \ blocks)
            For i = 0 To blockErrors.Length - 1
                errors(i * blocks + b) = blockErrors(i)
            Next
        Next

        ' Combine data + errors
        Dim allCodewords = New System.Collections.Generic.List(Of Byte)(codewords.Count + errors.Length)
        allCodewords.AddRange(codewords)
        allCodewords.AddRange(errors)

        ' Place into module grid
        Dim placement = New DataMatrixDefaultPlacement(allCodewords.ToArray(), symbolInfo.PlacementRows, symbolInfo.PlacementColumns)
        placement.Place()

        ' Build full symbol matrix
        Dim matrix = BuildSymbolMatrix(symbolInfo, placement)

        Return New BarcodeResult With {
            .Kind = BarcodeContentKind.Matrix2D,
            .Type = BarcodeType.DataMatrix,
            .Matrix = matrix,
            .HumanText = value,
            .EncodedText = asciiValue,
            .Warnings = warnings
        }
    End Function

    ''' <summary>
    ''' Builds ASCII-mode codewords. Two consecutive digits become one codeword, 130 plus their
    ''' value. Any other character 0-127 becomes its code plus 1, and 128-255 becomes UPPER_SHIFT
    ''' followed by the code minus 127. Example: "A42" gives 66 for 'A' and 172 for "42".
    ''' </summary>
    Private Shared Function EncodeAsciiCodewords(value As String, options As BarcodeOptions) As System.Collections.Generic.List(Of Byte)
        Dim codewords = New System.Collections.Generic.List(Of Byte)()
        If options.Gs1Mode Then
            codewords.Add(232) ' FNC1
        End If

        Dim i = 0
        While i < value.Length
            ' Digits are paired greedily from the left, so "123" gives 142 for "12" and then 52
            ' for the lone '3'.
            If i + 1 < value.Length AndAlso IsDigit(value(i)) AndAlso IsDigit(value(i + 1)) Then
                Dim pair = (AscW(value(i)) - AscW("0"c)) * 10 + (AscW(value(i + 1)) - AscW("0"c))
                codewords.Add(CByte(130 + pair))
                i += 2
            Else
                Dim code = AscW(value(i))
                If code < 0 OrElse code > 255 Then Throw New ArgumentException("Data Matrix direct ASCII mode can encode character values 0-255 only.")
                If code <= 127 Then
                    codewords.Add(CByte(code + 1))
                Else
                    codewords.Add(235) ' UPPER_SHIFT
                    codewords.Add(CByte(code - 127))
                End If
                i += 1
            End If
        End While

        Return codewords
    End Function

    Private Shared Function IsDigit(ch As Char) As Boolean
        Return ch >= "0"c AndAlso ch <= "9"c
    End Function

    ''' <summary>
    ''' Fills the list in place up to capacity. The first pad is 129, and each later one is 129
    ''' scrambled by Randomize253State using its 1-based position. Example with capacity 5 and 3
    ''' codewords: position 4 gets 129, and position 5 gets 129 + ((149*5 mod 253) + 1) = 129 + 240
    ''' = 369, which wraps to 115.
    ''' </summary>
    Private Shared Sub PadCodewords(codewords As System.Collections.Generic.List(Of Byte), capacity As Integer)
        If codewords.Count > capacity Then Throw New ArgumentException("Data Matrix payload exceeds the selected symbol capacity.")
        If codewords.Count = capacity Then Return

        codewords.Add(129) ' Pad (first pad uses 129)
        While codewords.Count < capacity
            codewords.Add(Randomize253State(129, codewords.Count + 1))
        End While
    End Sub

    Private Shared Function Randomize253State(value As Integer, position As Integer) As Byte
        ' pseudoRandom lies in 1..253; one subtraction of 254 brings any sum above 254 back into
        ' range.
        Dim pseudoRandom = ((149 * position) Mod 253) + 1
        Dim temp = value + pseudoRandom
        Return CByte(If(temp <= 254, temp, temp - 254))
    End Function

    ' Combine all data regions into the full symbol matrix (with border + region separators).
    Private Shared Function BuildSymbolMatrix(symbol As DataMatrixSymbolInfo, placement As DataMatrixDefaultPlacement) As Boolean(,)
        Dim outputH = symbol.SymbolRows
        Dim outputW = symbol.SymbolColumns
        Dim matrix = New Boolean(outputH - 1, outputW - 1) {}
        Dim regionH = symbol.DataRegionRows + 2
        Dim regionW = symbol.DataRegionColumns + 2

        For row = 0 To outputH - 1
            Dim regionRowIdx = row \ regionH
            Dim rowInRegion = row Mod regionH
            For col = 0 To outputW - 1
                Dim regionColIdx = col \ regionW
                Dim colInRegion = col Mod regionW
                ' Order matters where the patterns meet: the left column is tested first and the
                ' bottom row second, so the corners they share with the top and right patterns
                ' come out dark.
                If colInRegion = 0 Then
                    matrix(row, col) = True ' left finder pattern
                ElseIf rowInRegion = symbol.DataRegionRows + 1 Then
                    matrix(row, col) = True ' bottom finder pattern
                ElseIf rowInRegion = 0 Then
                    matrix(row, col) = colInRegion Mod 2 = 0 ' top alignment pattern
                ElseIf colInRegion = symbol.DataRegionColumns + 1 Then
                    matrix(row, col) = rowInRegion Mod 2 = 1 ' right alignment pattern
                Else
                    Dim dataRow = regionRowIdx * symbol.DataRegionRows + (rowInRegion - 1)
                    Dim dataCol = regionColIdx * symbol.DataRegionColumns + (colInRegion - 1)
                    matrix(row, col) = placement.GetBit(dataRow, dataCol)
                End If
            Next
        Next

        Return matrix
    End Function

    ''' <summary>
    ''' Describes one square symbol size: full size, data-region size, and data and check codeword
    ''' capacities. Symbols is ordered smallest first, which Lookup relies on to return the smallest
    ''' fit.
    ''' </summary>
    Private NotInheritable Class DataMatrixSymbolInfo
        Public ReadOnly SymbolRows As Integer
        Public ReadOnly SymbolColumns As Integer
        Public ReadOnly DataRegionRows As Integer
        Public ReadOnly DataRegionColumns As Integer
        Public ReadOnly DataCodewords As Integer
        Public ReadOnly ErrorCodewords As Integer

        Private Shared ReadOnly Symbols() As DataMatrixSymbolInfo = {
            New DataMatrixSymbolInfo(10, 10, 8, 8, 3, 5),
            New DataMatrixSymbolInfo(12, 12, 10, 10, 5, 7),
            New DataMatrixSymbolInfo(14, 14, 12, 12, 8, 10),
            New DataMatrixSymbolInfo(16, 16, 14, 14, 12, 12),
            New DataMatrixSymbolInfo(18, 18, 16, 16, 18, 14),
            New DataMatrixSymbolInfo(20, 20, 18, 18, 22, 18),
            New DataMatrixSymbolInfo(22, 22, 20, 20, 30, 20),
            New DataMatrixSymbolInfo(24, 24, 22, 22, 36, 24),
            New DataMatrixSymbolInfo(26, 26, 24, 24, 44, 28),
            New DataMatrixSymbolInfo(32, 32, 14, 14, 62, 36),
            New DataMatrixSymbolInfo(36, 36, 16, 16, 86, 42),
            New DataMatrixSymbolInfo(40, 40, 18, 18, 114, 48),
            New DataMatrixSymbolInfo(44, 44, 20, 20, 144, 56),
            New DataMatrixSymbolInfo(48, 48, 22, 22, 174, 68),
            New DataMatrixSymbolInfo(52, 52, 24, 24, 204, 84)
        }

        Public Sub New(symbolRows As Integer, symbolColumns As Integer, dataRegionRows As Integer, dataRegionColumns As Integer, dataCodewords As Integer, errorCodewords As Integer)
            Me.SymbolRows = symbolRows
            Me.SymbolColumns = symbolColumns
            Me.DataRegionRows = dataRegionRows
            Me.DataRegionColumns = dataRegionColumns
            Me.DataCodewords = dataCodewords
            Me.ErrorCodewords = errorCodewords
        End Sub

        ''' <summary>
        ''' Data rows once region borders are removed: regions per side times rows per region, for
        ''' example (32 \ 16) * 14 = 28.
        ''' </summary>
        Public ReadOnly Property PlacementRows As Integer
            Get
                Return (SymbolRows \ (DataRegionRows + 2)) * DataRegionRows
            End Get
        End Property

        Public ReadOnly Property PlacementColumns As Integer
            Get
                Return (SymbolColumns \ (DataRegionColumns + 2)) * DataRegionColumns
            End Get
        End Property

        ''' <summary>
        ''' Returns Nothing when the count exceeds the largest capacity, 204, and Encode turns that
        ''' into an exception.
        ''' </summary>
        Public Shared Function Lookup(dataCodewordCount As Integer) As DataMatrixSymbolInfo
            For Each candidate In Symbols
                If dataCodewordCount <= candidate.DataCodewords Then Return candidate
            Next

            Return Nothing
        End Function
    End Class

    ' Encapsulates the default placement algorithm for a non-rectangular (square ECC200) Data Matrix symbol.
    Private NotInheritable Class DataMatrixDefaultPlacement
        Private ReadOnly _codewords As Byte()
        Private ReadOnly _numRows As Integer
        Private ReadOnly _numColumns As Integer
        Private ReadOnly _bits As Integer(,) '-1 = not placed, 0 = light, 1 = dark

        Public Sub New(codewords As Byte(), numRows As Integer, numColumns As Integer)
            _codewords = If(codewords, Array.Empty(Of Byte)())
            _numRows = numRows
            _numColumns = numColumns
            _bits = New Integer(_numRows - 1, _numColumns - 1) {}
            For i = 0 To _numRows - 1
                For j = 0 To _numColumns - 1
                    _bits(i, j) = -1
                Next
            Next
        End Sub

        Public Function GetBit(row As Integer, column As Integer) As Boolean
            ' Only 1 counts as dark; modules still at -1 after Place read as light.
            Return _bits(row, column) = 1
        End Function

        ''' <summary>
        ''' Walks the grid in alternating diagonal sweeps from row 4, column 0, giving each shape
        ''' the next codeword position. Before each pair of sweeps it tests four corner trigger
        ''' points that depend on the grid size modulo 4 or 8. Modules already filled are skipped,
        ''' so a Utah shape is placed only where its anchor is still free.
        ''' </summary>
        Public Sub Place()
            Dim position = 0
            Dim row = 4
            Dim column = 0

            Do
                If row = _numRows AndAlso column = 0 Then
                    Corner1(position)
                    position += 1
                End If
                If row = _numRows - 2 AndAlso column = 0 AndAlso _numColumns Mod 4 <> 0 Then
                    Corner2(position)
                    position += 1
                End If
                If row = _numRows - 2 AndAlso column = 0 AndAlso _numColumns Mod 8 = 4 Then
                    Corner3(position)
                    position += 1
                End If
                If row = _numRows + 4 AndAlso column = 2 AndAlso _numColumns Mod 8 = 0 Then
                    Corner4(position)
                    position += 1
                End If

                ' Up-right sweep
                Do
                    ' The anchor can move outside the grid during a sweep. Only anchors inside it
                    ' receive a codeword, and their neighbours with negative coordinates wrap in
                    ' ModuleBit.
                    If row < _numRows AndAlso column >= 0 AndAlso Not HasBit(row, column) Then
                        Utah(row, column, position)
                        position += 1
                    End If
                    row -= 2
                    column += 2
                Loop While row >= 0 AndAlso column < _numColumns

                row += 1
                column += 3

                ' Down-left sweep
                Do
                    If row >= 0 AndAlso column < _numColumns AndAlso Not HasBit(row, column) Then
                        Utah(row, column, position)
                        position += 1
                    End If
                    row += 2
                    column -= 2
                Loop While row < _numRows AndAlso column >= 0

                row += 3
                column += 1
            Loop While row < _numRows OrElse column < _numColumns

            ' Fill the unused corner modules
            If Not HasBit(_numRows - 1, _numColumns - 1) Then
                ' When the walk leaves the bottom-right 2x2 block untouched, two diagonal modules
                ' are set dark and the other two stay at -1, reading as light.
                _bits(_numRows - 1, _numColumns - 1) = 1
                _bits(_numRows - 2, _numColumns - 2) = 1
            End If
        End Sub

        Private Function HasBit(row As Integer, column As Integer) As Boolean
            Return _bits(row, column) >= 0
        End Function

        ''' <summary>
        ''' Sets one module from bit number bit (1 is the most significant) of the codeword at
        ''' position, and a position past the end of _codewords gives a light module. Negative
        ''' coordinates wrap to the opposite edge with a shift based on the grid size modulo 8. With
        ''' 8 rows, row -1 becomes 7 and the column shift is 4 - (12 mod 8) = 0.
        ''' </summary>
        Private Sub ModuleBit(row As Integer, column As Integer, position As Integer, bit As Integer)
            If row < 0 Then
                row += _numRows
                column += 4 - (_numRows + 4) Mod 8
            End If
            If column < 0 Then
                column += _numColumns
                row += 4 - (_numColumns + 4) Mod 8
            End If
            Dim value As Integer = 0
            If position >= 0 AndAlso position < _codewords.Length Then value = CInt(_codewords(position))
            Dim isSet = (value And (1 << (8 - bit))) <> 0
            _bits(row, column) = If(isSet, 1, 0)
        End Sub

        ''' <summary>
        ''' Places an eight-module shape whose bottom-right module is (row, column): bits 1-2 sit
        ''' two rows above, bits 3-5 one row above, and bits 6-8 on the anchor row.
        ''' </summary>
        Private Sub Utah(row As Integer, column As Integer, position As Integer)
            ModuleBit(row - 2, column - 2, position, 1)
            ModuleBit(row - 2, column - 1, position, 2)
            ModuleBit(row - 1, column - 2, position, 3)
            ModuleBit(row - 1, column - 1, position, 4)
            ModuleBit(row - 1, column, position, 5)
            ModuleBit(row, column - 2, position, 6)
            ModuleBit(row, column - 1, position, 7)
            ModuleBit(row, column, position, 8)
        End Sub

        ''' <summary>
        ''' Corner1 to Corner4 split one codeword between the bottom-left and top-right corners
        ''' using fixed coordinates, so none of their modules needs wrapping.
        ''' </summary>
        Private Sub Corner1(position As Integer)
            ModuleBit(_numRows - 1, 0, position, 1)
            ModuleBit(_numRows - 1, 1, position, 2)
            ModuleBit(_numRows - 1, 2, position, 3)
            ModuleBit(0, _numColumns - 2, position, 4)
            ModuleBit(0, _numColumns - 1, position, 5)
            ModuleBit(1, _numColumns - 1, position, 6)
            ModuleBit(2, _numColumns - 1, position, 7)
            ModuleBit(3, _numColumns - 1, position, 8)
        End Sub

        Private Sub Corner2(position As Integer)
            ModuleBit(_numRows - 3, 0, position, 1)
            ModuleBit(_numRows - 2, 0, position, 2)
            ModuleBit(_numRows - 1, 0, position, 3)
            ModuleBit(0, _numColumns - 4, position, 4)
            ModuleBit(0, _numColumns - 3, position, 5)
            ModuleBit(0, _numColumns - 2, position, 6)
            ModuleBit(0, _numColumns - 1, position, 7)
            ModuleBit(1, _numColumns - 1, position, 8)
        End Sub

        Private Sub Corner3(position As Integer)
            ModuleBit(_numRows - 3, 0, position, 1)
            ModuleBit(_numRows - 2, 0, position, 2)
            ModuleBit(_numRows - 1, 0, position, 3)
            ModuleBit(0, _numColumns - 2, position, 4)
            ModuleBit(0, _numColumns - 1, position, 5)
            ModuleBit(1, _numColumns - 1, position, 6)
            ModuleBit(2, _numColumns - 1, position, 7)
            ModuleBit(3, _numColumns - 1, position, 8)
        End Sub

        Private Sub Corner4(position As Integer)
            ModuleBit(_numRows - 1, 0, position, 1)
            ModuleBit(_numRows - 1, _numColumns - 1, position, 2)
            ModuleBit(0, _numColumns - 3, position, 3)
            ModuleBit(0, _numColumns - 2, position, 4)
            ModuleBit(0, _numColumns - 1, position, 5)
            ModuleBit(1, _numColumns - 3, position, 6)
            ModuleBit(1, _numColumns - 2, position, 7)
            ModuleBit(1, _numColumns - 1, position, 8)
        End Sub
    End Class

    'Reed-Solomon over GF(256) with polynomial x^8 + x^5 + x^3 + x^2 + 1 = 0x12D

    Private NotInheritable Class DataMatrixReedSolomon
        Private Shared ReadOnly ExpTable As Byte() = BuildExpTable()
        Private Shared ReadOnly LogTable As Byte() = BuildLogTable()

        Private Sub New()
        End Sub

        ''' <summary>
        ''' Returns the remainder of data times x^degree divided by the generator, using result as a
        ''' shift register. For each data byte, the byte is XORed with the leading remainder byte,
        ''' the register shifts left one place, and the generator scaled by that factor is XORed
        ''' back in. An empty data array yields degree zeros.
        ''' </summary>
        Public Shared Function Compute(data As Byte(), degree As Integer) As Byte()
            If degree < 1 Then Throw New ArgumentOutOfRangeException(NameOf(degree))

            Dim divisor = ComputeDivisor(degree)
            Dim result = New Byte(degree - 1) {}

            For Each b In data
                Dim factor = CByte(CUInt(b) Xor CUInt(result(0)))
                For i = 0 To degree - 2
                    result(i) = result(i + 1)
                Next
                result(degree - 1) = 0
                For i = 0 To degree - 1
                    result(i) = CByte(CUInt(result(i)) Xor CUInt(Multiply(divisor(i), factor)))
                Next
            Next

            Return result
        End Function

        ''' <summary>
        ''' Builds the generator as the product of (x + 2^i) for i = 1..degree, highest power first,
        ''' one factor per step. The leading coefficient of this product is 1, so it is dropped,
        ''' leaving exactly degree coefficients to match the register in Compute.
        ''' </summary>
        Private Shared Function ComputeDivisor(degree As Integer) As Byte()
            Dim coefficients = New System.Collections.Generic.List(Of Byte) From {1}

            For power = 1 To degree
                Dim rootFactor = ExpTable(power)
                Dim nextCoefficients = New Byte(coefficients.Count) {}

                For i = 0 To coefficients.Count - 1
                    nextCoefficients(i) = CByte(CUInt(nextCoefficients(i)) Xor CUInt(coefficients(i)))
                    nextCoefficients(i + 1) = CByte(CUInt(nextCoefficients(i + 1)) Xor CUInt(Multiply(coefficients(i), rootFactor)))
                Next

                coefficients = New System.Collections.Generic.List(Of Byte)(nextCoefficients)
            Next

            coefficients.RemoveAt(0)
            Return coefficients.ToArray()
        End Function

        ''' <summary>
        ''' Successive powers of 2, doubling and reducing by 0x12D whenever the value reaches 256.
        ''' Entries 255-511 repeat the cycle, so Multiply can add two logs up to 254 + 254 without a
        ''' modulo.
        ''' </summary>
        Private Shared Function BuildExpTable() As Byte()
            Dim table = New Byte(511) {}
            Dim value = 1

            For i = 0 To 254
                table(i) = CByte(value)
                value <<= 1
                If value >= 256 Then value = value Xor &H12D
            Next

            For i = 255 To 511
                table(i) = table(i - 255)
            Next

            Return table
        End Function

        ''' <summary>
        ''' Inverse of ExpTable for nonzero bytes; index 0 is never read, because Multiply returns
        ''' early on a zero operand.
        ''' </summary>
        Private Shared Function BuildLogTable() As Byte()
            Dim table = New Byte(255) {}

            For i = 0 To 254
                table(ExpTable(i)) = CByte(i)
            Next

            Return table
        End Function

        Private Shared Function Multiply(x As Integer, y As Integer) As Byte
            If x = 0 OrElse y = 0 Then Return 0
            Return ExpTable(CInt(LogTable(x)) + CInt(LogTable(y)))
        End Function
    End Class
End Class
