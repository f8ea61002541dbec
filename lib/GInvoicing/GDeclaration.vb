''' <summary>
''' Enums of the invoicing library.
''' </summary>
Public Class GDeclaration

    ''' <summary>Kind of an invoice (Invoice.IType).</summary>
    Public Enum EInvoiceType
        EITBedFee = 1
    End Enum

End Class
