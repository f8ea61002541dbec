''' <summary>
''' The contractor's data, as the XML of GWSDTACommon.Contractor.
''' </summary>
Public Class GContractor
    Public Contractor As New GBString
End Class
