''' <summary>
''' What the paper-stock reports share: the tickets printed on each paper (the sales, by the paper
''' of their ticket's support) at each desk, and the papers' stock movements (received into the
''' central stock, sent to a desk: PaperMovement), up to a date.
''' </summary>
Public MustInherit Class GReportStock
    Inherits GReportBook

    ''' <summary>
    ''' Reads the tickets printed in the period (their sales, a column Paper and Printed) and, with
    ''' Movements, appends one row per stock movement up to the end (Received into the central
    ''' stock, Sent to a desk); Remaining is what was received or sent less what was printed.
    ''' </summary>
    Protected Function LoadStock(ByVal Company As GBString, ByVal StartDate As GBDate, ByVal EndDate As GBDate, ByVal Movements As Boolean, ByVal StatusBar As GUI.GStatusBar) As Boolean
        If Not Load("SaleOperation", Company.Value, StartDate, EndDate, StatusBar, " AND O.OperationType <> ? AND O.TicketQuantity > 0", {CInt(GsaleNS.EOperationType.EOPSaleCancel)}) Then Return False
        Dim Papers As Dictionary(Of String, String) = GR.TicketPapers(GR.CompanyCode.Value)
        If Papers Is Nothing Then Return False
        For Each Name As String In {"Paper", "LastNumber"}
            mRows.Columns.Add(Name, GetType(String))
        Next
        For Each Name As String In {"Printed", "Received", "Sent", "Remaining"}
            mRows.Columns.Add(Name, GetType(Double))
        Next
        For i As Integer = mRows.Rows.Count - 1 To 0 Step -1
            Dim Row As DataRow = mRows.Rows(i)
            Dim Paper As String = Nothing
            If Not Papers.TryGetValue(Text(Row("TicketCode")), Paper) OrElse Paper = String.Empty Then
                mRows.Rows.RemoveAt(i)
                Continue For
            End If
            Row("Paper") = Paper
            Row("Printed") = CDbl(Row("TicketQuantity"))
            Row("Remaining") = -CDbl(Row("TicketQuantity"))
            If CInt(Row("NumFirstTicket")) > 0 Then Row("LastNumber") = CInt(Row("NumFirstTicket")) + CInt(Row("TicketQuantity")) - 1
        Next
        If Not Movements Then Return True
        Dim Moved As DataTable = GR.QueryReference("SELECT Paper_Code, CashDeskCode, MovementDate, Quantity, FirstNumber, LastNumber FROM PaperMovement WHERE CompanyCode=? AND MovementDate<=?",
                                                   GR.CompanyCode.Value, EndDate.Value)
        If Moved Is Nothing Then Return False
        For Each Move As DataRow In Moved.Rows
            Dim Row As DataRow = mRows.NewRow()
            Row("Paper") = Text(Move("Paper_Code"))
            Row("CashDeskCode") = Text(Move("CashDeskCode"))
            Row("Day") = CDate(Move("MovementDate")).Date
            Row("NumFirstTicket") = Move("FirstNumber")
            Row("LastNumber") = Text(Move("LastNumber"))
            Row(If(Text(Move("CashDeskCode")) = String.Empty, "Received", "Sent")) = CDbl(Move("Quantity"))
            Row("Remaining") = CDbl(Move("Quantity"))
            mRows.Rows.Add(Row)
        Next
        Return True
    End Function

    ''' <summary>The day the stock is counted from: every movement and print up to the end date counts.</summary>
    Protected Shared ReadOnly Property Beginning() As GBDate
        Get
            Return New GBDate(New Date(1900, 1, 1))
        End Get
    End Property

    ''' <summary>Drops the rows whose Column holds a figure (the movements of a kind, or the prints).</summary>
    Protected Sub Drop(ByVal Column As String)
        For i As Integer = mRows.Rows.Count - 1 To 0 Step -1
            If Not IsDBNull(mRows.Rows(i)(Column)) Then mRows.Rows.RemoveAt(i)
        Next
    End Sub

    ''' <summary>An including criterion of the codes of the first column of Rows.</summary>
    Protected Shared Function PaperCriteria(ByVal Rows As DataTable) As GCollectionGCriteria
        Dim Criteria As New GCollectionGCriteria
        Dim C As New GCriteria
        C.Egality.Value = True
        C.Value.Value = String.Join(",", Rows.Rows.Cast(Of DataRow)().Select(Function(R) Text(R(0))))
        Criteria.Add(C)
        Return Criteria
    End Function

    Public Function Header(ByVal Company As GData.GCompany, ByVal SCompany As String, ByVal EndDate As GBDate) As Boolean
        HeaderStart(Company, SCompany, Nothing, EndDate)
        Return True
    End Function

    Public Function Edit(Optional ByVal Destination As Integer = 0) As Boolean
        Return Show(Nothing)
    End Function
End Class
