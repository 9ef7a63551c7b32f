Imports System.ComponentModel

Namespace Models
''' <summary>
''' A picture, embedded as Base64 so a saved template is self-contained; ImageFilePath is read
''' only when there is no embedded copy.
''' </summary>
Public Class ImageElement
    Inherits LabelElement

    <Category("Image")>
    Public Property ImageFilePath As String = ""

    <Category("Image"), Browsable(False)>
    Public Property ImageBase64 As String = ""

    <Category("Image")>
    Public Property KeepAspectRatio As Boolean = True

    <Category("Image")>
    Public Property FitMode As ImageFitMode = ImageFitMode.Fit

    <Category("Image")>
    Public Property PrintMode As ImagePrintMode = ImagePrintMode.Color

    <Category("Image")>
    Public Property InterpolationQuality As ImageInterpolationQuality = ImageInterpolationQuality.HighQualityBicubic

    <Category("Image")>
    Public Property MonochromeMode As ImageMonochromeMode = ImageMonochromeMode.Threshold

    ''' <summary>
    ''' Grey level 0-255 below which a Monochrome dot is black.
    ''' </summary>
    <Category("Image")>
    Public Property Threshold As Integer = 128

    ''' <summary>
    ''' -100 to 100; 0 leaves the image as it is.
    ''' </summary>
    <Category("Image")>
    Public Property Brightness As Integer

    ''' <summary>
    ''' -100 to 100; 0 leaves the image as it is.
    ''' </summary>
    <Category("Image")>
    Public Property Contrast As Integer

    ''' <summary>
    ''' 1 leaves the image as it is; above 1 darkens the mid-tones.
    ''' </summary>
    <Category("Image")>
    Public Property Gamma As Decimal = 1D

    <Category("Image")>
    Public Property Invert As Boolean

    <Category("Image")>
    Public Property CropLeftPercent As Decimal

    <Category("Image")>
    Public Property CropTopPercent As Decimal

    <Category("Image")>
    Public Property CropRightPercent As Decimal

    <Category("Image")>
    Public Property CropBottomPercent As Decimal
End Class
End Namespace
