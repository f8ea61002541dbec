''' <summary>
''' The card-system library's enums.
''' </summary>
Public Class GDeclaration
    ''' <summary>
    ''' The media privilege cards are kept on.
    ''' </summary>
    Public Enum ECardSystem
        eMagStripCard = 1
        eKeyCard = 2
    End Enum
End Class
