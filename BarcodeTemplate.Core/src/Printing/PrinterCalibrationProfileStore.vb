Imports System.IO
Imports BarcodeTemplate.Core.Models

Namespace Printing
''' <summary>
''' Calibration profiles as plain files, one per printer and mode, in
''' %APPDATA%\BarcodeTemplateSuite\printer-profiles\&lt;printer&gt;.&lt;mode&gt;.txt: beside the
''' designer's printer-calibration.txt and in its Key=Value format, numbers in the invariant
''' culture. A printer with no profile for a mode borrows its profile of another mode (the offsets
''' belong to the printer and its media), and a printer with none gets the defaults.
''' </summary>
Public NotInheritable Class PrinterCalibrationProfileStore
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Saves a normalized copy under the profile's printer and mode; a blank printer name is the
    ''' profile used when no printer is chosen.
    ''' </summary>
    Public Shared Sub SaveProfile(profile As PrinterCalibrationProfile)
        If profile Is Nothing Then Throw New ArgumentNullException(NameOf(profile))
        Dim p As PrinterCalibrationProfile = profile.Clone()
        p.Normalize()
        Dim inv As CultureInfo = CultureInfo.InvariantCulture
        Dim lines As String() = {
            "ProfileName=" & p.ProfileName,
            "PrinterName=" & p.PrinterName,
            "PrinterMode=" & p.PrinterMode.ToString(),
            "XOffsetMm=" & p.XOffsetMm.ToString(inv),
            "YOffsetMm=" & p.YOffsetMm.ToString(inv),
            "ScalePercent=" & p.ScalePercent.ToString(inv),
            "HeadDpiX=" & p.HeadDpiX.ToString(inv),
            "HeadDpiY=" & p.HeadDpiY.ToString(inv),
            "MonochromeThreshold=" & p.MonochromeThreshold.ToString(inv),
            "DitherMode=" & p.DitherMode.ToString(),
            "Darkness=" & p.Darkness.ToString(inv),
            "Speed=" & p.Speed.ToString(inv),
            "MediaMode=" & p.MediaMode,
            "WindowsBitmapLayoutMode=" & p.WindowsBitmapLayoutMode.ToString()}
        Dim filePath As String = ProfilePath(p.PrinterName, p.PrinterMode)
        Directory.CreateDirectory(Path.GetDirectoryName(filePath))
        File.WriteAllLines(filePath, lines)
    End Sub

    ''' <summary>
    ''' The stored profile (or the borrowed one, or the defaults) for this printer and mode, never
    ''' an error: an unreadable file counts as missing.
    ''' </summary>
    Public Shared Function LoadForPrinterSafe(printerName As String, mode As PrinterMode) As PrinterCalibrationProfile
        Dim profile As PrinterCalibrationProfile = FindProfile(printerName, mode)
        If profile Is Nothing Then profile = PrinterCalibrationProfile.CreateDefault()
        profile.PrinterName = If(printerName, "")
        profile.PrinterMode = mode
        profile.Normalize()
        Return profile
    End Function

    ''' <summary>
    ''' True when LoadForPrinterSafe finds a stored profile, for this mode or borrowed from another.
    ''' </summary>
    Public Shared Function HasProfileForPrinter(printerName As String, mode As PrinterMode) As Boolean
        Return FindProfile(printerName, mode) IsNot Nothing
    End Function

    ''' <summary>
    ''' True only when a profile was saved for exactly this printer and mode.
    ''' </summary>
    Public Shared Function HasExactProfileForPrinter(printerName As String, mode As PrinterMode) As Boolean
        Return ReadProfile(printerName, mode) IsNot Nothing
    End Function

    Private Shared Function FindProfile(printerName As String, mode As PrinterMode) As PrinterCalibrationProfile
        Dim profile As PrinterCalibrationProfile = ReadProfile(printerName, mode)
        If profile IsNot Nothing Then Return profile
        For Each other As PrinterMode In [Enum].GetValues(GetType(PrinterMode))
            If other = mode Then Continue For
            profile = ReadProfile(printerName, other)
            If profile IsNot Nothing Then Return profile
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Nothing when the file is missing or unreadable, or belongs to another printer whose name
    ''' gives the same file name. Unknown keys and unreadable values keep the defaults.
    ''' </summary>
    Private Shared Function ReadProfile(printerName As String, mode As PrinterMode) As PrinterCalibrationProfile
        Dim filePath As String = ProfilePath(printerName, mode)
        Dim lines As String()
        Try
            If Not File.Exists(filePath) Then Return Nothing
            lines = File.ReadAllLines(filePath)
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException
            Return Nothing
        End Try

        Dim p As PrinterCalibrationProfile = PrinterCalibrationProfile.CreateDefault()
        Dim inv As CultureInfo = CultureInfo.InvariantCulture
        Dim d As Decimal
        Dim i As Integer
        For Each line As String In lines
            Dim parts As String() = line.Split(New Char() {"="c}, 2)
            If parts.Length <> 2 Then Continue For
            Dim value As String = parts(1).Trim()
            Select Case parts(0).Trim().ToUpperInvariant()
                Case "PROFILENAME" : p.ProfileName = value
                Case "PRINTERNAME" : p.PrinterName = value
                Case "PRINTERMODE" : [Enum].TryParse(value, True, p.PrinterMode)
                Case "XOFFSETMM" : If Decimal.TryParse(value, NumberStyles.Any, inv, d) Then p.XOffsetMm = d
                Case "YOFFSETMM" : If Decimal.TryParse(value, NumberStyles.Any, inv, d) Then p.YOffsetMm = d
                Case "SCALEPERCENT" : If Decimal.TryParse(value, NumberStyles.Any, inv, d) Then p.ScalePercent = d
                Case "HEADDPIX" : If Integer.TryParse(value, NumberStyles.Any, inv, i) Then p.HeadDpiX = i
                Case "HEADDPIY" : If Integer.TryParse(value, NumberStyles.Any, inv, i) Then p.HeadDpiY = i
                Case "MONOCHROMETHRESHOLD" : If Integer.TryParse(value, NumberStyles.Any, inv, i) Then p.MonochromeThreshold = i
                Case "DITHERMODE" : [Enum].TryParse(value, True, p.DitherMode)
                Case "DARKNESS" : If Integer.TryParse(value, NumberStyles.Any, inv, i) Then p.Darkness = i
                Case "SPEED" : If Integer.TryParse(value, NumberStyles.Any, inv, i) Then p.Speed = i
                Case "MEDIAMODE" : p.MediaMode = value
                Case "WINDOWSBITMAPLAYOUTMODE" : [Enum].TryParse(value, True, p.WindowsBitmapLayoutMode)
            End Select
        Next
        If Not String.Equals(p.PrinterName, If(printerName, "").Trim(), StringComparison.OrdinalIgnoreCase) Then Return Nothing
        p.Normalize()
        Return p
    End Function

    ''' <summary>
    ''' "Zebra ZD420 (203 dpi)" in Thermal mode gives printer-profiles\Zebra ZD420 (203 dpi).Thermal.txt;
    ''' a blank name gives "_.Thermal.txt".
    ''' </summary>
    Private Shared Function ProfilePath(printerName As String, mode As PrinterMode) As String
        Dim name As String = If(printerName, "").Trim()
        If name.Length = 0 Then name = "_"
        For Each c As Char In Path.GetInvalidFileNameChars()
            name = name.Replace(c, "_"c)
        Next
        Dim folder As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "BarcodeTemplateSuite", "printer-profiles")
        Return Path.Combine(folder, name & "." & mode.ToString() & ".txt")
    End Function
End Class
End Namespace
