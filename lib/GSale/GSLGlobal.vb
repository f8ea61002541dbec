''' <summary>
''' Holder of the one GGSale of the process: every caller reaches the same GSL.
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
