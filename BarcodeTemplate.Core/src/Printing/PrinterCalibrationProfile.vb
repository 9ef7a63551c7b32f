Imports BarcodeTemplate.Core.Models

Namespace Printing
''' <summary>
''' The calibration of one printer in one printer mode: where the label lands (signed offsets,
''' scale from the top-left corner), the head resolution it is rasterised at, how it is reduced to
''' black and white, the page layout of Windows bitmap jobs, and the darkness, speed and media
''' that command modes send to the printer.
''' </summary>
Public Class PrinterCalibrationProfile
    Private Const DefaultProfileName As String = "Default"
    Private Const DefaultMediaMode As String = "Gap label"

    Public Property ProfileName As String = DefaultProfileName
    Public Property PrinterName As String = ""
    Public Property PrinterMode As PrinterMode = PrinterMode.Thermal

    ''' <summary>
    ''' Millimetres; positive moves the label right (X) or down (Y).
    ''' </summary>
    Public Property XOffsetMm As Decimal
    Public Property YOffsetMm As Decimal

    ''' <summary>
    ''' 100 prints at full size.
    ''' </summary>
    Public Property ScalePercent As Decimal = 100D

    ''' <summary>
    ''' 0 is Auto: the driver's resolution for Windows bitmap jobs, the template's DPI for commands.
    ''' </summary>
    Public Property HeadDpiX As Integer
    Public Property HeadDpiY As Integer

    ''' <summary>
    ''' Grey level 0-255 below which a dot is black.
    ''' </summary>
    Public Property MonochromeThreshold As Integer = 160
    Public Property DitherMode As MonochromeDitherMode = MonochromeDitherMode.Threshold

    ''' <summary>
    ''' 0-30, as ZPL's darkness.
    ''' </summary>
    Public Property Darkness As Integer = 10

    ''' <summary>
    ''' Print speed in inches per second, 1-14.
    ''' </summary>
    Public Property Speed As Integer = 4

    ''' <summary>
    ''' "Gap label", "Black mark" or "Continuous", as the calibration dialog lists them.
    ''' </summary>
    Public Property MediaMode As String = DefaultMediaMode
    Public Property WindowsBitmapLayoutMode As WindowsBitmapLayoutMode = WindowsBitmapLayoutMode.AutoVirtualCompatible

    Public Shared Function CreateDefault() As PrinterCalibrationProfile
        Return New PrinterCalibrationProfile()
    End Function

    ''' <summary>
    ''' Brings every value into the calibration dialog's ranges; blank names and unknown enum
    ''' values get the defaults.
    ''' </summary>
    Public Sub Normalize()
        ProfileName = If(String.IsNullOrWhiteSpace(ProfileName), DefaultProfileName, ProfileName.Trim())
        PrinterName = If(PrinterName, "").Trim()
        If Not [Enum].IsDefined(GetType(PrinterMode), PrinterMode) Then PrinterMode = PrinterMode.Thermal
        XOffsetMm = Clamp(XOffsetMm, -100D, 100D)
        YOffsetMm = Clamp(YOffsetMm, -100D, 100D)
        ScalePercent = Clamp(ScalePercent, 50D, 150D)
        HeadDpiX = CInt(Clamp(HeadDpiX, 0D, 2400D))
        HeadDpiY = CInt(Clamp(HeadDpiY, 0D, 2400D))
        MonochromeThreshold = CInt(Clamp(MonochromeThreshold, 0D, 255D))
        If Not [Enum].IsDefined(GetType(MonochromeDitherMode), DitherMode) Then DitherMode = MonochromeDitherMode.Threshold
        Darkness = CInt(Clamp(Darkness, 0D, 30D))
        Speed = CInt(Clamp(Speed, 1D, 14D))
        MediaMode = If(String.IsNullOrWhiteSpace(MediaMode), DefaultMediaMode, MediaMode.Trim())
        If Not [Enum].IsDefined(GetType(WindowsBitmapLayoutMode), WindowsBitmapLayoutMode) Then WindowsBitmapLayoutMode = WindowsBitmapLayoutMode.AutoVirtualCompatible
    End Sub

    ''' <summary>
    ''' The head's horizontal DPI, or the template's when it is Auto.
    ''' </summary>
    Public Function EffectiveDpiX(templateDpi As Integer) As Integer
        Return If(HeadDpiX > 0, HeadDpiX, Math.Max(1, templateDpi))
    End Function

    Public Function EffectiveDpiY(templateDpi As Integer) As Integer
        Return If(HeadDpiY > 0, HeadDpiY, Math.Max(1, templateDpi))
    End Function

    Friend Function Clone() As PrinterCalibrationProfile
        Return DirectCast(MemberwiseClone(), PrinterCalibrationProfile)
    End Function

    Private Shared Function Clamp(value As Decimal, low As Decimal, high As Decimal) As Decimal
        Return Math.Max(low, Math.Min(high, value))
    End Function
End Class
End Namespace
