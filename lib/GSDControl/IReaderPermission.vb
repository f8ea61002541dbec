''' <summary>
''' A reader driver that reads the permissions of the data carrier at a reader's source.
''' </summary>
Public Interface IReaderPermission
    ''' <summary>
    ''' Reads the carrier at the source and the permissions on it.
    ''' </summary>
    Function ReadPermission(ByVal CompanyCode As String, ByVal Source As GDevice.GDeclaration.EPaperSource) As ReadPermissionData

    ''' <summary>
    ''' Ends the read: the carrier is released at the source.
    ''' </summary>
    Sub EndReadPermission(ByVal Source As GDevice.GDeclaration.EPaperSource)

    Class ReadPermissionData
        Public Property ReadedOk As Boolean
        Public Property ErrorStatus As String = ""
        Public Property DataCarrier As GKDLibCS.RFDataCarrier
        Public Property DataCarrierId As DataCarrierIdView
        Public Property Permissions As PermissionView()
    End Class
End Interface
