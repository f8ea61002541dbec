' Serves ticket data to the automat: main and link ticket prices from a price group, the ticket
' codes a price group offers at the current cash desk model, localized ticket labels, and the
' sellable price categories. Link ticket prices are cached in collPriceLinkTicket by date, group,
' ticket and usage, failures included, so repeated link lookups skip the database until
' ResetCollPriceLinkTicket drops the cache. Ticket and price group queries read the TmpCDMTicket
' and TmpCDMPriceGroup tables, filtered by the cash desk model in GGlobal.UI.
Imports GBasic
Imports GData
Imports System.Windows.Forms


'La recherche des linktickets fait beaucoup de select Ticket group....sans jointures
'-> trop.....
'Ce n'est pas dû à GMTicket
'Nous rajoutons un cache

Friend Class GMTicket

    Private collCautions As New GData.GCollectionGTicket
    Private collPriceLinkTicket As New GCollectionDouble

    Sub New()

    End Sub
    Public Sub ResetCollPriceLinkTicket()
        ' Replaces the cache rather than clearing it; later link lookups go back to
        ' FindPriceWithDate.
        collPriceLinkTicket = New GCollectionDouble
    End Sub

    Public Function FindPriceMainTicket(ByVal priceGroup As GPriceGroup, ByVal ticket As GTicket, ByVal usage As Short, ByVal startValidityDate As GBDate, ByRef price As Decimal) As Boolean

        Dim LPrice As New GBDouble

        ' Main tickets are priced in the main currency and never go through the cache; the last
        ' argument differs from the link lookup, which passes False.
        FindPriceMainTicket = priceGroup.FindPriceWithDate(ticket, usage, UpgradeSupport.GD.MainCurrency.Code, startValidityDate, LPrice, True)
        price = New Decimal(LPrice.Value)

    End Function
    Public Function FindPriceLinkTicket(ByVal PriceGroup As GPriceGroup, ByVal Ticket As GTicket, ByVal Usage As Short, ByVal DateVal As GBDate, ByRef price As Decimal) As Boolean
        Dim DPrice As New GBDouble
        Dim strKey As String
        Dim result As Boolean
        ' Key is the date text, the group code, "_", the ticket code, "_" and the usage, e.g. group
        ' "G1", ticket "T5", usage 2 gives the date text followed by "G1_T5_2".
        strKey = DateVal.Value & PriceGroup.Code.Value & "_" & Ticket.Code.Value & "_" & Usage
        ' A missing key raises an error, which On Error Resume Next turns into a non-zero Err
        ' number; that is how a cache miss is detected.
        On Error Resume Next
        DPrice.Value = collPriceLinkTicket.Item(strKey)

        result = (Err().Number = 0)

        On Error GoTo 0
        If result = True Then
            ' A cached -1 records an earlier failed lookup: the function then returns False and
            ' leaves price as the caller passed it.
            If DPrice.Value >= 0 Then
                price = New Decimal(DPrice.Value)
                FindPriceLinkTicket = True
            End If
        Else
            result = PriceGroup.FindPriceWithDate(Ticket, Usage, UpgradeSupport.GD.MainCurrency.Code, DateVal, DPrice, False)

            ' Failures are cached as -1 so a missing price is not looked up again; on this first
            ' failure price is still set, to -1.
            If result = False Then DPrice.Value = -1
            collPriceLinkTicket.Add(DPrice.Value, strKey)
            price = New Decimal(DPrice.Value)
            FindPriceLinkTicket = result
        End If
    End Function

    Public Function LoadTickets(ByVal ThePriceGroup As GPriceGroup, ByRef collTickets As GCollectionString) As Boolean

        Dim SQL As String

        ' An empty group code means no ticket group restricts the list: every ticket of the cash
        ' desk model for the group's company is returned.
        If ThePriceGroup.Group_Code.Value = "" Then
            'All the PriceGroup reserved system CashDeskModel 
            SQL = " SELECT Ticket_Code, Ticket_Usage"
            SQL = SQL & " FROM TmpCDMTicket "
            SQL = SQL & " WHERE Ticket_CompanyCode" & ThePriceGroup.CompanyCode.VBtoSQLEgal
            SQL = SQL & " AND CashDeskModel_CompanyCode" & GGlobal.UI.CashDeskModel.CompanyCode.VBtoSQLEgal
            SQL = SQL & " AND CashDeskModel_Code" & GGlobal.UI.CashDeskModel.Code.VBtoSQLEgal
            ' Only rows whose usage equals the min unit are kept, so the usage in each key is the
            ' ticket's min unit.
            SQL = SQL & " AND Ticket_Usage = Ticket_MinUnit"
            SQL = SQL & " ORDER BY Ticket_Code, Ticket_Usage"
        Else
            SQL = " SELECT TmpCDMTicket.Ticket_Code , TmpCDMTicket.Ticket_CompanyCode, TmpCDMTicket.Ticket_MinUnit, TmpCDMTicket.Ticket_Usage"
            SQL = SQL & " FROM TmpCDMTicket,GroupTicket"
            ' In DTA mode the Ticket table is joined in to exclude tickets used for stock.
            If GGlobal.bDTAMode Then SQL = SQL & ",Ticket"
            SQL = SQL & " WHERE TmpCDMTicket.Ticket_CompanyCode" & ThePriceGroup.CompanyCode.VBtoSQLEgal
            SQL = SQL & " AND GroupTicket.Group_Type" & ThePriceGroup.Group_Type.VBtoSQLEgal
            SQL = SQL & " AND GroupTicket.Group_Code" & ThePriceGroup.Group_Code.VBtoSQLEgal
            SQL = SQL & " AND GroupTicket.Ticket_Code=TmpCDMTicket.Ticket_Code "
            SQL = SQL & " AND GroupTicket.Ticket_MinUnit=TmpCDMTicket.Ticket_MinUnit"
            SQL = SQL & " AND GroupTicket.CompanyCode=TmpCDMTicket.Ticket_CompanyCode"
            SQL = SQL & " AND TmpCDMTicket.CashDeskModel_CompanyCode" & GGlobal.UI.CashDeskModel.CompanyCode.VBtoSQLEgal
            SQL = SQL & " AND TmpCDMTicket.CashDeskModel_Code" & GGlobal.UI.CashDeskModel.Code.VBtoSQLEgal
            SQL = SQL & " AND TmpCDMTicket.Ticket_Usage = TmpCDMTicket.Ticket_MinUnit"
            If GGlobal.bDTAMode Then
                SQL = SQL & " AND Ticket.Code=TmpCDMTicket.Ticket_Code"
                SQL = SQL & " AND Ticket.MinUnit=TmpCDMTicket.Ticket_MinUnit"
                SQL = SQL & " AND Ticket.CompanyCode=TmpCDMTicket.Ticket_CompanyCode"
                SQL = SQL & " AND Ticket.UsedForStock=False"
            End If
            SQL = SQL & " ORDER BY TmpCDMTicket.Ticket_Code, TmpCDMTicket.Ticket_Usage"
        End If
        ' The load time is traced at debug level together with the price group code.
        Dim beginTime As DateTime = DateTime.Now
        Dim result As Boolean = LoadTicketsWithReq(SQL, collTickets)
        GGlobal.Trace(GBasicCS.TraceLevel.Debug, "LoadTicketsWithReq <{0}> : {1:F0} ms", _
                            ThePriceGroup.Code.Value, DateTime.Now.Subtract(beginTime).TotalMilliseconds)

        Return result


    End Function
    Private Function LoadTicketsWithReq(ByVal req As String, ByRef collTickets As GCollectionString) As Boolean

        Dim rs As GMDBResultSet = Nothing
        Dim cneTicket As New GBString
        Dim StringKey As String

        ' The caller's collection is replaced before the query runs, so on failure it is empty
        ' rather than holding an older list.
        collTickets = New GCollectionString
        If Not UpgradeSupport.GD.ExecuteQueryWithResultNoNbr(req, rs) Then
            GGlobal.LogGError("LoadTicketsWithReq")
            Return False
        End If

        While Not rs.EOF
            cneTicket.SQLToVB(rs.rdoColumns("Ticket_Code"))
            ' Key is the ticket code followed directly by the usage; for example, "AB" and 2 give
            ' "AB2". The key is also the stored value.
            StringKey = cneTicket.Value & CType(rs.rdoColumns("Ticket_Usage").Value, Short)

            collTickets.Add(StringKey, StringKey)
            rs.MoveNext()
        End While
        rs.Close()

        Return True

    End Function
    Public Function FindILabel(ByVal lang As GDeclaration.ELanguageAutomat, ByVal Ticket As GTicket) As String
        ' La méthode normale suffit à l'automate
        Dim label As GLabelView = GData.GTicket.FindBestLabel(Ticket, GGlobal.ConvertLanguageToGData(lang))
        ' Outside DTA mode a "|" in the label becomes a line break for display.
        If Not GGlobal.bDTAMode Then
            label.Label = label.Label.Replace("|", vbCrLf)
        End If
        Return label.Label
    End Function
    Function LoadCashDeskModelPriceCategories(ByVal context As GDeclaration.EContext) As List(Of GPriceCategory)

        Dim PriceGroupCode As GBasic.GBString
        Dim PriceGroup As GData.GPriceGroup
        Dim result As List(Of GPriceCategory) = New List(Of GPriceCategory)
        Dim SQL As String
        Dim rs As GMDBResultSet = Nothing

        SQL = "SELECT PriceGroup_Code"
        SQL = SQL & " FROM TmpCDMPriceGroup"
        SQL = SQL & " WHERE PriceGroup_CompanyCode" & GGlobal.UI.CompanyCode.VBtoSQLEgal
        SQL = SQL & " AND PriceGroup_Code" & UpgradeSupport.GD.ReservedPriceGroup.VBtoSQLDiff
        SQL = SQL & " AND PriceGroup_Sale=" & New GBasic.GBBoolean(True).VBtoSQL(UpgradeSupport.GD.BaseType)
        SQL = SQL & " AND CashDeskModel_CompanyCode" & GGlobal.UI.CashDeskModel.CompanyCode.VBtoSQLEgal
        SQL = SQL & " AND CashDeskModel_Code" & GGlobal.UI.CashDeskModel.Code.VBtoSQLEgal
        'Select each pricegroup available for this companycode and cashdeskmodel and not the reserved pricegroup (FREE,...).
        If Not (UpgradeSupport.GD.ExecuteQueryWithResultNoNbr(SQL, rs)) Then
            Return Nothing
        End If

        While Not rs.EOF()
            PriceGroupCode = New GBString(CStr(rs.rdoColumns("PriceGroup_Code").Value))

            PriceGroup = New GData.GPriceGroup()
            If Not UpgradeSupport.GD.FindPriceGroup(GGlobal.UI.CompanyCode, PriceGroupCode, PriceGroup) Then
                rs.Close()
                Return Nothing
            End If
            ' Groups that are found but not enabled for sale by GDTA are skipped silently.
            If GDTA.IsPriceGroupSaleEnabled(PriceGroup) Then
                result.Add(New GPriceCategory(context, Nothing, PriceGroup))
            End If
            rs.MoveNext()
        End While

        rs.Close()

        Return result
    End Function

End Class
