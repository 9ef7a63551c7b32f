Imports System.Drawing
Imports System.IO
Imports BarcodeGenerator
Imports BarcodeTemplate.Core.Data
Imports BarcodeTemplate.Core.Models
Imports BarcodeTemplate.Core.Printing
Imports BarcodeTemplate.Core.Rendering
Imports Xunit

''' <summary>
''' The profile store lives under the user's application data; under Mono that folder follows
''' XDG_CONFIG_HOME, which these tests point at a folder of their own.
''' </summary>
Public Class PrintingTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit creates a new instance for each test, so every test gets its own empty profile folder.
    ''' </summary>
    Private ReadOnly _folder As String = Path.Combine(Path.GetTempPath(), "printing-tests-" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' Read before the constructor changes the variable, so Dispose can restore it.
    ''' </summary>
    Private ReadOnly _oldConfigHome As String = Environment.GetEnvironmentVariable("XDG_CONFIG_HOME")

    Public Sub New()
        ' Set before any test body runs, so every profile the store saves or loads falls under
        ' _folder.
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", _folder)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The variable is restored first; the folder is then deleted with its contents, and only
        ' if a test created it.
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", _oldConfigHome)
        If Directory.Exists(_folder) Then Directory.Delete(_folder, True)
    End Sub

    ''' <summary>
    ''' 50 x 30 mm at 203 dpi: text at (2, 1), a Code 128 barcode at (3, 8) 44 x 12 mm, a box at
    ''' (1, 1) 48 x 28 mm, a 3-dot line at (2, 22) 46 mm long and Arabic text at (2, 24).
    ''' </summary>
    Private Shared Function LabelTemplate() As LabelTemplate
        ' The 50 x 30 mm page at 203 dpi is 400 x 240 dots, the size the EPL test expects in q400
        ' and Q240.
        Dim template As New LabelTemplate() With {.TemplateCode = "T", .Page = New LabelPage() With {.WidthMm = 50D, .HeightMm = 30D, .Dpi = 203}}
        template.Elements.Add(New TextElement() With {.TextExpression = "{ProductName}", .Xmm = 2D, .Ymm = 1D, .WidthMm = 46D, .HeightMm = 6D, .FontSizePt = 10.0F, .TextAlign = ContentAlignment.TopLeft})
        template.Elements.Add(New BarcodeElement() With {.ValueExpression = "{Barcode}", .Symbology = BarcodeType.Code128, .Xmm = 3D, .Ymm = 8D, .WidthMm = 44D, .HeightMm = 12D, .ShowText = False})
        template.Elements.Add(New RectangleElement() With {.Xmm = 1D, .Ymm = 1D, .WidthMm = 48D, .HeightMm = 28D, .BorderThicknessDots = 2})
        template.Elements.Add(New LineElement() With {.Xmm = 2D, .Ymm = 22D, .WidthMm = 46D, .HeightMm = 0D, .ThicknessDots = 3})
        template.Elements.Add(New TextElement() With {.TextExpression = "{ProductNameAr}", .Xmm = 2D, .Ymm = 24D, .WidthMm = 46D, .HeightMm = 5D, .FontSizePt = 10.0F, .TextAlign = ContentAlignment.TopLeft})
        Return template
    End Function

    ''' <summary>
    ''' ProductName is plain ASCII and can be sent as printer text; ProductNameAr cannot, so both
    ''' export tests expect it as a graphic.
    ''' </summary>
    Private Shared ReadOnly Data As New LabelData() With {.Barcode = "ABC123", .ProductName = "Sample Product", .ProductNameAr = "منتج"}

    ''' <summary>
    ''' The default profile gets its printer and mode before configure runs and is saved after it,
    ''' so the exporter or raster service sees the configured values when it loads the profile by
    ''' printer name and mode.
    ''' </summary>
    Private Shared Function SaveProfile(printerName As String, mode As PrinterMode, Optional configure As Action(Of PrinterCalibrationProfile) = Nothing) As PrinterCalibrationProfile
        Dim profile As PrinterCalibrationProfile = PrinterCalibrationProfile.CreateDefault()
        profile.PrinterName = printerName
        profile.PrinterMode = mode
        If configure IsNot Nothing Then configure(profile)
        PrinterCalibrationProfileStore.SaveProfile(profile)
        Return profile
    End Function

    <Fact>
    Public Sub ZplExport_PlacesEachElementAtTheDotsOfTheHeadDpiOffsetsAndScale()
        ' 300 dpi head, content at half size (rendered at 150 dpi), moved 1 mm right and 0.5 mm up.
        SaveProfile("Zebra", PrinterMode.Zpl, Sub(p)
                                                  ' A 300 dpi head at ScalePercent 50 lays out content
                                                  ' at 150 dpi, while the page size and offsets use
                                                  ' the full 300 dpi.
                                                  p.HeadDpiX = 300 : p.HeadDpiY = 300
                                                  p.XOffsetMm = 1D : p.YOffsetMm = -0.5D : p.ScalePercent = 50D
                                                  p.Darkness = 20
                                              End Sub)
        ' The copy count 3 must come back as ^PQ3.
        Dim result = PrinterCommandExporter.Export(PrinterMode.Zpl, LabelTemplate(), Data, 3, "Zebra", New BitmapLabelRenderer())
        Assert.True(result.IsText)
        Assert.Equal(".zpl", result.FileExtension)
        ' The command is split on CRLF with empty entries dropped, so each ZPL command can be
        ' matched as a whole line.
        Dim lines = result.TextCommand.Split({vbCrLf}, StringSplitOptions.RemoveEmptyEntries)

        Assert.Equal("^XA", lines.First())
        Assert.Equal("^XZ", lines.Last())
        ' Page size uses the head dpi unscaled: 50 mm at 300 dpi is 590.6 dots, giving ^PW591, and
        ' 30 mm is 354.3, giving ^LL354.
        Assert.Contains("^PW591", lines)
        Assert.Contains("^LL354", lines)
        Assert.Contains("~SD20", lines)
        Assert.Contains("^PQ3", lines)
        ' Offset 12 dots + 2 mm at 150 dpi; 10 pt at 300 dpi and half size is 21 dots.
        Assert.Contains("^FO24,0^A0N,21,0^FB271,1,0,L,0^FH^FDSample Product^FS", lines)
        ' Barcode y: 8 mm at 150 dpi is 47 dots, less the 6-dot upward offset (0.5 mm at 300 dpi),
        ' giving 41. Its height runs from 47 to 118 (20 mm), giving 71.
        Assert.Contains(lines, Function(l) l.StartsWith("^FO") AndAlso l.Contains(",41^BY") AndAlso l.EndsWith("^BCN,71,N,N,N,A^FH^FDABC123^FS"))
        ' The numbers agree with rounding each edge separately: left 1 mm is 6 dots plus the
        ' 12-dot offset, giving 18; width 289 - 6 = 283; height 171 - 6 = 165. The 2-dot border
        ' thickness is not scaled.
        Assert.Contains("^FO18,0^GB283,165,2,B,0^FS", lines)
        ' y is 22 mm at 150 dpi, 130 dots, less 6, giving 124. The width 271 is 283 - 12 from the
        ' rounded edges, not 271.65 rounded. The 3-dot thickness is kept as is.
        Assert.Contains("^FO24,124^GB271,3,3^FS", lines)
        ' Arabic cannot be printer text: it goes as a graphic at the element's place.
        Assert.Contains(lines, Function(l) l.StartsWith("^FO24,136^GFA,"))
    End Sub

    <Fact>
    Public Sub EplExport_PlacesEachElementAtTheTemplateDotsAndOffsets()
        ' Head DPI Auto: the template's 203 dpi; 1 mm left, 2 mm down.
        SaveProfile("Eltron", PrinterMode.Epl, Sub(p)
                                                   p.XOffsetMm = -1D : p.YOffsetMm = 2D
                                                   p.MediaMode = "Black mark"
                                               End Sub)
        ' Head DPI is left at Auto, so positions use the template's 203 dpi, where 1 mm is about 8
        ' dots and 2 mm 16.
        Dim result = PrinterCommandExporter.Export(PrinterMode.Epl, LabelTemplate(), Data, 2, "Eltron", New BitmapLabelRenderer())
        ' EPL comes back as bytes, so the test reads them as ASCII before splitting into lines.
        Assert.False(result.IsText)
        Assert.Equal(".epl", result.FileExtension)
        Dim lines = System.Text.Encoding.ASCII.GetString(result.BytesCommand).Split({vbCrLf}, StringSplitOptions.RemoveEmptyEntries)

        ' The header gives the 400-dot width and 240-dot length; the "Black mark" media mode
        ' appears as the B field of the Q line.
        Assert.Equal({"N", "q400", "Q240,B24,0"}, lines.Take(3).ToArray())
        Assert.Contains("P2", lines)
        ' Text x: 2 mm is 16 dots less the 8-dot left offset, giving 8. Text y: 1 mm is 8 dots
        ' plus the 16-dot downward offset, giving 24.
        Assert.Contains(lines, Function(l) l.StartsWith("A8,24,0,"))
        ' The barcode height 96 is 12 mm at 203 dpi; N matches ShowText False, and the value is
        ' sent quoted.
        Assert.Contains(lines, Function(l) l.StartsWith("B") AndAlso l.Contains(",80,0,1,") AndAlso l.EndsWith(",96,N,""ABC123"""))
        ' Box corners: x from 8 - 8 = 0 to 392 - 8 = 384 and y from 8 + 16 = 24 to 232 + 16 = 248,
        ' with a 2-dot border.
        Assert.Contains("X0,24,2,384,248", lines)
        ' The line starts at x 8 and y 176 + 16 = 192, is 384 - 16 = 368 dots long and 3 dots
        ' thick.
        Assert.Contains("LO8,192,368,3", lines)
        ' The Arabic text goes as a GW graphic at y 192 + 16 = 208, its element's place.
        Assert.Contains(lines, Function(l) l.StartsWith("GW8,208,"))
    End Sub

    <Fact>
    Public Sub ProfileStore_LoadsWhatWasSavedForThePrinterAndModeAndDefaultsForAnotherPrinter()
        ' Every stored field is set away from its default, so a field the store fails to keep
        ' shows in the comparison below.
        SaveProfile("Shelf printer", PrinterMode.Thermal, Sub(p)
                                                              p.ProfileName = "Shelf" : p.XOffsetMm = 1.5D : p.YOffsetMm = -0.25D : p.ScalePercent = 98.5D
                                                              p.HeadDpiX = 300 : p.MonochromeThreshold = 120 : p.DitherMode = MonochromeDitherMode.FloydSteinberg
                                                              p.Darkness = 22 : p.Speed = 3 : p.MediaMode = "Continuous"
                                                              p.WindowsBitmapLayoutMode = WindowsBitmapLayoutMode.VirtualPrinterCentered
                                                          End Sub)

        Dim loaded = PrinterCalibrationProfileStore.LoadForPrinterSafe("Shelf printer", PrinterMode.Thermal)
        ' Values are compared as strings, with decimals in invariant culture. HeadDpiY reads 0
        ' because only HeadDpiX was set.
        Assert.Equal({"Shelf", "Shelf printer", "Thermal", "1.5", "-0.25", "98.5", "300", "0", "120", "FloydSteinberg", "22", "3", "Continuous", "VirtualPrinterCentered"},
                     {loaded.ProfileName, loaded.PrinterName, loaded.PrinterMode.ToString(), loaded.XOffsetMm.ToString(Globalization.CultureInfo.InvariantCulture),
                      loaded.YOffsetMm.ToString(Globalization.CultureInfo.InvariantCulture), loaded.ScalePercent.ToString(Globalization.CultureInfo.InvariantCulture),
                      loaded.HeadDpiX.ToString(), loaded.HeadDpiY.ToString(), loaded.MonochromeThreshold.ToString(), loaded.DitherMode.ToString(),
                      loaded.Darkness.ToString(), loaded.Speed.ToString(), loaded.MediaMode, loaded.WindowsBitmapLayoutMode.ToString()})
        Assert.True(PrinterCalibrationProfileStore.HasExactProfileForPrinter("Shelf printer", PrinterMode.Thermal))

        ' Another mode of the same printer borrows the profile, but is not an exact one.
        Dim borrowed = PrinterCalibrationProfileStore.LoadForPrinterSafe("Shelf printer", PrinterMode.Zpl)
        ' The borrowed profile takes the requested mode but keeps the saved offsets.
        Assert.Equal(PrinterMode.Zpl, borrowed.PrinterMode)
        Assert.Equal(1.5D, borrowed.XOffsetMm)
        ' HasProfileForPrinter accepts the borrowed profile; HasExactProfileForPrinter needs the
        ' same printer and mode.
        Assert.True(PrinterCalibrationProfileStore.HasProfileForPrinter("Shelf printer", PrinterMode.Zpl))
        Assert.False(PrinterCalibrationProfileStore.HasExactProfileForPrinter("Shelf printer", PrinterMode.Zpl))

        ' An unknown printer gets a default profile carrying its name: no offsets, 100 percent
        ' scale, threshold 160 and AutoVirtualCompatible layout.
        Dim other = PrinterCalibrationProfileStore.LoadForPrinterSafe("Other printer", PrinterMode.Thermal)
        Assert.False(PrinterCalibrationProfileStore.HasProfileForPrinter("Other printer", PrinterMode.Thermal))
        Assert.Equal("Other printer", other.PrinterName)
        Assert.Equal({0D, 0D, 100D}, {other.XOffsetMm, other.YOffsetMm, other.ScalePercent})
        Assert.Equal(160, other.MonochromeThreshold)
        Assert.Equal(WindowsBitmapLayoutMode.AutoVirtualCompatible, other.WindowsBitmapLayoutMode)
    End Sub

    <Fact>
    Public Sub EffectiveDpi_UsesTheHeadDpiPerAxisAndTheResolverKeepsAutoForCommandModes()
        ' A head DPI of 0 means Auto, so each axis falls back to the template dpi passed in.
        Dim profile As New PrinterCalibrationProfile() With {.HeadDpiX = 300, .HeadDpiY = 0}
        Assert.Equal(300, profile.EffectiveDpiX(203))
        Assert.Equal(203, profile.EffectiveDpiY(203))

        ' Every value is out of range or blank. The asserts show Normalize's results: -5 becomes
        ' 0, 5000 becomes 2400, 10 percent becomes 50, 300 becomes 255, speed 0 becomes 1, and the
        ' blank name and media mode become "Default" and "Gap label".
        profile = New PrinterCalibrationProfile() With {.ProfileName = " ", .HeadDpiX = -5, .HeadDpiY = 5000, .ScalePercent = 10D, .MonochromeThreshold = 300, .Speed = 0, .MediaMode = ""}
        profile.Normalize()
        Assert.Equal({0, 2400, 255, 1}, {profile.HeadDpiX, profile.HeadDpiY, profile.MonochromeThreshold, profile.Speed})
        Assert.Equal(50D, profile.ScalePercent)
        Assert.Equal({"Default", "Gap label"}, {profile.ProfileName, profile.MediaMode})

        ' Command modes and printers without a driver keep Auto: the template's DPI.
        Dim stored As New PrinterCalibrationProfile() With {.XOffsetMm = 2D}
        ' Zpl is a command mode, so Auto stays and the template's 300 dpi is used on both axes.
        Dim zpl = PrinterResolutionResolver.CreateEffectiveProfile(stored, "Zebra", PrinterMode.Zpl)
        Assert.Equal({300, 300}, {zpl.EffectiveDpiX(300), zpl.EffectiveDpiY(300)})
        Assert.Equal({"Zebra", "Zpl", "2"}, {zpl.PrinterName, zpl.PrinterMode.ToString(), zpl.XOffsetMm.ToString()})
        ' The effective profile is a new object; the stored one keeps its empty printer name.
        Assert.NotSame(stored, zpl)
        Assert.Equal("", stored.PrinterName)
        ' A Guid in the name ensures no installed printer matches, so Thermal mode also falls back
        ' to the template dpi.
        Dim missing = PrinterResolutionResolver.CreateEffectiveProfile(stored, "No such printer " & Guid.NewGuid().ToString("N"), PrinterMode.Thermal)
        Assert.Equal(203, missing.EffectiveDpiX(203))
        ' A head DPI that is set wins over the driver.
        Dim fixedDpi = PrinterResolutionResolver.CreateEffectiveProfile(New PrinterCalibrationProfile() With {.HeadDpiX = 600, .HeadDpiY = 600}, "Any printer", PrinterMode.Thermal)
        Assert.Equal(600, fixedDpi.EffectiveDpiY(203))
    End Sub

    <Fact>
    Public Sub MonochromeRaster_FollowsTheProfileThresholdAndDitherMode()
        ' A 10 x 5 mm label filled with grey level 128.
        Dim template As New LabelTemplate() With {.Page = New LabelPage() With {.WidthMm = 10D, .HeightMm = 5D, .Dpi = 203}}
        ' One borderless fill of grey 128 covers the whole label, so every dot starts at the same
        ' level.
        template.Elements.Add(New RectangleElement() With {.Xmm = 0D, .Ymm = 0D, .WidthMm = 10D, .HeightMm = 5D, .BorderThicknessDots = 0, .FillColor = "#808080"})
        Dim service As New ProductionPrintRasterService(New BitmapLabelRenderer())

        ' Each call saves the "Raster" profile again before rendering, so the service picks up the
        ' new threshold and dither mode. It returns the share of black dots among the 80 x 40.
        Dim blackShare = Function(threshold As Integer, dither As MonochromeDitherMode) As Double
                             SaveProfile("Raster", PrinterMode.Monochrome, Sub(p)
                                                                               p.MonochromeThreshold = threshold
                                                                               p.DitherMode = dither
                                                                           End Sub)
                             Using bitmap = service.RenderMonochromeBitmap(template, New LabelData(), "Raster", PrinterMode.Monochrome)
                                 Assert.Equal(Imaging.PixelFormat.Format1bppIndexed, bitmap.PixelFormat)
                                 ' 10 x 5 mm at 203 dpi is 79.9 x 39.9 dots, which gives 80 x 40.
                                 Assert.Equal(New Size(80, 40), bitmap.Size)
                                 Dim black = 0
                                 For y = 0 To bitmap.Height - 1
                                     For x = 0 To bitmap.Width - 1
                                         ' In a 1 bpp bitmap each dot is black or white, so
                                         ' brightness below 0.5 simply picks the black ones.
                                         If bitmap.GetPixel(x, y).GetBrightness() < 0.5F Then black += 1
                                     Next
                                 Next
                                 Return black / (bitmap.Width * bitmap.Height)
                             End Using
                         End Function

        ' Grey 128 is below threshold 160, so every dot turns black; below, it is above threshold
        ' 100, so none do.
        Assert.Equal(1.0, blackShare(160, MonochromeDitherMode.Threshold))
        Assert.Equal(0.0, blackShare(100, MonochromeDitherMode.Threshold))
        ' Floyd-Steinberg spreads the error, so a mid-grey field comes out about half black.
        Dim dithered = blackShare(160, MonochromeDitherMode.FloydSteinberg)
        Assert.InRange(dithered, 0.4, 0.6)
    End Sub
End Class
