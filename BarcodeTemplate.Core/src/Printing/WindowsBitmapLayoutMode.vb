Namespace Printing
''' <summary>
''' Where a Windows bitmap print job puts the label on the driver's page.
''' </summary>
Public Enum WindowsBitmapLayoutMode
    ''' <summary>VirtualPrinterTopLeft on virtual/file printers, ExactTemplateSize on the others.</summary>
    AutoVirtualCompatible = 0
    ''' <summary>Paper of the template's size, the label at its true size.</summary>
    ExactTemplateSize = 1
    ''' <summary>The driver's page, the label scaled to fit it at the top-left corner.</summary>
    VirtualPrinterTopLeft = 2
    ''' <summary>The driver's page, the label scaled to fit it in the middle.</summary>
    VirtualPrinterCentered = 3
End Enum
End Namespace
