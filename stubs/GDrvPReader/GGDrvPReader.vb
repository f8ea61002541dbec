' Stand-in for the driver of an external reader (the antenna of a printer or gate that reads the
' key card a customer presents), which can't be had here. The card at the reader is the card
' file of its printer's key detector port (Param "COM<n>,...": COM<n>.card of the key detector
' stand-in's device folder), or READER<code>.card there; its permissions are the access
' control's.

Public Class GGDrvPReader
    Implements GDevice.IReaderDriver, GSDControl.IReaderPermission

    Private mReader As GDevice.GReader

    Public Function Init(ByVal reader As GDevice.GReader) As Boolean Implements GDevice.IReaderDriver.Init
        mReader = reader
        Return reader IsNot Nothing
    End Function

    Private Function CardFile() As String
        Dim param As String = If(mReader.Printer Is Nothing, "", mReader.Printer.Param)
        If param.StartsWith("COM", StringComparison.OrdinalIgnoreCase) Then
            Return IO.Path.Combine(BLLKDLib.DeviceFolder, param.Split(","c)(0).ToUpperInvariant() & ".card")
        End If
        Return IO.Path.Combine(BLLKDLib.DeviceFolder, "READER" & mReader.Code & ".card")
    End Function

    Public Function ReadPermission(ByVal CompanyCode As String, ByVal Source As GDevice.GDeclaration.EPaperSource) As GSDControl.IReaderPermission.ReadPermissionData Implements GSDControl.IReaderPermission.ReadPermission
        Dim data As New GSDControl.IReaderPermission.ReadPermissionData
        Dim file As String = CardFile()
        If Not IO.File.Exists(file) Then
            data.ErrorStatus = "No data carrier"
            Return data
        End If
        Dim card As RFDataCarrier = RFDataCarrier.Load(file)
        data.ReadedOk = True
        If card Is Nothing Then
            data.ErrorStatus = "Data carrier unreadable"
            Return data
        End If
        data.DataCarrier = card
        data.DataCarrierId = New GSDControl.DataCarrierIdView(card)
        Dim ac As GSDControl.GAccessControl = GSDControl.GAccessControl.CurrentAccessControl
        If ac IsNot Nothing Then
            Dim resp As GSDControl.PermissionResponseView = ac.GetKeycardPermissions(CompanyCode, card)
            If Not resp.RequestStatus.Value Then
                data.ErrorStatus = resp.RequestStatus.ErrorMessage
            ElseIf resp.Permissions IsNot Nothing Then
                data.Permissions = resp.Permissions.ToArray()
            End If
        End If
        Return data
    End Function

    Public Sub EndReadPermission(ByVal Source As GDevice.GDeclaration.EPaperSource) Implements GSDControl.IReaderPermission.EndReadPermission
    End Sub
End Class
