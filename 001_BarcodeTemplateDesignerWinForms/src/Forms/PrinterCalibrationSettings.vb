' Plain mutable settings holder whose defaults are no offset, 100 percent scale, darkness 15,
' speed 4 and "Gap" media mode.
Namespace Forms
Public Class PrinterCalibrationSettings
    Public Property XOffsetMm As Decimal = 0D
    Public Property YOffsetMm As Decimal = 0D
    Public Property ScalePercent As Decimal = 100D
    Public Property Darkness As Integer = 15
    Public Property Speed As Integer = 4
    Public Property MediaMode As String = "Gap"
End Class
End Namespace
