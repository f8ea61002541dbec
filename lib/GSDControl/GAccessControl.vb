''' <summary>
''' An access-control back-end that the sale point talks to: the permissions on the data carriers
''' it reads, the products it controls, its online server. The one in use is CurrentAccessControl
''' (Nothing when the sale point has none); this base answers as a back-end that controls nothing.
''' </summary>
Public Class GAccessControl

    ''' <summary>
    ''' How media are encoded: by this sale point alone (its own encoder), or at a reader.
    ''' </summary>
    Public Enum EncodingModeEnum
        StandAlone = 0
        encodeP6Alone = 0
        encodingReader = 1
        InfineonISO = 3
    End Enum

    Public Enum AccessControlTypeEnum
        None = 0
        accessControlSkiData = 1
        accessControlSDSimulator = 2
        accessControlDTA370 = 3
        AccessControlDTA = 4
        ACSAccessControl = 5
        RiskManagement = 6
    End Enum

    Public Enum AccessControlFeaturesEnum
        ''' <summary>The back-end must be online before each sale.</summary>
        DiskCheck = 1
        ''' <summary>The back-end has an online server that activates permissions.</summary>
        Activations = 2
    End Enum

    Private Shared mCurrent As GAccessControl
    Friend mAccessControlType As AccessControlTypeEnum

    Public Shared Property CurrentAccessControl As GAccessControl
        Get
            Return mCurrent
        End Get
        Friend Set(ByVal value As GAccessControl)
            mCurrent = value
        End Set
    End Property

    Public Shared ReadOnly Property CurrentAccessControlType As AccessControlTypeEnum
        Get
            If mCurrent Is Nothing Then Return AccessControlTypeEnum.None
            Return mCurrent.AccessControlType
        End Get
    End Property

    ''' <summary>
    ''' What the key detector must read of a data carrier for the access control: its
    ''' descriptor and layers.
    ''' </summary>
    Public Shared Function GetBllReadFlags() As GKDLibCS.ReadFlags
        Return GKDLibCS.ReadFlags.Descriptor Or GKDLibCS.ReadFlags.Layers
    End Function

    Public Overridable ReadOnly Property AccessControlType As AccessControlTypeEnum
        Get
            Return mAccessControlType
        End Get
    End Property

    Public Overridable Function IsAccessControlFeatureSupported(ByVal Feature As AccessControlFeaturesEnum) As Boolean
        Return False
    End Function

    Public Overridable Function CheckOnlineServer(ByVal CompanyCode As String) As ValidationView
        Return New ValidationView(True, "")
    End Function

    Public Overridable Function ConnectDB() As Boolean
        Return True
    End Function

    Public Overridable Sub DisconnectDB()
    End Sub

    Public Overridable Function GetKeycardPermissions(ByVal CompanyCode As String, ByVal DataCarrier As GKDLibCS.RFDataCarrier) As PermissionResponseView
        Return New PermissionResponseView(New ValidationView(True, ""), New List(Of PermissionView))
    End Function

    Public Overridable Function GetBarCodePermissions(ByVal CompanyCode As String, ByVal Barcode As String, ByRef DataCarrierId As DataCarrierIdView) As PermissionResponseView
        Return New PermissionResponseView(New ValidationView(False, "Barcodes are not read by this access control"), Nothing)
    End Function

    Public Overridable Function GetAccessControlProduct(ByVal Filter As GProductFilter) As GProductView
        Return Nothing
    End Function

    Public Overridable Function IsProductControlled(ByVal Filter As GProductFilter) As Boolean
        Return False
    End Function

End Class
