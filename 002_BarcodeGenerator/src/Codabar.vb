' Turns text into linear barcode module sequences for Codabar and the EAN/UPC family. Codabar
' checks or converts its input itself. The EAN-family encoders share a template in EanBaseEncoder:
' the subclass's PrepareDigits normalizes the input and settles the check digit, BuildModules lays
' out the bars, and both results are wrapped in a BarcodeResult. The pattern tables and the EAN-13
' and EAN-8 layout helpers sit in the base class, so UPC-A reuses the EAN-13 layout and UPC-E
' reuses the left-hand tables. Every pattern is a string passed to ModuleBuilder.AppendPattern
' with '1' as the marker character.
Option Strict On
Option Explicit On

Imports System.Collections.Generic

Friend Class CodabarEncoder
    Implements IBarcodeEncoder

    ''' <summary>
    ''' Maps each character to its pattern. The map is also the set of characters Codabar can
    ''' encode, so ContainsKey is the membership test both before and after start/stop wrapping.
    ''' </summary>
    Private Shared ReadOnly Patterns As New Dictionary(Of Char, String) From {
        {"0"c, "101010011"}, {"1"c, "101011001"}, {"2"c, "101001011"}, {"3"c, "110010101"},
        {"4"c, "101101001"}, {"5"c, "110101001"}, {"6"c, "100101011"}, {"7"c, "100101101"},
        {"8"c, "100110101"}, {"9"c, "110100101"}, {"-"c, "101001101"}, {"$"c, "101100101"},
        {":"c, "1101011011"}, {"/"c, "1101101011"}, {"."c, "1101101101"}, {"+"c, "1011011011"},
        {"A"c, "1011001001"}, {"B"c, "1001001011"}, {"C"c, "1010010011"}, {"D"c, "1010011001"}
    }

    Public Function Encode(value As String, options As BarcodeOptions) As BarcodeResult Implements IBarcodeEncoder.Encode
        If String.IsNullOrWhiteSpace(value) Then Throw New ArgumentException("Codabar value is required.", NameOf(value))

        Dim warnings As New List(Of String)()
        ' Upper-casing lets lowercase a-d count as start/stop characters. The fallback payload
        ' below is built from the original value, not from this copy.
        Dim raw As String = value.ToUpperInvariant()
        Dim simpleOk As Boolean = True
        For Each ch As Char In raw
            If Not Patterns.ContainsKey(ch) Then
                simpleOk = False
                Exit For
            End If
        Next

        Dim encoded As String
        If simpleOk Then
            encoded = raw
        Else
            ' Reached only when some character has no pattern. Direct and Reject refuse the text.
            ' Any other mode turns the UTF-8 bytes of the original text into a '$'-prefixed run of
            ' three-digit decimals, and every character of that run is in Patterns. To decode it,
            ' pass '$' as decimalPrefix to TextNormalizer.DecodeUnicodePayload, because that
            ' method's default prefix is different.
            Select Case options.UnicodeMode
                Case UnicodeEncodingMode.Direct, UnicodeEncodingMode.Reject
                    Throw New ArgumentException("Codabar cannot directly encode one or more characters. Use UnicodeMode.Auto for UTF-8 decimal-byte payload encoding.")
                Case Else
                    encoded = TextNormalizer.ToUtf8DecimalBytePayload(value, "$", warnings, "Codabar")
            End Select
        End If

        ' Adds A...B only when the text does not both start and end with A-D. For example, "12345"
        ' becomes "A12345B". "A123" becomes "AA123B", which the loop below rejects because of the
        ' A at index 1.
        If encoded.Length < 2 OrElse Not IsStartStop(encoded(0)) OrElse Not IsStartStop(encoded(encoded.Length - 1)) Then
            encoded = "A" & encoded & "B"
        End If

        ' Final check on the wrapped text: every character must have a pattern, and A-D must
        ' appear at both ends and nowhere in between.
        For i As Integer = 0 To encoded.Length - 1
            Dim ch As Char = encoded(i)
            If Not Patterns.ContainsKey(ch) Then Throw New ArgumentException($"Codabar cannot encode character '{ch}'.")
            If i = 0 OrElse i = encoded.Length - 1 Then
                If Not IsStartStop(ch) Then Throw New ArgumentException("Codabar start/stop characters must be A, B, C, or D.")
            End If
            If i > 0 AndAlso i < encoded.Length - 1 AndAlso IsStartStop(ch) Then
                Throw New ArgumentException("Codabar start/stop characters A-D are allowed only at the beginning and end.")
            End If
        Next

        ' Each character's pattern is followed by one False module as an inter-character gap,
        ' except after the last character. So "A1B" yields three patterns and two gaps.
        Dim modules As New List(Of Boolean)()
        For i As Integer = 0 To encoded.Length - 1
            ModuleBuilder.AppendPattern(modules, Patterns(encoded(i)), "1"c)
            If i < encoded.Length - 1 Then modules.Add(False)
        Next

        ' HumanText keeps the caller's original value, while EncodedText holds the wrapped or
        ' payload form that is actually drawn.
        Return New BarcodeResult() With {
            .Kind = BarcodeContentKind.Linear1D,
            .Type = BarcodeType.Codabar,
            .LinearModules = modules,
            .HumanText = value,
            .EncodedText = encoded,
            .Warnings = warnings
        }
    End Function

    Private Shared Function IsStartStop(ch As Char) As Boolean
        Return ch = "A"c OrElse ch = "B"c OrElse ch = "C"c OrElse ch = "D"c
    End Function
End Class

''' <summary>
''' Template for the EAN/UPC encoders. Encode runs PrepareDigits and then passes its result to
''' BuildModules, so BuildModules can assume a digit string of exactly the length PrepareDigits
''' guarantees.
''' </summary>
MustInherit Class EanBaseEncoder
    Implements IBarcodeEncoder

    Protected MustOverride ReadOnly Property ResultType As BarcodeType
    Protected MustOverride Function PrepareDigits(value As String, options As BarcodeOptions) As String
    Protected MustOverride Function BuildModules(digits As String) As List(Of Boolean)

    ''' <summary>
    ''' Seven-character digit patterns indexed by digit value. LeftOdd and LeftEven fill the left
    ''' half and Right fills the right half.
    ''' </summary>
    Protected Shared ReadOnly LeftOdd As String() = {"0001101", "0011001", "0010011", "0111101", "0100011", "0110001", "0101111", "0111011", "0110111", "0001011"}
    Protected Shared ReadOnly LeftEven As String() = {"0100111", "0110011", "0011011", "0100001", "0011101", "0111001", "0000101", "0010001", "0001001", "0010111"}
    Protected Shared ReadOnly Right As String() = {"1110010", "1100110", "1101100", "1000010", "1011100", "1001110", "1010000", "1000100", "1001000", "1110100"}
    ''' <summary>
    ''' Indexed by the leading EAN-13 digit. Each letter chooses LeftOdd ('O') or LeftEven (any
    ''' other letter) for one of the six left-half digits. Entry 0 is all 'O', which is what lets
    ''' UPC-A reuse the EAN-13 layout.
    ''' </summary>
    Private Shared ReadOnly Parity As String() = {
        "OOOOOO", "OOEOEE", "OOEEOE", "OOEEEO", "OEOOEE", "OEEOOE", "OEEEOO", "OEOEOE", "OEOEEO", "OEEOEO"
    }

    Public Function Encode(value As String, options As BarcodeOptions) As BarcodeResult Implements IBarcodeEncoder.Encode
        Dim digits As String = PrepareDigits(value, options)
        Dim modules As List(Of Boolean) = BuildModules(digits)
        Return New BarcodeResult() With {
            .Kind = BarcodeContentKind.Linear1D,
            .Type = ResultType,
            .LinearModules = modules,
            .HumanText = HumanText(digits),
            .EncodedText = digits,
            .Warnings = New List(Of String)()
        }
    End Function

    Protected Overridable Function HumanText(digits As String) As String
        Return digits
    End Function

    ''' <summary>
    ''' Converts Unicode decimal digits to ASCII before trimming. It then rejects empty text and any
    ''' remaining non-digit, including inner spaces or dashes, so callers get a string of '0'-'9'
    ''' only.
    ''' </summary>
    Protected Shared Function EnsureNumeric(value As String, name As String) As String
        Dim v As String = TextNormalizer.NormalizeDigits(If(value, String.Empty)).Trim()
        If v.Length = 0 Then Throw New ArgumentException($"{name} value is required.")
        For Each ch As Char In v
            If ch < "0"c OrElse ch > "9"c Then Throw New ArgumentException($"{name} accepts numeric digits only.")
        Next
        Return v
    End Function

    ''' <summary>
    ''' Expects 13 digits. The first digit is not drawn; it only selects the parity row. The layout
    ''' is start guard, six left digits, centre guard, six right digits, end guard: 3 + 42 + 5 + 42
    ''' + 3 = 95 pattern characters.
    ''' </summary>
    Protected Shared Function EncodeEan13Digits(digits As String) As List(Of Boolean)
        Dim modules As New List(Of Boolean)()
        ModuleBuilder.AppendPattern(modules, "101", "1"c)
        Dim first As Integer = Digit(digits(0))
        Dim p As String = Parity(first)
        For i As Integer = 1 To 6
            Dim d As Integer = Digit(digits(i))
            ModuleBuilder.AppendPattern(modules, If(p(i - 1) = "O"c, LeftOdd(d), LeftEven(d)), "1"c)
        Next
        ModuleBuilder.AppendPattern(modules, "01010", "1"c)
        For i As Integer = 7 To 12
            ModuleBuilder.AppendPattern(modules, Right(Digit(digits(i))), "1"c)
        Next
        ModuleBuilder.AppendPattern(modules, "101", "1"c)
        Return modules
    End Function

    ''' <summary>
    ''' Same layout for eight digits, but with no parity selection: every left digit uses LeftOdd,
    ''' giving 3 + 28 + 5 + 28 + 3 = 67 pattern characters.
    ''' </summary>
    Protected Shared Function EncodeEan8Digits(digits As String) As List(Of Boolean)
        Dim modules As New List(Of Boolean)()
        ModuleBuilder.AppendPattern(modules, "101", "1"c)
        For i As Integer = 0 To 3
            ModuleBuilder.AppendPattern(modules, LeftOdd(Digit(digits(i))), "1"c)
        Next
        ModuleBuilder.AppendPattern(modules, "01010", "1"c)
        For i As Integer = 4 To 7
            ModuleBuilder.AppendPattern(modules, Right(Digit(digits(i))), "1"c)
        Next
        ModuleBuilder.AppendPattern(modules, "101", "1"c)
        Return modules
    End Function

    ''' <summary>
    ''' Assumes ch is already '0'-'9', which EnsureNumeric guarantees. Any other character gives a
    ''' value outside 0-9.
    ''' </summary>
    Protected Shared Function Digit(ch As Char) As Integer
        Return AscW(ch) - 48
    End Function
End Class

Class Ean13Encoder
    Inherits EanBaseEncoder

    Protected Overrides ReadOnly Property ResultType As BarcodeType
        Get
            Return BarcodeType.Ean13
        End Get
    End Property

    Protected Overrides Function PrepareDigits(value As String, options As BarcodeOptions) As String
        Dim digits As String = EnsureNumeric(value, "EAN-13")
        ' Twelve digits get a computed check digit appended only when AutoCheckDigit is set.
        ' Without it, twelve digits fall through to the length check and are rejected. A supplied
        ' 13th digit is verified only under ValidateInput.
        If digits.Length = 12 AndAlso options.AutoCheckDigit Then Return digits & CheckDigits.EanUpcMod10WithoutCheckDigit(digits).ToString(System.Globalization.CultureInfo.InvariantCulture)
        If digits.Length <> 13 Then Throw New ArgumentException("EAN-13 requires 12 digits plus automatic check digit, or 13 digits including check digit.")
        If options.ValidateInput AndAlso Not CheckDigits.IsValidEanUpc(digits) Then Throw New ArgumentException("EAN-13 check digit is invalid.")
        Return digits
    End Function

    Protected Overrides Function BuildModules(digits As String) As List(Of Boolean)
        Return EncodeEan13Digits(digits)
    End Function
End Class

Class Ean8Encoder
    Inherits EanBaseEncoder

    Protected Overrides ReadOnly Property ResultType As BarcodeType
        Get
            Return BarcodeType.Ean8
        End Get
    End Property

    Protected Overrides Function PrepareDigits(value As String, options As BarcodeOptions) As String
        Dim digits As String = EnsureNumeric(value, "EAN-8")
        ' Same rules as EAN-13, with 7 and 8 digits.
        If digits.Length = 7 AndAlso options.AutoCheckDigit Then Return digits & CheckDigits.EanUpcMod10WithoutCheckDigit(digits).ToString(System.Globalization.CultureInfo.InvariantCulture)
        If digits.Length <> 8 Then Throw New ArgumentException("EAN-8 requires 7 digits plus automatic check digit, or 8 digits including check digit.")
        If options.ValidateInput AndAlso Not CheckDigits.IsValidEanUpc(digits) Then Throw New ArgumentException("EAN-8 check digit is invalid.")
        Return digits
    End Function

    Protected Overrides Function BuildModules(digits As String) As List(Of Boolean)
        Return EncodeEan8Digits(digits)
    End Function
End Class

Class UpcAEncoder
    Inherits EanBaseEncoder

    Protected Overrides ReadOnly Property ResultType As BarcodeType
        Get
            Return BarcodeType.UpcA
        End Get
    End Property

    Protected Overrides Function PrepareDigits(value As String, options As BarcodeOptions) As String
        Dim digits As String = EnsureNumeric(value, "UPC-A")
        ' Same rules as EAN-13, with 11 and 12 digits.
        If digits.Length = 11 AndAlso options.AutoCheckDigit Then Return digits & CheckDigits.EanUpcMod10WithoutCheckDigit(digits).ToString(System.Globalization.CultureInfo.InvariantCulture)
        If digits.Length <> 12 Then Throw New ArgumentException("UPC-A requires 11 digits plus automatic check digit, or 12 digits including check digit.")
        If options.ValidateInput AndAlso Not CheckDigits.IsValidEanUpc(digits) Then Throw New ArgumentException("UPC-A check digit is invalid.")
        Return digits
    End Function

    Protected Overrides Function BuildModules(digits As String) As List(Of Boolean)
        ' A leading '0' turns the 12 UPC-A digits into an EAN-13 string whose parity row is all
        ' 'O', so every left digit uses LeftOdd.
        Return EncodeEan13Digits("0" & digits)
    End Function
End Class

Class UpcEEncoder
    Inherits EanBaseEncoder

    Protected Overrides ReadOnly Property ResultType As BarcodeType
        Get
            Return BarcodeType.UpcE
        End Get
    End Property

    ''' <summary>
    ''' Rows are indexed by number system (0 or 1) and columns by check digit. BuildModules reads
    ''' six bits of the chosen entry to pick odd or even encoding for each digit.
    ''' </summary>
    Private Shared ReadOnly ParityPatterns As Integer(,) = {
        {56, 52, 50, 49, 44, 38, 35, 42, 41, 37},
        {7, 11, 13, 14, 19, 25, 28, 21, 22, 26}
    }

    Protected Overrides Function PrepareDigits(value As String, options As BarcodeOptions) As String
        Dim digits As String = EnsureNumeric(value, "UPC-E")
        ' Six digits are taken as compressed data with number system 0. Unlike the other encoders,
        ' a 7-digit input always gets a computed check digit, whatever AutoCheckDigit says. The
        ' check digit is computed from the 11-digit UPC-A expansion.
        If digits.Length = 6 Then digits = "0" & digits
        If digits.Length <> 7 AndAlso digits.Length <> 8 Then Throw New ArgumentException("UPC-E requires 6 compressed digits, 7 digits with number system, or 8 digits including check digit.")
        Dim ns As Integer = AscW(digits(0)) - 48
        If ns < 0 OrElse ns > 1 Then Throw New ArgumentException("UPC-E number system must be 0 or 1.")
        If digits.Length = 7 Then
            Dim expanded As String = ExpandUpcE(digits)
            Dim check As Integer = CheckDigits.EanUpcMod10WithoutCheckDigit(expanded)
            Return digits & check.ToString(System.Globalization.CultureInfo.InvariantCulture)
        End If
        ' An 8-digit input is checked by expanding its first seven digits, appending the given
        ' check digit, and validating that 12-digit UPC-A form.
        If options.ValidateInput AndAlso Not CheckDigits.IsValidEanUpc(ExpandUpcE(digits.Substring(0, 7)) & CStr(digits(7))) Then
            Throw New ArgumentException("UPC-E check digit is invalid.")
        End If
        Return digits
    End Function

    ''' <summary>
    ''' Only digits 1-6 are drawn. The number system and check digit are not drawn; they select the
    ''' ParityPatterns entry. Bit (5 - i) of that entry marks digit i as even, so the first data
    ''' digit reads bit 5. The layout is start guard, six digits, end guard: 3 + 42 + 6 = 51 pattern
    ''' characters.
    ''' </summary>
    Protected Overrides Function BuildModules(digits As String) As List(Of Boolean)
        Dim ns As Integer = AscW(digits(0)) - 48
        Dim check As Integer = AscW(digits(7)) - 48
        Dim parityByte As Integer = ParityPatterns(ns, check)
        Dim modules As New List(Of Boolean)()
        ModuleBuilder.AppendPattern(modules, "101", "1"c)
        For i As Integer = 0 To 5
            Dim d As Integer = Digit(digits(i + 1))
            Dim useEven As Boolean = ((parityByte >> (5 - i)) And 1) <> 0
            ModuleBuilder.AppendPattern(modules, If(useEven, LeftEven(d), LeftOdd(d)), "1"c)
        Next
        ModuleBuilder.AppendPattern(modules, "010101", "1"c)
        Return modules
    End Function

    Protected Overrides Function HumanText(digits As String) As String
        Return digits
    End Function

    ''' <summary>
    ''' Rebuilds the 11-digit UPC-A body from the number system plus six digits. The last compressed
    ''' digit decides where the zeros go. For example, "0123450" gives "0" &amp; "12" &amp; "0"
    ''' &amp; "0000" &amp; "345" = "01200000345", and "0123453" gives "01230000045". A last digit of
    ''' 5-9 keeps the first five digits and places the last one after four zeros.
    ''' </summary>
    Private Shared Function ExpandUpcE(nsPlus6 As String) As String
        Dim ns As Char = nsPlus6(0)
        Dim c As String = nsPlus6.Substring(1)
        Select Case c(5)
            Case "0"c, "1"c, "2"c
                Return ns & c.Substring(0, 2) & c(5) & "0000" & c.Substring(2, 3)
            Case "3"c
                Return ns & c.Substring(0, 3) & "00000" & c.Substring(3, 2)
            Case "4"c
                Return ns & c.Substring(0, 4) & "00000" & c(4)
            Case Else
                Return ns & c.Substring(0, 5) & "0000" & c(5)
        End Select
    End Function
End Class
