' Splits a bracketed GS1 string into Gs1Element pieces and checks each data field's length against
' a rule looked up by its AI. It inserts FNC1 marker elements after variable-length fields that
' have another group after them. Flatten joins the pieces back into one string, writing a chosen
' text for each marker.
Option Strict On
Option Explicit On

Imports System.Text

Friend NotInheritable Class Gs1Parser
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Length is the exact length for fixed fields and the maximum for variable ones.
    ''' </summary>
    Private Class AiSpec
        Public ReadOnly Property Length As Integer
        Public ReadOnly Property Variable As Boolean

        Public Sub New(length As Integer, variable As Boolean)
            Me.Length = length
            Me.Variable = variable
        End Sub
    End Class

    ''' <summary>
    ''' Whole AIs are matched here first; ResolveSpec falls back to four-digit prefix ranges for AIs
    ''' absent from the table.
    ''' </summary>
    Private Shared ReadOnly Specs As Dictionary(Of String, AiSpec) = New Dictionary(Of String, AiSpec) From {
        {"00", New AiSpec(18, False)},
        {"01", New AiSpec(14, False)},
        {"02", New AiSpec(14, False)},
        {"10", New AiSpec(20, True)},
        {"11", New AiSpec(6, False)},
        {"12", New AiSpec(6, False)},
        {"13", New AiSpec(6, False)},
        {"15", New AiSpec(6, False)},
        {"17", New AiSpec(6, False)},
        {"20", New AiSpec(2, False)},
        {"21", New AiSpec(20, True)},
        {"22", New AiSpec(20, True)},
        {"30", New AiSpec(8, True)},
        {"37", New AiSpec(8, True)},
        {"240", New AiSpec(30, True)},
        {"241", New AiSpec(30, True)},
        {"242", New AiSpec(6, True)},
        {"250", New AiSpec(30, True)},
        {"251", New AiSpec(30, True)},
        {"253", New AiSpec(30, True)},
        {"254", New AiSpec(20, True)},
        {"400", New AiSpec(30, True)},
        {"401", New AiSpec(30, True)},
        {"402", New AiSpec(17, False)},
        {"403", New AiSpec(30, True)},
        {"410", New AiSpec(13, False)},
        {"411", New AiSpec(13, False)},
        {"412", New AiSpec(13, False)},
        {"413", New AiSpec(13, False)},
        {"414", New AiSpec(13, False)},
        {"415", New AiSpec(13, False)},
        {"420", New AiSpec(20, True)},
        {"421", New AiSpec(15, True)},
        {"422", New AiSpec(3, False)},
        {"423", New AiSpec(15, True)},
        {"424", New AiSpec(3, False)},
        {"425", New AiSpec(15, True)},
        {"426", New AiSpec(3, False)}
    }

    Public Shared Function ParseBracketed(input As String) As List(Of Gs1Element)
        If String.IsNullOrWhiteSpace(input) Then Throw New ArgumentException("GS1 value is required.", NameOf(input))

        Dim result As List(Of Gs1Element) = New List(Of Gs1Element)()
        ' Input not starting with "(", such as "0112345678901231", comes back as one element with
        ' no length checks or separators.
        If Not input.StartsWith("(", StringComparison.Ordinal) Then
            result.Add(New Gs1Element(input, False))
            Return result
        End If

        Dim i = 0
        While i < input.Length
            If input(i) <> "("c Then Throw New ArgumentException($"Expected '(' at position {i} in GS1 bracketed value.")
            ' The AI runs to the first ")" and must be a non-empty run of digits, so "()" or
            ' "(1A)" throws.
            Dim close = input.IndexOf(")"c, i + 1)
            If close < 0 Then Throw New ArgumentException("Missing ')' in GS1 bracketed value.")

            Dim ai = input.Substring(i + 1, close - i - 1)
            If String.IsNullOrEmpty(ai) OrElse Not IsDigits(ai) Then Throw New ArgumentException($"Invalid GS1 AI '{ai}'.")

            Dim spec = ResolveSpec(ai)
            i = close + 1

            ' Data extends to the next "(" or the end, so data can never contain "(", while a ")"
            ' inside the data is kept as text.
            Dim nextOpen = input.IndexOf("("c, i)
            Dim dataEnd = If(nextOpen < 0, input.Length, nextOpen)
            Dim data = input.Substring(i, dataEnd - i)
            ' Only the length is checked, never the characters, and an AI with no spec gets no
            ' check at all. Example: "(01)123" throws because 01 needs exactly 14 characters,
            ' while an empty "(10)" passes.
            If spec IsNot Nothing Then
                If spec.Variable Then
                    If data.Length > spec.Length Then Throw New ArgumentException($"GS1 AI {ai} data is longer than {spec.Length} characters.")
                Else
                    If data.Length <> spec.Length Then Throw New ArgumentException($"GS1 AI {ai} must contain exactly {spec.Length} characters.")
                End If
            End If

            result.Add(New Gs1Element(ai & data, False))
            ' A separator follows variable-length or unknown-AI data only when another group comes after it.
            ' Example: "(01)12345678901231(10)AB(21)X" yields "0112345678901231", "10AB",
            ' FNC1, "21X".
            If (spec Is Nothing OrElse spec.Variable) AndAlso dataEnd < input.Length Then
                result.Add(New Gs1Element(String.Empty, True))
            End If

            i = dataEnd
        End While

        Return result
    End Function

    ''' <summary>
    ''' Example: "10AB", FNC1, "21X" flatten to "10AB&lt;FNC1&gt;21X" with the default marker.
    ''' </summary>
    Public Shared Function Flatten(elements As IEnumerable(Of Gs1Element), Optional fnc1Marker As String = "<FNC1>") As String
        Dim sb = New StringBuilder()
        For Each e In elements
            If e.IsFnc1 Then
                sb.Append(fnc1Marker)
            Else
                sb.Append(e.Text)
            End If
        Next

        Return sb.ToString()
    End Function

    ''' <summary>
    ''' An exact table match wins. Otherwise the first four digits are compared as strings, which
    ''' for equal-length digit text follows numeric order, so "3103" gets a fixed 6 and "7003" up to
    ''' 30. Unlisted AIs shorter than four digits yield Nothing.
    ''' </summary>
    Private Shared Function ResolveSpec(ai As String) As AiSpec
        If Specs.ContainsKey(ai) Then Return Specs(ai)
        If ai.Length >= 4 Then
            Dim p4 = ai.Substring(0, 4)
            If p4 >= "3100" AndAlso p4 <= "3699" Then Return New AiSpec(6, False)
            If p4 >= "3900" AndAlso p4 <= "3939" Then Return New AiSpec(15, True)
            If p4 >= "7000" AndAlso p4 <= "7039" Then Return New AiSpec(30, True)
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' An empty string passes here, so ParseBracketed checks for emptiness separately.
    ''' </summary>
    Private Shared Function IsDigits(s As String) As Boolean
        For Each ch In s
            If ch < "0"c OrElse ch > "9"c Then Return False
        Next

        Return True
    End Function
End Class
