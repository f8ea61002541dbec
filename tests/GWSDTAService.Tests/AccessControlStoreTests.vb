''' <summary>
''' The contractor's access-control back-end behind the partner web service (the web class): a
''' call answers from its own contractor company's store as it stands on disk (what an earlier run
''' of the host left there), and from no other company's. Two companies of their own, each with a
''' partner and contract and its store folder under the default ACStorePath.
''' </summary>
Public Class AccessControlStoreTests

    Private Shared ReadOnly Companies As String() = {"A" & Guid.NewGuid.ToString("N").Substring(0, 8), "B" & Guid.NewGuid.ToString("N").Substring(0, 8)}

    Shared Sub New()
        Dim mdb As New GBasic.GMDB
        Assert.True(GDta.GGDta.ConnectDB(mdb))
        For Each company As String In Companies
            Assert.True(mdb.ExecuteQuery("INSERT INTO Config (CompanyCode, ACType) VALUES (?, 0)", company))
            Assert.True(mdb.ExecuteQuery("INSERT INTO Partner (CompanyCode, Code, Anonymous_ContactID, CashDeskCode) VALUES (?, 'P1', 'ANON', 'CD')", company))
            Assert.True(mdb.ExecuteQuery("INSERT INTO PartnerContract VALUES (?, 'C1', ?, 'P1', ?, 'shop', 'secret')", company, company, company & "-client"))
            IO.Directory.CreateDirectory(StoreFolder(company))
        Next
        mdb.Dispose()
    End Sub

    Private Shared Function StoreFolder(ByVal company As String) As String
        Return IO.Path.Combine(IO.Path.GetTempPath(), "GWSDTAService", "AccessControl", company)
    End Function

    ''' <summary>
    ''' The web class as the company's partner calls it.
    ''' </summary>
    Private Shared Function Partner(ByVal company As String) As GWS
        Return New GWS With {.AuthenticationHeader = New AuthenticationHeader With {.ClientId = company & "-client", .UserName = "shop", .Password = "secret", .ContractorId = company}}
    End Function

    <Fact>
    Public Sub APermissionInTheStoreIsTheContractorsAndUnknownToAnotherContractor()
        Dim serial As String = "PS-" & Companies(0)
        Call New SDControlServer.PermissionServer(IO.Path.Combine(StoreFolder(Companies(0)), "permissions.xml")).AddPermission(
            New SDControlServer.ServerPermission With {.SerialNumber = serial, .TicketCode = "AC-DAY", .DataCarrierId = "BC-1", .ValidFrom = Today, .ValidTo = Today})

        Assert.Equal("AC-DAY", Partner(Companies(0)).GetPermission(serial).ProductId)
        Assert.Null(Partner(Companies(1)).GetPermission(serial))
        Assert.Equal("Unknown permission", Partner(Companies(1)).BlockPermissions({New BlockPermissionCallItem With {.PermissionSerialNumber = serial}}).Single.ErrorMessage)
        Assert.Equal(PermissionStatusEnum.VALID, Partner(Companies(0)).GetPermission(serial).Status)
    End Sub

    <Fact>
    Public Sub CheckOnlineStatusFollowsTheStore()
        IO.Directory.Delete(StoreFolder(Companies(1)), True)
        Assert.False(Partner(Companies(1)).CheckOnlineStatus().Single.SystemOnlineFlag)
        IO.Directory.CreateDirectory(StoreFolder(Companies(1)))
        Assert.True(Partner(Companies(1)).CheckOnlineStatus().Single.SystemOnlineFlag)
    End Sub

End Class
