''' <summary>
''' Holder of the one GGAccount of the process: every caller reaches the same GA.
''' </summary>
Public Class GAGlobal
    Private Shared ReadOnly mGA As New GGAccount

    Public Shared ReadOnly Property GA() As GGAccount
        Get
            Return mGA
        End Get
    End Property
End Class

Friend Module GAShared
    ''' <summary>The main database's library, as its callers reach it.</summary>
    Friend ReadOnly GD As GData.GGData = New GData.GDGlobal().GD
End Module
