''' <summary>
''' Names the two result shapes: a row of bars or a grid of cells.
''' </summary>
Public Enum BarcodeContentKind
    Linear1D
    Matrix2D
End Enum
