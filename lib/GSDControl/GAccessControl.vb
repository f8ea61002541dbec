''' <summary>
''' An access-control back-end that the sale point talks to.
''' </summary>
Public Class GAccessControl

    ''' <summary>
    ''' How media are encoded: by this sale point alone, or through a reader or the server.
    ''' </summary>
    Public Enum EncodingModeEnum
        StandAlone = 0
        encodingReader = 1
        encodeP6Alone = 2
        InfineonISO = 3
    End Enum

End Class
