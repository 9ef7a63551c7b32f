' Carries an encoder's output: a linear symbol fills LinearModules with one Boolean per module,
' and a two-dimensional one fills Matrix, along with its display text, encoded text and warnings.
Option Strict On
Option Explicit On

Friend Class BarcodeResult
    Public Property Kind As BarcodeContentKind
    Public Property Type As BarcodeType
    Public Property LinearModules As List(Of Boolean) = New List(Of Boolean)()
    Public Property Matrix As Boolean(,)
    Public Property HumanText As String = String.Empty
    Public Property EncodedText As String = String.Empty
    Public Property Warnings As List(Of String) = New List(Of String)()
    Public Property ModuleWidth As Integer = 1
    Public Property ModuleHeight As Integer = 1

    ''' <summary>
    ''' Matrix is indexed (row, column), so width is the second dimension, and both sizes read 0
    ''' while Matrix is Nothing.
    ''' </summary>
    Public ReadOnly Property MatrixWidth As Integer
        Get
            Return If(Matrix Is Nothing, 0, Matrix.GetLength(1))
        End Get
    End Property

    Public ReadOnly Property MatrixHeight As Integer
        Get
            Return If(Matrix Is Nothing, 0, Matrix.GetLength(0))
        End Get
    End Property

End Class
