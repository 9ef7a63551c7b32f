' One parsed GS1 piece: AI-plus-data text, or an empty FNC1 separator marker.
Option Strict On
Option Explicit On

Friend Class Gs1Element
    Public Property Text As String
    Public Property IsFnc1 As Boolean

    Public Sub New(text As String, Optional isFnc1 As Boolean = False)
        Me.Text = If(text, String.Empty)
        Me.IsFnc1 = isFnc1
    End Sub
End Class
