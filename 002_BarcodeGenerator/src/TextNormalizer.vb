' Converts text between caller input and the limited character sets of the barcode encoders. The
' digit helpers map any Unicode decimal digit to ASCII. PrepareForLimitedAscii uses
' BarcodeOptions.UnicodeMode to decide whether to pass text through, refuse it, or wrap its UTF-8
' bytes in a prefixed Base64 payload. The three payload builders (Base64, hex, three-digit
' decimal) each add a warning to the caller's list when a list is given. DecodeUnicodePayload
' reverses any of them from scanned text and returns the text unchanged when no prefix matches.
Option Strict On
Option Explicit On

Imports System
Imports System.Collections.Generic
Imports System.Globalization
Imports System.Text

Friend NotInheritable Class TextNormalizer
    ''' <summary>
    ''' Private constructor, so the type cannot be created from outside; every member is Shared.
    ''' </summary>
    Private Sub New()
    End Sub

    Public Shared Function NormalizeDigits(value As String) As String
        If value Is Nothing Then Return String.Empty
        Dim sb As New StringBuilder(value.Length)
        For Each ch As Char In value
            ' GetDecimalDigitValue returns 0-9 for any Unicode decimal digit (Arabic-Indic,
            ' Devanagari, fullwidth) and -1 for everything else. Such digits therefore become
            ' '0'-'9', and other characters pass through unchanged.
            Dim d As Integer = CharUnicodeInfo.GetDecimalDigitValue(ch)
            If d >= 0 Then
                sb.Append(ChrW(48 + d))
            Else
                sb.Append(ch)
            End If
        Next
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Normalizes first and then drops every non-digit, so "(12) 34" becomes "1234".
    ''' </summary>
    Public Shared Function OnlyDigits(value As String) As String
        Dim normalized As String = NormalizeDigits(value)
        Dim sb As New StringBuilder(normalized.Length)
        For Each ch As Char In normalized
            If ch >= "0"c AndAlso ch <= "9"c Then sb.Append(ch)
        Next
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Checks UTF-16 code units, so a surrogate pair is tested as two separate values. Nothing
    ''' returns False, while an empty string returns True.
    ''' </summary>
    Public Shared Function IsAsciiRange(value As String, minInclusive As Integer, maxInclusive As Integer) As Boolean
        If value Is Nothing Then Return False
        For Each ch As Char In value
            Dim n As Integer = AscW(ch)
            If n < minInclusive OrElse n > maxInclusive Then Return False
        Next
        Return True
    End Function

    Public Shared Function PrepareForLimitedAscii(value As String, allowed As Func(Of Char, Boolean), options As BarcodeOptions, symbologyName As String, warnings As IList(Of String)) As String
        If value Is Nothing Then value = String.Empty

        ' A single disallowed character is enough to mark the whole value as not allowed.
        Dim allAllowed As Boolean = True
        For Each ch As Char In value
            If Not allowed(ch) Then
                allAllowed = False
                Exit For
            End If
        Next

        ' Direct and Reject return allowed text unchanged and throw otherwise. Utf8Base64 always
        ' wraps, even text that is all allowed. Any other mode wraps only when some character is
        ' disallowed.
        Select Case options.UnicodeMode
            Case UnicodeEncodingMode.Direct
                If Not allAllowed Then
                    Throw New ArgumentException($"{symbologyName} cannot encode one or more characters directly. Use UnicodeMode.Auto or Utf8Base64 for Arabic/Unicode data.")
                End If
                Return value
            Case UnicodeEncodingMode.Reject
                If Not allAllowed Then
                    Throw New ArgumentException($"{symbologyName} direct character set does not support this Unicode text.")
                End If
                Return value
            Case UnicodeEncodingMode.Utf8Base64
                Return ToUtf8Base64Payload(value, options.UnicodePayloadPrefix, warnings, symbologyName)
            Case Else
                If allAllowed Then Return value
                Return ToUtf8Base64Payload(value, options.UnicodePayloadPrefix, warnings, symbologyName)
        End Select
    End Function

    Public Shared Function ToUtf8Base64Payload(value As String, prefix As String, warnings As IList(Of String), symbologyName As String) As String
        Dim bytes As Byte() = Encoding.UTF8.GetBytes(If(value, String.Empty))
        ' Only Nothing selects the default prefix; an empty prefix is kept and gives a bare Base64
        ' string. For "é" (UTF-8 C3 A9), the result with the default prefix is "UTF8B64:w6k=".
        Dim payload As String = If(prefix, "UTF8B64:") & Convert.ToBase64String(bytes)
        If warnings IsNot Nothing Then
            warnings.Add($"{symbologyName} has a limited native character set. Unicode text was encoded as UTF-8 Base64 payload. Scan result must be decoded by the receiving application.")
        End If
        Return payload
    End Function

    Public Shared Function ToUtf8HexPayload(value As String, prefix As String, warnings As IList(Of String), symbologyName As String) As String
        Dim bytes As Byte() = Encoding.UTF8.GetBytes(If(value, String.Empty))
        ' Writes two uppercase hex digits per byte, so "é" gives "UTF8HEX-C3A9".
        Dim sb As New StringBuilder(If(prefix, "UTF8HEX-"))
        For Each b As Byte In bytes
            sb.Append(b.ToString("X2", CultureInfo.InvariantCulture))
        Next

        If warnings IsNot Nothing Then
            warnings.Add($"{symbologyName} has a limited native character set. Unicode text was encoded as UTF-8 HEX payload. Scan result must be decoded by the receiving application.")
        End If

        Return sb.ToString()
    End Function

    Public Shared Function ToUtf8DecimalBytePayload(value As String, prefix As String, warnings As IList(Of String), symbologyName As String) As String
        Dim bytes As Byte() = Encoding.UTF8.GetBytes(If(value, String.Empty))
        ' Writes each byte as exactly three zero-padded digits, so "é" gives "999195169" with the
        ' default prefix. The byte count is always the digit count after the prefix divided by 3.
        Dim sb As New StringBuilder(If(prefix, "999"))
        For Each b As Byte In bytes
            sb.Append(CInt(b).ToString("000", CultureInfo.InvariantCulture))
        Next

        If warnings IsNot Nothing Then
            warnings.Add($"{symbologyName} has a limited native character set. Unicode text was encoded as UTF-8 decimal-byte payload. Scan result must be decoded by the receiving application.")
        End If

        Return sb.ToString()
    End Function

    Public Shared Function DecodeUnicodePayload(scannedText As String, Optional base64Prefix As String = "UTF8B64:", Optional hexPrefix As String = "UTF8HEX-", Optional decimalPrefix As String = "999") As String
        If scannedText Is Nothing Then Return String.Empty

        If base64Prefix Is Nothing Then base64Prefix = "UTF8B64:"
        If hexPrefix Is Nothing Then hexPrefix = "UTF8HEX-"
        If decimalPrefix Is Nothing Then decimalPrefix = "999"

        Dim normalized As String = scannedText

        ' Drops one A-D character from each end, which removes Codabar start/stop characters. This
        ' runs on any text that has A-D at both ends: "ABBA", for example, becomes "BB" before
        ' prefix matching.
        If normalized.Length >= 2 Then
            Dim first As Char = normalized(0)
            Dim last As Char = normalized(normalized.Length - 1)
            If (first = "A"c OrElse first = "B"c OrElse first = "C"c OrElse first = "D"c) AndAlso
               (last = "A"c OrElse last = "B"c OrElse last = "C"c OrElse last = "D"c) Then
                normalized = normalized.Substring(1, normalized.Length - 2)
            End If
        End If

        ' Prefixes are tried in the order Base64, hex, decimal, using ordinal comparison.
        ' Convert.FromBase64String throws FormatException on malformed data.
        If normalized.StartsWith(base64Prefix, StringComparison.Ordinal) Then
            Dim b64 As String = normalized.Substring(base64Prefix.Length)
            Dim bytes As Byte() = Convert.FromBase64String(b64)
            Return Encoding.UTF8.GetString(bytes)
        End If

        If normalized.StartsWith(hexPrefix, StringComparison.Ordinal) Then
            Dim hex As String = normalized.Substring(hexPrefix.Length)
            If hex.Length Mod 2 <> 0 Then Throw New FormatException("Invalid UTF-8 HEX payload length.")

            Dim bytes(hex.Length \ 2 - 1) As Byte
            For i As Integer = 0 To bytes.Length - 1
                bytes(i) = Byte.Parse(hex.Substring(i * 2, 2), NumberStyles.HexNumber, CultureInfo.InvariantCulture)
            Next
            Return Encoding.UTF8.GetString(bytes)
        End If

        If normalized.StartsWith(decimalPrefix, StringComparison.Ordinal) Then
            Dim decimalText As String = normalized.Substring(decimalPrefix.Length)

            ' A single leftover character is dropped, while a leftover of two throws. A group
            ' above 255 makes Byte.Parse throw OverflowException.
            If decimalText.Length Mod 3 = 1 Then
                decimalText = decimalText.Substring(0, decimalText.Length - 1)
            End If

            If decimalText.Length Mod 3 <> 0 Then Throw New FormatException("Invalid UTF-8 decimal-byte payload length.")

            Dim bytes(decimalText.Length \ 3 - 1) As Byte
            For i As Integer = 0 To bytes.Length - 1
                bytes(i) = Byte.Parse(decimalText.Substring(i * 3, 3), CultureInfo.InvariantCulture)
            Next
            Return Encoding.UTF8.GetString(bytes)
        End If

        ' No prefix matched, so the original scanned text is returned, including any A-D ends
        ' stripped above.
        Return scannedText
    End Function

    ''' <summary>
    ''' Overrides only the Base64 prefix. The hex and decimal prefixes keep their defaults, so hex
    ''' and decimal payloads with those prefixes still decode.
    ''' </summary>
    Public Shared Function DecodeUtf8Base64Payload(scannedText As String, Optional prefix As String = "UTF8B64:") As String
        Return DecodeUnicodePayload(scannedText, prefix)
    End Function
End Class
