Imports BarcodeTemplate.Core.Data
Imports BarcodeTemplate.Core.Models

Namespace Rendering
''' <summary>
''' Draws a template filled with one label's data. The caller disposes the bitmap.
''' </summary>
Public Interface ILabelRenderer
    Function Render(template As LabelTemplate, data As LabelData) As Bitmap
End Interface
End Namespace
