Imports System.Drawing.Printing
Imports BarcodeTemplate.Core.Models

Namespace Printing
''' <summary>
''' Fills in what a stored profile leaves on Auto for the printer it is used with.
''' </summary>
Public NotInheritable Class PrinterResolutionResolver
    Private Shared ReadOnly Resolutions As New Dictionary(Of String, PrinterResolution)(StringComparer.OrdinalIgnoreCase)

    Private Sub New()
    End Sub

    ''' <summary>
    ''' A normalized copy for this printer and mode. For Windows bitmap modes a head DPI of 0 (Auto)
    ''' becomes the driver's resolution when it reports one in dots; command modes (ZPL, EPL) keep
    ''' Auto, which EffectiveDpiX/Y read as the template's DPI. The stored profile is not changed.
    ''' </summary>
    Public Shared Function CreateEffectiveProfile(profile As PrinterCalibrationProfile, printerName As String, mode As PrinterMode) As PrinterCalibrationProfile
        Dim effective As PrinterCalibrationProfile = If(profile, PrinterCalibrationProfile.CreateDefault()).Clone()
        effective.PrinterName = If(printerName, "")
        effective.PrinterMode = mode
        effective.Normalize()
        If IsCommandMode(mode) OrElse String.IsNullOrWhiteSpace(printerName) Then Return effective
        If effective.HeadDpiX > 0 AndAlso effective.HeadDpiY > 0 Then Return effective

        Dim resolution As PrinterResolution = DriverResolution(printerName)
        If resolution Is Nothing Then Return effective
        If effective.HeadDpiX <= 0 Then effective.HeadDpiX = resolution.X
        If effective.HeadDpiY <= 0 Then effective.HeadDpiY = If(resolution.Y > 0, resolution.Y, resolution.X)
        effective.Normalize()
        Return effective
    End Function

    ''' <summary>
    ''' The driver's default resolution in dots per inch, asked once per printer and kept for the
    ''' session, so every label of a session is rasterised alike; Nothing when the printer is not
    ''' installed or reports only a named quality (Draft, Low, Medium, High) instead of dots.
    ''' </summary>
    Private Shared Function DriverResolution(printerName As String) As PrinterResolution
        SyncLock Resolutions
            Dim resolution As PrinterResolution = Nothing
            If Resolutions.TryGetValue(printerName, resolution) Then Return resolution
            Try
                ' Mono fails on a printer name that is not installed, so the list is asked first.
                If PrinterSettings.InstalledPrinters.Cast(Of String)().Contains(printerName, StringComparer.OrdinalIgnoreCase) Then
                    Dim settings As New PrinterSettings() With {.PrinterName = printerName}
                    If settings.IsValid Then resolution = settings.DefaultPageSettings.PrinterResolution
                End If
            Catch ex As Exception When TypeOf ex Is InvalidPrinterException OrElse TypeOf ex Is System.ComponentModel.Win32Exception
                resolution = Nothing
            End Try
            If resolution IsNot Nothing AndAlso (resolution.Kind <> PrinterResolutionKind.Custom OrElse resolution.X <= 0) Then resolution = Nothing
            Resolutions(printerName) = resolution
            Return resolution
        End SyncLock
    End Function

    Friend Shared Function IsCommandMode(mode As PrinterMode) As Boolean
        Return mode = PrinterMode.Zpl OrElse mode = PrinterMode.Epl
    End Function
End Class
End Namespace
