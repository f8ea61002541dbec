''' <summary>
''' A printer type the device library has a driver for, and the media it handles.
''' </summary>
Public Class GPrinterType
    Public ReadOnly Property Code As EPrinterType

    Private Sub New(ByVal code As EPrinterType)
        Me.Code = code
    End Sub

    ''' <summary>
    ''' The printer type of that code; Nothing when the library knows no such printer.
    ''' </summary>
    Public Shared Function GetKnownPrinterType(ByVal Code As EPrinterType) As GPrinterType
        If Code = EPrinterType.Undefined OrElse Not [Enum].IsDefined(GetType(EPrinterType), Code) Then Return Nothing
        Return New GPrinterType(Code)
    End Function

    ''' <summary>
    ''' Key detectors read and write contactless media only (swatch gloves too); ticket printers
    ''' print paper, and those with an encoder also write key cards.
    ''' </summary>
    Public Function IsMediaKindSupported(ByVal Kind As MediaKind) As Boolean
        Dim keyDetector As Boolean = Code = EPrinterType.EPTKeyDuo OrElse Code = EPrinterType.EPTKeyDetectorGate
        Select Case Kind.Value
            Case MediaKindEnum.SwatchGlove
                Return keyDetector
            Case MediaKindEnum.Keycard
                Return keyDetector OrElse Code = EPrinterType.EPTEvolisSB OrElse Code = EPrinterType.EPTSD370_TX_3 _
                    OrElse Code = EPrinterType.EPTCoUnlimited1S OrElse Code = EPrinterType.EPTCoUnlimited3S OrElse Code = EPrinterType.EPTVirtualPrinter
            Case Else
                Return Not keyDetector
        End Select
    End Function

    Public Overrides Function ToString() As String
        Return Code.ToString()
    End Function
End Class
