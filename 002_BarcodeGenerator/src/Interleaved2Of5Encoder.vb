''' <summary>
''' Draws even-length digit strings as Interleaved 2 of 5 by taking digits in pairs: the first
''' digit's pattern sets five bar widths and the second sets five space widths, with wide elements 3
''' modules and narrow elements 1. Encode normalizes the input and turns non-digit text into a UTF-8
''' decimal-byte payload unless UnicodeMode is Direct or Reject. It then fixes odd lengths and calls
''' the shared EncodeDigits, which Itf14Encoder also uses.
''' </summary>
Friend Class Interleaved2Of5Encoder
    Implements IBarcodeEncoder

    ''' <summary>
    ''' This flag only changes the Type reported in the result; the bars are identical either way.
    ''' </summary>
    Private ReadOnly _itf14 As Boolean
    ''' <summary>
    ''' Indexed by digit value, each entry has five elements, and exactly two of them are wide
    ''' ('w').
    ''' </summary>
    Private Shared ReadOnly Patterns() As String = {"nnwwn", "wnnnw", "nwnnw", "wwnnn", "nnwnw", "wnwnn", "nwwnn", "nnnww", "wnnwn", "nwnwn"}

    Public Sub New(Optional itf14 As Boolean = False)
        _itf14 = itf14
    End Sub

    Public Function Encode(value As String, options As BarcodeOptions) As BarcodeResult Implements IBarcodeEncoder.Encode
        ' The trimmed original is kept so payload conversion works from the raw text rather than
        ' the normalized digits.
        Dim original = If(value, String.Empty).Trim()
        Dim digits = TextNormalizer.NormalizeDigits(original)
        If digits.Length = 0 Then Throw New ArgumentException("Interleaved 2 of 5 value is required.", NameOf(value))

        Dim warnings As New List(Of String)()
        Dim encodedAsPayload = False
        Dim digitsOnly = True
        For Each ch In digits
            If ch < "0"c OrElse ch > "9"c Then
                digitsOnly = False
                Exit For
            End If
        Next

        If Not digitsOnly Then
            Select Case options.UnicodeMode
                Case UnicodeEncodingMode.Direct, UnicodeEncodingMode.Reject
                    Throw New ArgumentException("Interleaved 2 of 5 accepts numeric digits only. Use UnicodeMode.Auto for UTF-8 decimal-byte payload encoding.")
                Case Else
                    digits = TextNormalizer.ToUtf8DecimalBytePayload(original, "999", warnings, "Interleaved 2 of 5")
                    encodedAsPayload = True
            End Select
        End If

        ' A payload is padded with a trailing zero, while plain digits get a leading zero under
        ' AutoCheckDigit, so "12345" becomes "012345"; no check digit is computed here.
        If digits.Length Mod 2 <> 0 Then
            If encodedAsPayload Then
                digits &= "0"
            ElseIf options.AutoCheckDigit Then
                digits = "0" & digits
            Else
                Throw New ArgumentException("Interleaved 2 of 5 requires an even number of digits. Enable AutoCheckDigit/auto-padding or provide an even length.")
            End If
        End If

        Dim modules = EncodeDigits(digits)
        Return New BarcodeResult With {
            .Kind = BarcodeContentKind.Linear1D,
            .Type = If(_itf14, BarcodeType.Itf14, BarcodeType.Interleaved2Of5),
            .LinearModules = modules,
            .HumanText = digits,
            .EncodedText = digits,
            .Warnings = warnings
        }
    End Function

    ''' <summary>
    ''' Expects an even count of '0'..'9' characters, because pairs are read by index and mapped
    ''' into Patterns.
    ''' </summary>
    Friend Shared Function EncodeDigits(digits As String) As List(Of Boolean)
        Dim modules As New List(Of Boolean)()
        ' The start pattern is four narrow elements: bar, space, bar, space.
        ModuleBuilder.AppendModules(modules, True, 1)
        ModuleBuilder.AppendModules(modules, False, 1)
        ModuleBuilder.AppendModules(modules, True, 1)
        ModuleBuilder.AppendModules(modules, False, 1)

        ' Worked pair "12": bars from "wnnnw" and spaces from "nwnnw" give widths
        ' 3,1,1,3,1,1,1,1,3,3, which is 18 modules.
        For i = 0 To digits.Length - 1 Step 2
            Dim black = Patterns(AscW(digits(i)) - AscW("0"c))
            Dim white = Patterns(AscW(digits(i + 1)) - AscW("0"c))
            For p = 0 To 4
                ModuleBuilder.AppendModules(modules, True, If(black(p) = "w"c, 3, 1))
                ModuleBuilder.AppendModules(modules, False, If(white(p) = "w"c, 3, 1))
            Next
        Next

        ' The stop pattern is a wide bar, a narrow space and a narrow bar.
        ModuleBuilder.AppendModules(modules, True, 3)
        ModuleBuilder.AppendModules(modules, False, 1)
        ModuleBuilder.AppendModules(modules, True, 1)
        Return modules
    End Function
End Class
