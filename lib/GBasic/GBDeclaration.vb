''' <summary>
''' Message domains shared by the modules.
''' </summary>
Public Class GBDeclaration
    ''' <summary>
    ''' Domains of the grouping criteria that a module's book offers in its lists.
    ''' </summary>
    Public Enum ECBModuleDomains
        ''' <summary>The books of tickets that count down group as the sale book does (domain 8).</summary>
        EMDDecounting = 8
    End Enum
End Class
