' A static facade that turns a value and a barcode type into SVG, PNG, BMP, PDF or a raw 1/0
' pattern, writes it to a file, or only checks that it can be encoded. Each operation first
' normalizes the options. It then encodes through the encoder that EncoderFactory returns for the
' type, and hands the encoded result to a format renderer. The output goes into a BarcodeResponse
' together with the encoder's warnings. Exceptions are turned into failed responses through
' BarcodeErrorHandler.Fail, with an error code from Classify and a message from SafeMessage. Save
' chooses the generator from the file extension and reuses that generator's response. The decode
' helpers only forward to TextNormalizer.
Imports System
Imports System.IO
Imports System.Text

Public NotInheritable Class BarcodeGenerator
    ''' <summary>
    ''' The private constructor blocks instantiation; every member is Shared.
    ''' </summary>
    Private Sub New()
    End Sub

    Public Shared Function GenerateSvg(ByVal value As String,
                                       ByVal barcodeType As BarcodeType,
                                       Optional ByVal options As BarcodeOptions = Nothing) As BarcodeResponse(Of String)
        ' Normalization runs outside the Try, so the catch block can always pass the resolved
        ' options to the error handler. An exception thrown by Normalize itself is not caught
        ' here.
        Dim resolvedOptions As BarcodeOptions = BarcodeOptions.Normalize(options)

        Try
            Dim encoded As BarcodeResult = Encode(value, barcodeType, resolvedOptions)
            Dim svg As String = SvgRenderer.Render(encoded, resolvedOptions)
            Return BarcodeResponse(Of String).Ok(svg, encoded.Warnings)
        Catch ex As Exception
            ' The catch covers both encoding and rendering, so a renderer failure is classified
            ' the same way as an encoder failure, with details such as "Type=Code128".
            Return BarcodeErrorHandler.Fail(Of String)(resolvedOptions, Classify(ex, barcodeType), SafeMessage(ex), ex, "Type=" & barcodeType.ToString(), BarcodeErrorSeverity.Fatal)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same encode, render and wrap sequence as GenerateSvg, but returns the PNG
    ''' renderer's bytes.
    ''' </summary>
    Public Shared Function GeneratePngBytes(ByVal value As String,
                                            ByVal barcodeType As BarcodeType,
                                            Optional ByVal options As BarcodeOptions = Nothing) As BarcodeResponse(Of Byte())
        Dim resolvedOptions As BarcodeOptions = BarcodeOptions.Normalize(options)

        Try
            Dim encoded As BarcodeResult = Encode(value, barcodeType, resolvedOptions)
            Dim png As Byte() = PngRenderer.Render(encoded, resolvedOptions)
            Return BarcodeResponse(Of Byte()).Ok(png, encoded.Warnings)
        Catch ex As Exception
            Return BarcodeErrorHandler.Fail(Of Byte())(resolvedOptions, Classify(ex, barcodeType), SafeMessage(ex), ex, "Type=" & barcodeType.ToString(), BarcodeErrorSeverity.Fatal)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same sequence with the BMP renderer.
    ''' </summary>
    Public Shared Function GenerateBmpBytes(ByVal value As String,
                                            ByVal barcodeType As BarcodeType,
                                            Optional ByVal options As BarcodeOptions = Nothing) As BarcodeResponse(Of Byte())
        Dim resolvedOptions As BarcodeOptions = BarcodeOptions.Normalize(options)

        Try
            Dim encoded As BarcodeResult = Encode(value, barcodeType, resolvedOptions)
            Dim bmp As Byte() = BmpRenderer.Render(encoded, resolvedOptions)
            Return BarcodeResponse(Of Byte()).Ok(bmp, encoded.Warnings)
        Catch ex As Exception
            Return BarcodeErrorHandler.Fail(Of Byte())(resolvedOptions, Classify(ex, barcodeType), SafeMessage(ex), ex, "Type=" & barcodeType.ToString(), BarcodeErrorSeverity.Fatal)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same sequence with the PDF renderer.
    ''' </summary>
    Public Shared Function GeneratePdfBytes(ByVal value As String,
                                            ByVal barcodeType As BarcodeType,
                                            Optional ByVal options As BarcodeOptions = Nothing) As BarcodeResponse(Of Byte())
        Dim resolvedOptions As BarcodeOptions = BarcodeOptions.Normalize(options)

        Try
            Dim encoded As BarcodeResult = Encode(value, barcodeType, resolvedOptions)
            Dim pdf As Byte() = PdfRenderer.Render(encoded, resolvedOptions)
            Return BarcodeResponse(Of Byte()).Ok(pdf, encoded.Warnings)
        Catch ex As Exception
            Return BarcodeErrorHandler.Fail(Of Byte())(resolvedOptions, Classify(ex, barcodeType), SafeMessage(ex), ex, "Type=" & barcodeType.ToString(), BarcodeErrorSeverity.Fatal)
        End Try
    End Function

    ''' <summary>
    ''' Renders the encoding as text, with "1" for a set module and "0" for an unset one. A linear
    ''' code with modules True, False, True gives "101". A 2x3 matrix gives two lines such as "101"
    ''' and "010", separated by Environment.NewLine.
    ''' </summary>
    Public Shared Function GenerateRawPattern(ByVal value As String,
                                              ByVal barcodeType As BarcodeType,
                                              Optional ByVal options As BarcodeOptions = Nothing) As BarcodeResponse(Of String)
        Dim resolvedOptions As BarcodeOptions = BarcodeOptions.Normalize(options)

        Try
            Dim encoded As BarcodeResult = Encode(value, barcodeType, resolvedOptions)
            Dim pattern As String

            ' Any non-linear kind is read from Matrix, where dimension 0 is rows and dimension 1
            ' is columns.
            If encoded.Kind = BarcodeContentKind.Linear1D Then
                ' The capacity is preset to the module count, because each module adds exactly one
                ' character.
                Dim sb As New StringBuilder(encoded.LinearModules.Count)
                For Each bar As Boolean In encoded.LinearModules
                    sb.Append(If(bar, "1"c, "0"c))
                Next
                pattern = sb.ToString()
            Else
                Dim sb As New StringBuilder()
                For rowIndex As Integer = 0 To encoded.Matrix.GetLength(0) - 1
                    For columnIndex As Integer = 0 To encoded.Matrix.GetLength(1) - 1
                        sb.Append(If(encoded.Matrix(rowIndex, columnIndex), "1"c, "0"c))
                    Next
                    ' The newline goes only between rows, so the pattern has no trailing line
                    ' break.
                    If rowIndex < encoded.Matrix.GetLength(0) - 1 Then
                        sb.AppendLine()
                    End If
                Next
                pattern = sb.ToString()
            End If

            Return BarcodeResponse(Of String).Ok(pattern, encoded.Warnings)
        Catch ex As Exception
            Return BarcodeErrorHandler.Fail(Of String)(resolvedOptions, Classify(ex, barcodeType), SafeMessage(ex), ex, "Type=" & barcodeType.ToString(), BarcodeErrorSeverity.Fatal)
        End Try
    End Function

    ''' <summary>
    ''' On success, the response value is the path that was written rather than the image data.
    ''' </summary>
    Public Shared Function Save(ByVal value As String,
                                 ByVal barcodeType As BarcodeType,
                                 ByVal filePath As String,
                                 Optional ByVal options As BarcodeOptions = Nothing) As BarcodeResponse(Of String)
        Dim resolvedOptions As BarcodeOptions = BarcodeOptions.Normalize(options)

        ' A blank path is rejected before anything touches the disk, and no exception is raised
        ' for it.
        If String.IsNullOrWhiteSpace(filePath) Then
            Return BarcodeErrorHandler.Fail(Of String)(resolvedOptions, BarcodeErrorCode.InvalidInput, "A file path is required.", Nothing, "Save", BarcodeErrorSeverity.Fatal)
        End If

        Try
            ' The extension is lowercased, so "LABEL.PNG" matches ".png". A path with no extension
            ' yields an empty string and falls to Case Else.
            Dim extension As String = Path.GetExtension(filePath).ToLowerInvariant()
            ' GetFullPath resolves a relative path against the current directory, so a bare file
            ' name maps to the working directory. A folder is created only when it is missing.
            Dim directoryPath As String = Path.GetDirectoryName(Path.GetFullPath(filePath))
            If Not String.IsNullOrEmpty(directoryPath) AndAlso Not Directory.Exists(directoryPath) Then
                Directory.CreateDirectory(directoryPath)
            End If

            Select Case extension
                Case ".svg"
                    Dim svgResponse = GenerateSvg(value, barcodeType, resolvedOptions)
                    ' A failure from the inner generator has already gone through the error
                    ' handler. Its ErrorInfo and warnings are copied into a String response
                    ' without calling Fail again.
                    If Not svgResponse.Success Then Return BarcodeResponse(Of String).Fail(svgResponse.ErrorInfo, svgResponse.Warnings)
                    ' File.WriteAllText with Encoding.UTF8 writes a byte order mark before the SVG
                    ' text.
                    File.WriteAllText(filePath, svgResponse.Value, Encoding.UTF8)
                    Return BarcodeResponse(Of String).Ok(filePath, svgResponse.Warnings)
                Case ".png"
                    Dim pngResponse = GeneratePngBytes(value, barcodeType, resolvedOptions)
                    If Not pngResponse.Success Then Return BarcodeResponse(Of String).Fail(pngResponse.ErrorInfo, pngResponse.Warnings)
                    File.WriteAllBytes(filePath, pngResponse.Value)
                    Return BarcodeResponse(Of String).Ok(filePath, pngResponse.Warnings)
                Case ".bmp"
                    Dim bmpResponse = GenerateBmpBytes(value, barcodeType, resolvedOptions)
                    If Not bmpResponse.Success Then Return BarcodeResponse(Of String).Fail(bmpResponse.ErrorInfo, bmpResponse.Warnings)
                    File.WriteAllBytes(filePath, bmpResponse.Value)
                    Return BarcodeResponse(Of String).Ok(filePath, bmpResponse.Warnings)
                Case ".pdf"
                    Dim pdfResponse = GeneratePdfBytes(value, barcodeType, resolvedOptions)
                    If Not pdfResponse.Success Then Return BarcodeResponse(Of String).Fail(pdfResponse.ErrorInfo, pdfResponse.Warnings)
                    File.WriteAllBytes(filePath, pdfResponse.Value)
                    Return BarcodeResponse(Of String).Ok(filePath, pdfResponse.Warnings)
                Case Else
                    Return BarcodeErrorHandler.Fail(Of String)(resolvedOptions, BarcodeErrorCode.UnsupportedOutputFormat, "Unsupported file extension. Use .svg, .png, .bmp, or .pdf.", Nothing, extension, BarcodeErrorSeverity.Fatal)
            End Select
        Catch ex As BarcodeException
            ' Thrown by the error handler under ThrowOnError, already classified and reported.
            Throw
        Catch ex As Exception
            ' Any other exception here, including directory creation or write errors, is reported
            ' as FileWriteFailed with the file path as details, without going through Classify.
            Return BarcodeErrorHandler.Fail(Of String)(resolvedOptions, BarcodeErrorCode.FileWriteFailed, SafeMessage(ex), ex, filePath, BarcodeErrorSeverity.Fatal)
        End Try
    End Function

    ''' <summary>
    ''' Runs only the encode step. True means the encoder accepted the value, and its warnings are
    ''' still returned. A failure uses Validation severity instead of Fatal.
    ''' </summary>
    Public Shared Function Validate(ByVal value As String,
                                     ByVal barcodeType As BarcodeType,
                                     Optional ByVal options As BarcodeOptions = Nothing) As BarcodeResponse(Of Boolean)
        Dim resolvedOptions As BarcodeOptions = BarcodeOptions.Normalize(options)

        Try
            Dim encoded As BarcodeResult = Encode(value, barcodeType, resolvedOptions)
            Return BarcodeResponse(Of Boolean).Ok(True, encoded.Warnings)
        Catch ex As Exception
            Return BarcodeErrorHandler.Fail(Of Boolean)(resolvedOptions, Classify(ex, barcodeType), SafeMessage(ex), ex, "Type=" & barcodeType.ToString(), BarcodeErrorSeverity.Validation)
        End Try
    End Function

    ''' <summary>
    ''' A thin delegate; the default prefix is passed through unchanged.
    ''' </summary>
    Public Shared Function DecodeUtf8Base64Payload(ByVal scannedText As String,
                                                   Optional ByVal prefix As String = "UTF8B64:") As String
        Return TextNormalizer.DecodeUtf8Base64Payload(scannedText, prefix)
    End Function

    ''' <summary>
    ''' A thin delegate that forwards all three prefixes, defaults included, to TextNormalizer.
    ''' </summary>
    Public Shared Function DecodeUnicodePayload(ByVal scannedText As String,
                                                Optional ByVal base64Prefix As String = "UTF8B64:",
                                                Optional ByVal hexPrefix As String = "UTF8HEX-",
                                                Optional ByVal decimalPrefix As String = "999") As String
        Return TextNormalizer.DecodeUnicodePayload(scannedText, base64Prefix, hexPrefix, decimalPrefix)
    End Function

    Private Shared Function Encode(ByVal value As String,
                                   ByVal barcodeType As BarcodeType,
                                   ByVal options As BarcodeOptions) As BarcodeResult
        ' A new encoder is requested from the factory on every call; no encoder is cached in this
        ' class.
        Dim encoder = EncoderFactory.Create(barcodeType)
        Return encoder.Encode(value, options)
    End Function

    Private Shared Function Classify(ByVal ex As Exception,
                                      ByVal barcodeType As BarcodeType) As BarcodeErrorCode
        ' Order matters. ArgumentNullException and ArgumentOutOfRangeException derive from
        ' ArgumentException, so they must be tested before the general ArgumentException branch or
        ' they would be caught by the message search.
        If TypeOf ex Is NotSupportedException Then Return BarcodeErrorCode.UnsupportedSymbology
        If TypeOf ex Is ArgumentNullException Then Return BarcodeErrorCode.EmptyInput
        If TypeOf ex Is ArgumentOutOfRangeException Then Return BarcodeErrorCode.InvalidInput

        If TypeOf ex Is ArgumentException Then
            ' Codes are inferred from keywords in the lowercased message, and the first match
            ' wins. For example, "Value requires exactly 12 digits" gives InvalidLength, "Invalid
            ' character 'x'" gives InvalidCharacter, and a message naming both a length and a
            ' character gives InvalidLength.
            Dim message As String = ex.Message.ToLowerInvariant()
            If message.Contains("check digit") Then Return BarcodeErrorCode.CheckDigitMismatch
            If message.Contains("length") OrElse message.Contains("requires") OrElse message.Contains("too large") OrElse
               message.Contains("longer than") OrElse message.Contains("exactly") Then Return BarcodeErrorCode.InvalidLength
            If message.Contains("character") OrElse message.Contains("encode") Then Return BarcodeErrorCode.InvalidCharacter
            Return BarcodeErrorCode.InvalidInput
        End If

        ' Because this check also runs for the generate methods, an I/O error thrown during
        ' rendering is reported as FileWriteFailed too.
        If TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException Then
            Return BarcodeErrorCode.FileWriteFailed
        End If

        Return BarcodeErrorCode.Unknown
    End Function

    Private Shared Function SafeMessage(ByVal ex As Exception) As String
        If ex Is Nothing Then Return "Barcode operation failed."
        ' A blank message falls back to the short type name, such as "InvalidOperationException",
        ' so the error record never carries an empty message.
        If String.IsNullOrWhiteSpace(ex.Message) Then Return ex.GetType().Name
        Return ex.Message
    End Function
End Class
