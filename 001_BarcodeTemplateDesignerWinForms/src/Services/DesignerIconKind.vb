' Lists the icon kinds as enum members, grouped as file commands, editing, element types,
' arrangement, checking and output tools.
Namespace Services
''' <summary>
''' No member has an explicit value, so each is numbered by position from zero; inserting a member
''' renumbers every later one.
''' </summary>
Public Enum DesignerIconKind
    NewFile
    Open
    Save
    SaveAs
    Recovery
    Database
    Search
    Settings
    Calibration
    Undo
    Redo
    Text
    Product
    Price
    Barcode
    Qr
    Image
    Rectangle
    Line
    Border
    Copy
    Paste
    Duplicate
    Delete
    Backward
    Forward
    Align
    Distribute
    Lock
    Visible
    Grid
    Snap
    Validate
    Preflight
    Scanner
    Printer
    Batch
    Up
    Down
    Top
    Bottom
    Rename
End Enum
End Namespace
