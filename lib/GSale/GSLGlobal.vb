''' <summary>
''' Hands out the library's one GGSale: every GSLGlobal gives the same GSL.
''' GSL is shared, so a file that imports GSale.GSLGlobal reads it as GSL.
''' </summary>
Public Class GSLGlobal
    Private Shared ReadOnly mGSL As New GGSale

    Public Shared ReadOnly Property GSL() As GGSale
        Get
            Return mGSL
        End Get
    End Property
End Class

Friend Module GSLShared
    ''' <summary>The main database's library, as its callers reach it.</summary>
    Friend ReadOnly GD As GData.GGData = New GData.GDGlobal().GD
End Module
