' Computes and checks modulo-10 check digits for EAN/UPC, GTIN and MSI. Each input first goes
' through TextNormalizer.NormalizeDigits. The compute methods throw ArgumentException on empty or
' non-digit input, while IsValidEanUpc returns False instead.
Option Strict On
Option Explicit On

Public NotInheritable Class CheckDigits
    Private Sub New()
    End Sub

    Public Shared Function EanUpcMod10WithoutCheckDigit(digitsWithoutCheckDigit As String) As Integer
        Dim digits = TextNormalizer.NormalizeDigits(digitsWithoutCheckDigit)
        If String.IsNullOrEmpty(digits) Then Throw New ArgumentException("Digits are required.", NameOf(digitsWithoutCheckDigit))

        Dim sum = 0
        ' Weights run 3, 1, 3, … from the rightmost digit. Example: for "12345", 5*3 + 4 + 3*3 + 2
        ' + 1*3 = 33, so the check digit is 7.
        Dim weight = 3
        For i = digits.Length - 1 To 0 Step -1
            Dim current = AscW(digits(i)) - AscW("0"c)
            If current < 0 OrElse current > 9 Then Throw New ArgumentException("Only numeric digits are allowed.", NameOf(digitsWithoutCheckDigit))
            sum += current * weight
            weight = If(weight = 3, 1, 3)
        Next

        Dim mod10 = sum Mod 10
        ' The outer Mod turns a remainder of 0 into check digit 0 rather than 10.
        Return (10 - mod10) Mod 10
    End Function

    Public Shared Function IsValidEanUpc(digitsWithCheckDigit As String) As Boolean
        Dim digits = TextNormalizer.NormalizeDigits(digitsWithCheckDigit)
        ' A lone digit leaves nothing to compute from, so fewer than two digits is invalid.
        If String.IsNullOrEmpty(digits) OrElse digits.Length < 2 Then Return False
        ' Scanning here first makes bad characters yield False instead of the exception the
        ' compute method would throw.
        For Each c In digits
            If c < "0"c OrElse c > "9"c Then Return False
        Next

        ' Example: "123457" recomputes 7 from "12345" and matches its last digit.
        Dim expected = EanUpcMod10WithoutCheckDigit(digits.Substring(0, digits.Length - 1))
        Dim actual = AscW(digits(digits.Length - 1)) - AscW("0"c)
        Return expected = actual
    End Function

    Public Shared Function GtinCheckDigit(gtinWithoutCheckDigit As String) As Integer
        Return EanUpcMod10WithoutCheckDigit(gtinWithoutCheckDigit)
    End Function

    Public Shared Function MsiMod10WithoutCheckDigit(digitsWithoutCheckDigit As String) As Integer
        Dim digits = TextNormalizer.NormalizeDigits(digitsWithoutCheckDigit)
        If String.IsNullOrEmpty(digits) Then Throw New ArgumentException("Digits are required.", NameOf(digitsWithoutCheckDigit))

        Dim transformed = String.Empty
        ' The rightmost digit is doubled, then every second digit going left.
        Dim alternate = True
        For i = digits.Length - 1 To 0 Step -1
            Dim current = AscW(digits(i)) - AscW("0"c)
            If current < 0 OrElse current > 9 Then Throw New ArgumentException("Only numeric digits are allowed.", NameOf(digitsWithoutCheckDigit))
            If alternate Then
                Dim doubled = current * 2
                ' Prepending the decimal text means a doubled value of 10 or more contributes two
                ' digits, which the later sum adds separately. Example: "7" becomes "14", the sum
                ' is 5 and the check digit is 5.
                transformed = doubled.ToString(Globalization.CultureInfo.InvariantCulture) & transformed
            Else
                transformed = current.ToString(Globalization.CultureInfo.InvariantCulture) & transformed
            End If

            alternate = Not alternate
        Next

        ' Example: "1234" transforms to "1438", which sums to 16 and gives check digit 4.
        Dim sum = 0
        For Each c In transformed
            sum += AscW(c) - AscW("0"c)
        Next

        Dim mod10 = sum Mod 10
        Return (10 - mod10) Mod 10
    End Function

End Class
