Namespace Models
''' <summary>
''' How a label goes to the printer. Stored as a byte (the forms convert it with CByte), and
''' Thermal, the zero value, is what a mode that cannot be read falls back to.
''' </summary>
Public Enum PrinterMode As Byte
    ''' <summary>GDI print job at the printer's own resolution, black and white.</summary>
    Thermal = 0
    ''' <summary>GDI print job of the rendered colour image.</summary>
    Image = 1
    ''' <summary>GDI print job of the image reduced to one bit per dot.</summary>
    Monochrome = 2
    ''' <summary>Production raster: calibrated offsets, scale and dithering for the printer.</summary>
    Production = 3
    ''' <summary>Raw ZPL commands for Zebra printers.</summary>
    Zpl = 4
    ''' <summary>Raw EPL commands for Eltron/Zebra EPL printers.</summary>
    Epl = 5
End Enum
End Namespace
