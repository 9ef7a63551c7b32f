Namespace Printing
''' <summary>
''' How the production raster turns grey levels into black and white dots.
''' </summary>
Public Enum MonochromeDitherMode
    ''' <summary>Black where the grey level is below the profile's threshold: sharp barcodes and
    ''' logos.</summary>
    Threshold = 0
    ''' <summary>Floyd-Steinberg error diffusion around the threshold: grey tones of photos.</summary>
    FloydSteinberg = 1
End Enum
End Namespace
