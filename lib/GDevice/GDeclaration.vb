''' <summary>
''' The device library's enums: printer types, field layout values, media kinds.
''' </summary>
Public Module GDeclaration

    Public Enum EPrinterType
        MC_none = 0
        Undefined = 0
        eUndefined = 0
        ePrintPCIQuickLabel = 1
        GIadaquaCOX70 = 2
        GIadaquaCO460 = 3
    End Enum

    ''' <summary>
    ''' How a field's text runs on the ticket.
    ''' </summary>
    Public Enum EFieldWritingDirection
        MC_none = 0
        TopToDown = 0
        Vertical = 1
        Reverse = 2
        DownToTop = 3
    End Enum

    Public Enum EBarCodeFormat
        MC_none = 0
        QRCode = 1
    End Enum

    Public Enum EBarCodeStyle
        MC_none = 0
        Reduced = 1
    End Enum

    ''' <summary>
    ''' The kind of a ticket medium; Tracks is a magnetic/barcode paper ticket, ICC a chip.
    ''' </summary>
    Public Enum MediaKindEnum
        Paper = 0
        Tracks = 1
        Barcode = 1
        Keycard = 2
        ICC = 3
    End Enum

End Module
