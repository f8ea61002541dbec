''' <summary>
''' A part of a CRM order (table SOOrder): a ticket of a client to be issued, its quantity and how
''' many were printed, under the work table (GDeclaration.EOrderWorkTable) where the order stands.
''' Its more-infos are SMIOrder rows.
''' </summary>
Public Class GSOOrder
    Public InternalRef As Double
    Public MainInternalRef As Double
    Public CompanyCode As New GBString
    Public ClientCompanyCode As New GBString
    Public Client_Code As New GBString
    Public PriceGroupCode As New GBString
    Public TicketCode As New GBString
    Public TicketUsage As Short
    Public Quantity As Short
    Public LinkQuantity As Short
    Public RealNumberOfPrinted As Short
    Public NumControlTicket As Integer
    Public NumFirstTicket As Integer
    Public TicketPrice As New GBDouble
    Public Deposit As New GBBoolean
    Public StartValidityDate As New GBDate
    Public WorkTable As GDeclaration.EOrderWorkTable
    Public SCashState_InternalRef As New GBString

    Private mSMIOrders As DataTable
    Private mSMIIndex As Integer

    Private Shared ReadOnly Property DB() As GMDB
        Get
            Return GGCGlobal.GGC.DB
        End Get
    End Property

    ''' <summary>Reads a part from its row.</summary>
    Public Sub Read(ByVal Row As DataRow)
        InternalRef = CDbl(Row("InternalRef"))
        MainInternalRef = CDbl(Row("MainInternalRef"))
        CompanyCode.SQLToVB(Row("CompanyCode"))
        ClientCompanyCode.SQLToVB(Row("ClientCompanyCode"))
        Client_Code.SQLToVB(Row("Client_Code"))
        PriceGroupCode.SQLToVB(Row("PriceGroupCode"))
        TicketCode.SQLToVB(Row("TicketCode"))
        TicketUsage = CShort(Row("TicketUsage"))
        Quantity = CShort(Row("Quantity"))
        LinkQuantity = CShort(Row("LinkQuantity"))
        RealNumberOfPrinted = CShort(Row("RealNumberOfPrinted"))
        NumControlTicket = CInt(Row("NumControlTicket"))
        NumFirstTicket = CInt(Row("NumFirstTicket"))
        TicketPrice.Value = CDbl(Row("TicketPrice"))
        Deposit.Value = CBool(Row("Deposit"))
        StartValidityDate.SQLToVB(Row("StartValidityDate"))
        WorkTable = CType(CInt(Row("WorkTable")), GDeclaration.EOrderWorkTable)
        SCashState_InternalRef.SQLToVB(Row("SCashState_InternalRef"))
    End Sub

    ''' <summary>
    ''' Writes what a sale point changes on a part: its work table, the printed count and ticket
    ''' numbers, the sale cash state. GCommit: in a transaction of its own.
    ''' </summary>
    Public Function Update(ByVal GCommit As Boolean) As Boolean
        If GCommit AndAlso Not GGCGlobal.GGC.BeginTransaction() Then Return False
        Dim OK As Boolean = DB.ExecuteQuery("UPDATE SOOrder SET WorkTable=?, RealNumberOfPrinted=?, NumControlTicket=?, NumFirstTicket=?, SCashState_InternalRef=? WHERE InternalRef=?",
            CInt(WorkTable), RealNumberOfPrinted, NumControlTicket, NumFirstTicket, SCashState_InternalRef.Value, InternalRef)
        If GCommit Then GGCGlobal.GGC.EndTransaction(OK)
        Return OK
    End Function

    ''' <summary>The part's first more-info, in NumOrder order; FindNextSMIOrder gives the next.</summary>
    Public Function FindFirstSMIOrder(ByRef smi As GSMIOrder) As Boolean
        mSMIOrders = DB.Query("SELECT * FROM SMIOrder WHERE SOOrder_InternalRef=? ORDER BY NumOrder", {InternalRef})
        mSMIIndex = -1
        Return FindNextSMIOrder(smi)
    End Function

    Public Function FindNextSMIOrder(ByRef smi As GSMIOrder) As Boolean
        mSMIIndex += 1
        If mSMIOrders Is Nothing OrElse mSMIIndex >= mSMIOrders.Rows.Count Then Return False
        If smi Is Nothing Then smi = New GSMIOrder
        smi.Read(mSMIOrders.Rows(mSMIIndex))
        Return True
    End Function
End Class
