''' <summary>
''' The transmission library's enums.
''' </summary>
Public Class GDeclaration
    ''' <summary>
    ''' How a cash desk sends its data to the central site: not at all, by modem, through the
    ''' network. The automat's transmission modes have the same values.
    ''' </summary>
    Public Enum ECurrentTransmission
        ECTNone = 0
        ECTModem = 1
        ECTNetwork = 2
    End Enum
End Class
