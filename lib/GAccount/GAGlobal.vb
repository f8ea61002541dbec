''' <summary>
''' Hands out the library's one GGAccount: every GAGlobal gives the same GA.
''' GA is shared, so a file that imports GAccount.GAGlobal reads it as GA.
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
