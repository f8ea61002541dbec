''' <summary>
''' An order to pick up at the sale point. A DTA reservation of the contractor's sales service
''' (GAccessControlDTA.GetReservation: ErrorCode, OrderId, OrderItems), or a CRM (web shop) order
''' of the client database: its header (table TOrder) in the work table where it stands, and its
''' parts (SOOrder rows of the same code), read and moved on the CRM connection.
''' </summary>
Public Class GOrder
    ''' <summary>
    ''' What became of a reservation's lookup; the sale automat reads the value as its own status
    ''' (0 found, 1 unknown, 3 produced already, 7 product unknown, 99 service not configured).
    ''' </summary>
    Public Enum ReservationStatusEnum
        Found = 0
        NoExist = 1
        AlreadyProduced = 3
        ProductNotFound = 7
        DTANotConfigured = 99
    End Enum

    Public ErrorCode As ReservationStatusEnum
    Public OrderId As String = ""
    Public OrderItems As New List(Of GOrderItem)

    Public WorkTable As GGCLient.GDeclaration.EOrderWorkTable
    Public CompanyCode As New GBasic.GBString
    Public Code As New GBasic.GBString
    Public ExternalRef As New GBasic.GBString
    Public Voucher As New GBasic.GBString
    Public Client_Code As New GBasic.GBString
    Public ContractCustomer_CompanyCode As New GBasic.GBString
    Public ContractCustomer_Code As New GBasic.GBString
    Public OrderSource_ListCode As New GBasic.GBString

    Private mParts As List(Of GGCLient.GSOOrder)

    Private Shared ReadOnly Property GGC As GGCLient.GGGCLient
        Get
            Return New GGCLient.GGCGlobal().GGC
        End Get
    End Property

    ''' <summary>
    ''' The client database: the CRM connection itself, in the transactions its caller opens.
    ''' </summary>
    Private Shared ReadOnly Property DB As GBasic.GMDB
        Get
            Return GGC.DB
        End Get
    End Property

    Private Function Load(ByVal Rows As DataTable) As Boolean
        If Rows Is Nothing OrElse Rows.Rows.Count = 0 Then Return False
        Dim Row As DataRow = Rows.Rows(0)
        WorkTable = CType(CInt(Row("WorkTable")), GGCLient.GDeclaration.EOrderWorkTable)
        CompanyCode.SQLToVB(Row("CompanyCode"))
        Code.SQLToVB(Row("Code"))
        ExternalRef.SQLToVB(Row("ExternalRef"))
        Voucher.SQLToVB(Row("Voucher"))
        Client_Code.SQLToVB(Row("Client_Code"))
        ContractCustomer_CompanyCode.SQLToVB(Row("ContractCustomer_CompanyCode"))
        ContractCustomer_Code.SQLToVB(Row("ContractCustomer_Code"))
        OrderSource_ListCode.SQLToVB(Row("OrderSource_ListCode"))
        mParts = Nothing
        Return True
    End Function

    ''' <summary>
    ''' The CRM order of a reservation number (ExternalRef) in a work table.
    ''' </summary>
    Public Function FindFromRef(ByVal WorkTable As GGCLient.GDeclaration.EOrderWorkTable, ByVal CompanyCode As GBasic.GBString, ByVal Ref As GBasic.GBString) As Boolean
        If Not GGC.IsConnected Then Return False
        Return Load(DB.Query("SELECT * FROM TOrder WHERE WorkTable = ? AND CompanyCode = ? AND ExternalRef = ?", {CInt(WorkTable), CompanyCode.Value, Ref.Value}))
    End Function

    ''' <summary>
    ''' The CRM order of a code in a work table.
    ''' </summary>
    Public Function Find(ByVal WorkTable As GGCLient.GDeclaration.EOrderWorkTable, ByVal CompanyCode As GBasic.GBString, ByVal Code As GBasic.GBString) As Boolean
        If Not GGC.IsConnected Then Return False
        Return Load(DB.Query("SELECT * FROM TOrder WHERE WorkTable = ? AND CompanyCode = ? AND Code = ?", {CInt(WorkTable), CompanyCode.Value, Code.Value}))
    End Function

    ''' <summary>
    ''' Moves the order and its parts to another work table (in the caller's transaction, or in
    ''' one of its own with GCommit).
    ''' </summary>
    Public Function Transfer(ByVal WorkTable As GGCLient.GDeclaration.EOrderWorkTable, ByVal GCommit As Boolean) As Boolean
        If GCommit AndAlso Not DB.BeginTransaction() Then Return False
        Dim OK As Boolean = DB.ExecuteQuery("UPDATE TOrder SET WorkTable = ? WHERE CompanyCode = ? AND Code = ?", CInt(WorkTable), CompanyCode.Value, Code.Value) _
            AndAlso DB.ExecuteQuery("UPDATE SOOrder SET WorkTable = ? WHERE CompanyCode = ? AND Order_Code = ?", CInt(WorkTable), CompanyCode.Value, Code.Value)
        If GCommit Then DB.EndTransaction(OK)
        Return OK
    End Function

    ''' <summary>
    ''' The parts of the order, main parts before the parts linked to them (InternalRef order).
    ''' </summary>
    Public Function GetSOOrders() As GGCLient.GSOOrder()
        If mParts Is Nothing Then
            mParts = New List(Of GGCLient.GSOOrder)
            Dim Rows As DataTable = DB.Query("SELECT * FROM SOOrder WHERE CompanyCode = ? AND Order_Code = ? ORDER BY InternalRef", {CompanyCode.Value, Code.Value})
            If Rows IsNot Nothing Then
                For Each Row As DataRow In Rows.Rows
                    Dim Part As New GGCLient.GSOOrder
                    Part.Read(Row)
                    mParts.Add(Part)
                Next
            End If
        End If
        Return mParts.ToArray()
    End Function

    ''' <summary>
    ''' Readies an order already locked for another issue: each part keeps only the tickets not
    ''' printed yet (Quantity less RealNumberOfPrinted). False when the parts can't be read.
    ''' </summary>
    Public Function PrepareOrderForReedition(ByVal bAllParts As Boolean) As Boolean
        mParts = Nothing
        If Not GGC.IsConnected Then Return False
        For Each Part As GGCLient.GSOOrder In GetSOOrders()
            Part.Quantity -= Part.RealNumberOfPrinted
        Next
        Return True
    End Function

    Public Function GetSOOrdersForReedition() As GGCLient.GSOOrder()
        Return GetSOOrders()
    End Function

    ''' <summary>
    ''' A part of the order as the client database holds it now.
    ''' </summary>
    Public Function FindSOOrder(ByVal InternalRef As GBasic.GBDouble, ByRef Part As GGCLient.GSOOrder) As Boolean
        Dim Rows As DataTable = DB.Query("SELECT * FROM SOOrder WHERE InternalRef = ?", {InternalRef.Value})
        If Rows Is Nothing OrElse Rows.Rows.Count = 0 Then Return False
        If Part Is Nothing Then Part = New GGCLient.GSOOrder
        Part.Read(Rows.Rows(0))
        Return True
    End Function
End Class
