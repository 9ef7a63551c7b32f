' Computes a table-driven reflected CRC-32. The 256-entry table is built once when the type
' initialises, and Compute starts from all ones, folds each byte in through the table and inverts
' the result.
Option Strict On
Option Explicit On

Friend NotInheritable Class Crc32
    Private Shared ReadOnly Table As UInteger() = BuildTable()

    Private Sub New()
    End Sub

    Private Shared Function BuildTable() As UInteger()
        Dim t(255) As UInteger
        For i As UInteger = 0 To 255UI
            Dim c = i
            For j = 0 To 7
                If (c And 1UI) <> 0UI Then
                    c = &HEDB88320UI Xor (c >> 1)
                Else
                    c = c >> 1
                End If
            Next
            t(CInt(i)) = c
        Next

        Return t
    End Function

    ''' <summary>
    ''' An empty array returns 0; bytes must not be Nothing, because For Each would throw.
    ''' </summary>
    Public Shared Function Compute(bytes As Byte()) As UInteger
        Dim crc = &HFFFFFFFFUI
        For Each b In bytes
            crc = Table(CInt((crc Xor b) And &HFFUI)) Xor (crc >> 8)
        Next

        Return crc Xor &HFFFFFFFFUI
    End Function

End Class
