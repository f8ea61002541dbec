''' <summary>
''' The medium a ticket is written to or printed on. ToString gives the key the access control
''' knows it by.
''' </summary>
<XmlInclude(GetType(DataCarrierDescriptor)), XmlInclude(GetType(BarcodeIdentification))> _
Public Class Identification
End Class

Public Class DataCarrierDescriptor
    Inherits Identification

    Public ChipId As String
    Public SerialNumber As String
    Public LuhnNumber As String

    Public Overrides Function ToString() As String
        Return ChipId & "-" & SerialNumber & "-" & LuhnNumber
    End Function
End Class

Public Class BarcodeIdentification
    Inherits Identification

    Public Identificator As String

    Public Overrides Function ToString() As String
        Return Identificator
    End Function
End Class
