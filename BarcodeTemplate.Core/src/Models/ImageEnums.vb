Namespace Models
''' <summary>
''' How an image is placed in its box. KeepAspectRatio False always stretches.
''' </summary>
Public Enum ImageFitMode
    ''' <summary>Whole image, as large as the box allows, centred.</summary>
    Fit = 0
    ''' <summary>Covers the whole box, centred; the overflow is cut off.</summary>
    Fill = 1
    ''' <summary>Fills the box exactly, whatever the aspect ratio.</summary>
    Stretch = 2
    ''' <summary>Natural size at the image's own resolution, centred and clipped.</summary>
    Center = 3
End Enum

''' <summary>
''' The colours an image keeps on the label.
''' </summary>
Public Enum ImagePrintMode
    Color = 0
    Grayscale = 1
    ''' <summary>Black and white dots only, made by MonochromeMode.</summary>
    Monochrome = 2
End Enum

''' <summary>
''' How a Monochrome image is reduced to black and white.
''' </summary>
Public Enum ImageMonochromeMode
    ''' <summary>Black where the grey level is below Threshold.</summary>
    Threshold = 0
    ''' <summary>Floyd-Steinberg error diffusion around Threshold.</summary>
    Dither = 1
End Enum

''' <summary>
''' Resampling used when the image is scaled to the label's dots.
''' </summary>
Public Enum ImageInterpolationQuality
    NearestNeighbor = 0
    Bilinear = 1
    HighQualityBicubic = 2
End Enum
End Namespace
