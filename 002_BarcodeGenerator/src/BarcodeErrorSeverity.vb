''' <summary>
''' Error severity levels, declared in order from Info up to Fatal.
''' </summary>
Public Enum BarcodeErrorSeverity
    Info
    Warning
    Validation
    Recoverable
    Fatal
End Enum
