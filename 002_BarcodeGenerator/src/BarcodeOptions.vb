' Holds the rendering and validation settings with their defaults. Normalize hands back a clamped
' copy, so later code can rely on positive sizes, a non-negative margin, non-blank colours and a
' non-empty payload prefix without changing the caller's instance.
Option Strict On
Option Explicit On

''' <summary>
''' Configuration used for barcode rendering and validation.
''' </summary>
Public Class BarcodeOptions
    Public Property Width As Integer = 360
    Public Property Height As Integer = 140
    Public Property Margin As Integer = 12
    Public Property ModuleSize As Integer = 3
    Public Property ForeColor As String = "#000000"
    Public Property BackColor As String = "#FFFFFF"
    Public Property TransparentBackground As Boolean = False
    Public Property ShowText As Boolean = True
    Public Property FontName As String = "Arial, Tahoma, sans-serif"
    Public Property FontSize As Integer = 14
    Public Property TextPosition As TextPosition = TextPosition.Bottom
    Public Property VisualStyle As BarcodeVisualStyle = BarcodeVisualStyle.Auto
    Public Property Rotation As RotationAngle = RotationAngle.Rotate0
    Public Property AutoCheckDigit As Boolean = True
    Public Property ValidateInput As Boolean = True
    Public Property ThrowOnError As Boolean = False
    Public Property UnicodeMode As UnicodeEncodingMode = UnicodeEncodingMode.Auto
    Public Property UnicodePayloadPrefix As String = "UTF8B64:"
    Public Property QrErrorCorrection As QrErrorCorrectionLevel = QrErrorCorrectionLevel.M
    Public Property QrUseEciUtf8 As Boolean = True
    Public Property Gs1Mode As Boolean = False
    Public Property PreferSvgTextDirectionRtl As Boolean = False
    ''' <summary>
    ''' BarcodeErrorHandler.Fail invokes this with each error it builds, before it decides whether
    ''' to throw.
    ''' </summary>
    Public Property OnError As Action(Of BarcodeError) = Nothing

    ''' <summary>
    ''' The copy is shallow, so OnError still refers to the same delegate as the original.
    ''' </summary>
    Public Function Clone() As BarcodeOptions
        Return CType(MemberwiseClone(), BarcodeOptions)
    End Function

    Friend Shared Function Normalize(options As BarcodeOptions) As BarcodeOptions
        ' Nothing becomes a fresh default set, and cloning first leaves the caller's object
        ' untouched.
        Dim o = If(options, New BarcodeOptions()).Clone()
        ' Example: Width 0 and Margin -5 come out as 1 and 0. Fields not listed here pass through
        ' unchanged.
        If o.Width < 1 Then o.Width = 1
        If o.Height < 1 Then o.Height = 1
        If o.Margin < 0 Then o.Margin = 0
        If o.ModuleSize < 1 Then o.ModuleSize = 1
        If String.IsNullOrWhiteSpace(o.ForeColor) Then o.ForeColor = "#000000"
        If String.IsNullOrWhiteSpace(o.BackColor) Then o.BackColor = "#FFFFFF"
        ' Unlike the colour checks, a whitespace-only prefix is kept; only Nothing or empty is
        ' replaced.
        If String.IsNullOrEmpty(o.UnicodePayloadPrefix) Then o.UnicodePayloadPrefix = "UTF8B64:"
        Return o
    End Function
End Class
