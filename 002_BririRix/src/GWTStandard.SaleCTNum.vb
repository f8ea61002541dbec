' Builds the SQL SELECT text for an export line whose rows are ticket sales carrying a CTNUM
' entry, and, when requested, the matching UPID entry. The builder walks the line's column list,
' adds one select item per column and flags the columns whose raw key must later be expanded into
' labels or categories. It also records which extra tables the columns need. It then adds the FROM
' tables, the join conditions, the date window and the limit filters. The finished text is
' returned through req; a False result means a column code was refused.
Imports GBasic
Imports GSelector
Imports GFreeTime
Imports GData

Partial Friend Class GWTStandard
	Implements GWTInterface



    ''' <summary>
    ''' Writes the query into req and returns True. Returns False on the first unsupported column
    ''' code, and req is then left part-built. WorkingDate selects which date column the
    ''' StartDate..EndDate window applies to.
    ''' </summary>
    Private Function MakeQuerySaleCTNum(ByRef Line As GLine, ByRef Limit As GLimit, ByRef WorkingDate As EWorkingDate, ByRef req As String) As Boolean


        Dim L As Short
        Dim ColExp As GColExp
        Dim SMI_UPID As Boolean
        Dim JoinCashState As Boolean
        Dim DateFormat As String

        ' Becomes True only when a UPID column is requested; it drives the second SaleMoreInfo
        ' alias and its joins.
        SMI_UPID = False

        ' Used only by the operation-day column, which formats SO.OperationDate with the
        ' platform's date format.
        DateFormat = GBasic.GBDate.StringFormatOfDate()

        'indique qu'une table supplémentraire a été ajouté
        '(indique si une cross table join était nécessaire)
        JoinCashState = (WorkingDate = EWorkingDate.EWDAccountingDate Or Limit.UseCriteria(ERefCriteria.ERCUser) Or Limit.UseCriteria(ERefCriteria.ERCCashDeskModel) Or Limit.UseCriteria(ERefCriteria.ERCCashDesk))

        'Construction de la requete sans les coupes
        'champs en partie fixe                                          
        req = "SELECT SO.TicketCompanyCode, SO.TicketCode, SO.TicketMinUnit, SO.ContractCustomerCode as CCCode"

        ' ColExpList is walked from index 1, and L becomes the Col suffix, so select items follow
        ' list order.
        For L = 1 To Line.ColExpList.Count
            ColExp = Line.ColExpList.Item(L)

            Select Case ColExp.RefInfo_Code
                'EXPORT TICKET
            Case ERefInfoCode.ERINumControlTicket : req = req & ", SO.NumControlTicket"
            ' Emits a compound key "company;code;usage", with the usage cast to text. The flag on
            ' ColExp marks this key for expansion instead of showing it as is.
            Case ERefInfoCode.ERI_Ticket_SD_CustomerType : req = req & ", SO.TicketCompanyCode + ';' + SO.TicketCode + ';' +" & GB.SQLConverter.GCStr(GA.BaseType, "SO.TicketUsage") : ColExp.NeedExpandSDCustomerType = True
            Case ERefInfoCode.ERI_Ticket_SD_Validity : req = req & ", SO.TicketCompanyCode + ';' + SO.TicketCode + ';' +" & GB.SQLConverter.GCStr(GA.BaseType, "SO.TicketUsage") : ColExp.NeedExpandSDValidity = True

            ' All three currency codes read the same column. Only the alpha and label variants are
            ' flagged for expansion; the plain code is shown raw.
            Case ERefInfoCode.ERI_Currency_Code, ERefInfoCode.ERI_Currency_CodeAlpha, ERefInfoCode.ERI_Currency_Label : req = req & ", SO.CurrencyCode" : ColExp.NeedExpandCurrency = ColExp.RefInfo_Code <> ERefInfoCode.ERI_Currency_Code


            ' Prefixes the quantity to the ticket key, e.g. "3;company;code;usage", so expansion
            ' has both the count and the ticket identity.
            Case ERefInfoCode.ERI_NbRefUnit, ERefInfoCode.ERI_NbTicketRefUnit : req = req & ", " & GB.SQLConverter.GCStr(GA.BaseType, "SO.TicketQuantity") & " + ';' + SO.TicketCompanyCode +';' + SO.TicketCode + ';' +" & GB.SQLConverter.GCStr(GA.BaseType, "SO.TicketUsage") : ColExp.NeedExpandNbRefUnit = True

                'EXPORT CTNUM / UPID
            Case ERefInfoCode.ERI_Ticket_CTNUM : req = req & ", SMI1.Info"
            ' Same CTNUM value as the plain column, but flagged so a Luhn key is derived from it.
            Case ERefInfoCode.ERI_Ticket_CTNUM_LuhnKey : req = req & ", SMI1.Info" : ColExp.NeedExpandLuhnKey = True
            ' Uses the SMI2 alias, so it also sets SMI_UPID, which makes SMI2 exist in FROM and
            ' WHERE.
            Case ERefInfoCode.ERI_Ticket_UPID : SMI_UPID = True : req = req & ", SMI2.Info"
                'pour compatibilité avec version antérieure
            Case ERefInfoCode.ERIQuantity, ERefInfoCode.ERI_MoreInfo_Quantity : req = req & ", SMI1.Quantity"


            ' Offsets the sale's control number by the row's position: NumControlTicket 500 with
            ' NumOrder 3 gives 502. The row with NumOrder 1 gives 500 itself.
            Case ERefInfoCode.ERI_Ticket_NumControl : req = req & ", SO.NumControlTicket+SMI1.NumOrder-1"

            Case ERefInfoCode.ERI_Ticket_NumFirstTicket : req = req & ", SO.NumFirstTicket"

            Case ERefInfoCode.ERI_Order_Code : req = req & ", SO.OrderCode"
            Case ERefInfoCode.ERI_Client_Code : req = req & ", SO.ClientCode"
            Case ERefInfoCode.ERI_Ticket_DiscountRate : req = req & ", SO.DiscountRate"


            Case ERefInfoCode.ERI_Ticket_Usage : req = req & ", SO.TicketUsage"
            ' Ticket code followed by the usage padded to two digits: code "AB" with usage 5 gives
            ' "AB" + Right("005",2) = "AB05". A usage of 123 keeps only "23".
            Case ERefInfoCode.ERI_Ticket_UsageCode : req = req & "," & GB.SQLConverter.GTrim(GA.BaseType, "SO.TicketCode") : req = req & "+ Right('00'+" & GB.SQLConverter.GTrim(GA.BaseType, GB.SQLConverter.GCStr(GA.BaseType, "SO.TicketUsage")) & ",2)"

            Case ERefInfoCode.ERI_Ticket_MinUnit : req = req & ", SO.TicketMinUnit"
            Case ERefInfoCode.ERI_Ticket_ShortCode : req = req & ", SO.TicketCode"
            ' Concatenates the trimmed ticket code and min unit into one string, with no
            ' separator.
            Case ERefInfoCode.ERI_Ticket_FullCode : req = req & "," & GB.SQLConverter.GTrim(GA.BaseType, "SO.TicketCode") : req = req & "+" & GB.SQLConverter.GTrim(GA.BaseType, GB.SQLConverter.GCStr(GA.BaseType, "SO.TicketMinUnit"))

            Case ERefInfoCode.ERI_MainInternalRef : req = req & ", SO.MSaleOperation_InternalRef"
            Case ERefInfoCode.ERI_OperationType : req = req & ", SO.OperationType"

            Case ERefInfoCode.ERI_CashState_InternalRef : req = req & ", SO.CashState_InternalRef"
            Case ERefInfoCode.ERI_InternalRef : req = req & ", SO.InternalRef"

            Case ERefInfoCode.ERIOperationDate : req = req & ", SO.OperationDate"
            Case ERefInfoCode.ERIOperationDateDay : req = req & ", " & GB.SQLConverter.GFormatDate(GA.BaseType, "SO.OperationDate", DateFormat)

            Case ERefInfoCode.ERI_Ticket_StartValidityDate : req = req & ", SO.StartValidityDate"
            Case ERefInfoCode.ERI_Ticket_EndValidityDate : req = req & ", SO.EndValidityDate"

            Case ERefInfoCode.ERI_Ticket_Price : req = req & ", SO.TicketPrice"
            Case ERefInfoCode.ERIVoucher : req = req & ", SO.Voucher"
            Case ERefInfoCode.ERIPriceGroupCode : req = req & ", SO.PriceGroupCode"

            ' The four category columns share one ticket key and one expansion flag.
            Case ERefInfoCode.ERIProductType, ERefInfoCode.ERICustomerType, ERefInfoCode.ERIUnit, ERefInfoCode.ERIDuration : req = req & ", SO.TicketCompanyCode + ';' + SO.TicketCode + ';' +" & GB.SQLConverter.GCStr(GA.BaseType, "SO.TicketUsage") : ColExp.NeedExpandCategory = True


            ' Every CS column forces the CashState join, whatever the working date.
            Case ERefInfoCode.ERICompanyCode : req = req & ", CS.CompanyCode" : JoinCashState = True
            Case ERefInfoCode.ERIPositionNumber : req = req & ", CS.PositionNumber" : JoinCashState = True
            Case ERefInfoCode.ERIUserCode : req = req & ", CS.UserCode" : JoinCashState = True

            Case ERefInfoCode.ERICashDeskModel_Code : req = req & ", CS.CashDeskModelCode" : JoinCashState = True
            Case ERefInfoCode.ERICashDesk_Code : req = req & ", CS.CashDeskCode" : JoinCashState = True

            ' Label is built from company + code + min unit and resolved through the expansion
            ' flag.
            Case ERefInfoCode.ERI_Ticket_Label : req = req & ", " & GB.SQLConverter.GTrim(GA.BaseType, "SO.TicketCompanyCode") : req = req & "+" & GB.SQLConverter.GTrim(GA.BaseType, "SO.TicketCode") : req = req & "+" & GB.SQLConverter.GTrim(GA.BaseType, GB.SQLConverter.GCStr(GA.BaseType, "SO.TicketMinUnit")) : ColExp.NeedExpandTs = True

            Case ERefInfoCode.ERITicketAccGroup_Code : req = req & "," & GB.SQLConverter.GTrim(GA.BaseType, "SO.TicketCode") : req = req & "+" & GB.SQLConverter.GTrim(GA.BaseType, GB.SQLConverter.GCStr(GA.BaseType, "SO.TicketMinUnit")) : ColExp.NeedExpandAccs = True
            Case ERefInfoCode.ERITicketTypeGroup_Code : req = req & "," & GB.SQLConverter.GTrim(GA.BaseType, "SO.TicketCode") : req = req & "+" & GB.SQLConverter.GTrim(GA.BaseType, GB.SQLConverter.GCStr(GA.BaseType, "SO.TicketMinUnit")) : ColExp.NeedExpandTTypes = True

            Case ERefInfoCode.ERITaxRate : req = req & ", SO.RateTax"


            ' Running line numbers are selected as a constant 1 per row.
            Case ERefInfoCode.ERI_RunningTableExp_LineNum, ERefInfoCode.ERI_RunningExport_LineNum, ERefInfoCode.ERI_RunningBatch_LineNum : req = req & ", 1"


            ' The amount columns are per unit: dividing by ABS(quantity) keeps the sign of Amount.
            ' For example, Amount -30 with quantity -3 gives -10.
            Case ERefInfoCode.ERIAmountHT : req = req & ", (SO.Amount-SO.TaxAmount) / ABS(SO.TicketQuantity)"
            ' Extracts the tax included in a gross amount. Rate 20 and Amount 120 give 20*120/120
            ' = 20, which is then divided per unit.
            Case ERefInfoCode.ERITaxAmount : req = req & ", (SO.RateTax*SO.Amount/(100+SO.RateTax)) / ABS(SO.TicketQuantity)"
            Case ERefInfoCode.ERIAmount, ERefInfoCode.ERISecondAmount : req = req & ", SO.Amount / ABS(SO.TicketQuantity)"
            Case ERefInfoCode.ERIAccountingDate, ERefInfoCode.ERIAccountingDayNumber : req = req & ", CS.AccountingDate" : JoinCashState = True
                'REF CUSTOMER CONTRACT
            Case ERefInfoCode.ERI_CC_TaxID, ERefInfoCode.ERI_CC_Code, ERefInfoCode.ERI_CC_Name, ERefInfoCode.ERI_CC_Address1, ERefInfoCode.ERI_CC_Address2, ERefInfoCode.ERI_CC_Address3, ERefInfoCode.ERI_CC_PostCode, ERefInfoCode.ERI_CC_Country, ERefInfoCode.ERI_CC_Town, ERefInfoCode.ERI_CC_TelephonNumber, ERefInfoCode.ERI_CC_FaxNumber, ERefInfoCode.ERI_CC_Mail, ERefInfoCode.ERI_CC_Comment, ERefInfoCode.ERI_CC_Contract_Code, ERefInfoCode.ERI_CC_Nationality, ERefInfoCode.ERI_CC_DateOfPayment, ERefInfoCode.ERI_CC_BillingPeriod, ERefInfoCode.ERI_CC_UpdateDate, ERefInfoCode.ERI_CC_DefaultPayment, ERefInfoCode.ERI_CC_DateOfPaymentType, ERefInfoCode.ERI_CC_IBAN_Num, ERefInfoCode.ERI_CC_IBAN_Label, ERefInfoCode.ERI_CC_BAddress1, ERefInfoCode.ERI_CC_BAddress2, ERefInfoCode.ERI_CC_BAddress3, ERefInfoCode.ERI_CC_BPostCode, ERefInfoCode.ERI_CC_BTown, ERefInfoCode.ERI_CC_BCountry, ERefInfoCode.ERI_CC_ContactName, ERefInfoCode.ERI_CC_ContactSurname, ERefInfoCode.ERI_CC_InsertDate, ERefInfoCode.ERI_CC_ExternRef, ERefInfoCode.ERI_CC_ContactJob, ERefInfoCode.ERI_CC_BContactName, ERefInfoCode.ERI_CC_BTelephonNumber, ERefInfoCode.ERI_CC_BFaxNumber, ERefInfoCode.ERI_CC_BMail, ERefInfoCode.ERI_CC_IBAN_BankName, ERefInfoCode.ERI_CC_IBAN_BankBIC, ERefInfoCode.ERI_CC_IBAN_BankAddress1, ERefInfoCode.ERI_CC_IBAN_BankAddress2, ERefInfoCode.ERI_CC_IBAN_BankPostCode, ERefInfoCode.ERI_CC_IBAN_BankTown, ERefInfoCode.ERI_CC_IBAN_BankCountry, ERefInfoCode.ERI_CC_ActivityCode, ERefInfoCode.ERI_CC_LegalStatus, ERefInfoCode.ERI_CC_Contract_Type
                ' Every customer-contract field selects only the contract customer code. All
                ' except the code itself are flagged so the other fields are looked up from it.
                req = req & ", SO.ContractCustomerCode" : If ColExp.RefInfo_Code <> ERefInfoCode.ERI_CC_Code Then ColExp.NeedExpandCC = True

            ' These codes add nothing to the select list in this query.
            Case ERefInfoCode.ERI_VersionG7 'Rien on est déjà en VERSION 7
            Case ERefInfoCode.ERIFixedDate, ERefInfoCode.ERIFixedNumber, ERefInfoCode.ERIFixedText, ERefInfoCode.ERISeparator, ERefInfoCode.ERINumCounter
            Case ERefInfoCode.ERIStartDate, ERefInfoCode.ERIEndDate, ERefInfoCode.ERIStartRunDate
            Case ERefInfoCode.ERI_Season_Code, ERefInfoCode.ERI_Season_Label, ERefInfoCode.ERI_Season_StartDate, ERefInfoCode.ERI_Season_EndDate
            Case ERefInfoCode.ERI_RunningBatch_Code, ERefInfoCode.ERI_RunningBatch_Label, ERefInfoCode.ERI_RunningBatch_UserCode, ERefInfoCode.ERI_RunningExport_Code, ERefInfoCode.ERI_RunningExport_Label, ERefInfoCode.ERI_RunningTableExp_Code, ERefInfoCode.ERI_RunningTableExp_Label
            Case ERefInfoCode.ERI_MainCurrency_Code, ERefInfoCode.ERI_MainCurrency_CodeAlpha, ERefInfoCode.ERI_MainCurrency_Label
            Case ERefInfoCode.ERI_RunningExportNumOrder, ERefInfoCode.ERI_RunningTableExpNumOrder
            ' Any other code is reported at Info level with the column's message text. The method
            ' then returns False at once.
            Case Else : GGlobal.GGEXPI.Error.InitWithString(GGlobal.MMsg.GetGlobalErrMessage(ERunGlobalErrMsg.ERGEMFieldNotValid, True), EErrorLevel.Info, "GWTStandard", "MakeQuerySale", GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDRefInfo, ColExp.RefInfo_Code), "", 0, "") : Return False
            End Select

            ' Only database-backed columns get the alias, e.g. the third list entry becomes "as
            ' Col3". The four fixed leading columns are not aliased.
            If GGlobal.MRefInfo.IsDBRefInfo(ColExp.RefInfo_Code) Then req = req & " as Col" & L
        Next L

        ' Tables are listed with commas, and every join condition is placed in the WHERE clause.
        req = req & " FROM SaleOperation AS SO"
        req = req & ", SaleMoreInfo as SMI1"
        If SMI_UPID Then req = req & ", SaleMoreInfo as SMI2"
        ' CS is added when the accounting date, a user, cash-desk or cash-desk-model criterion, or
        ' any CS column needs it. This keeps the CS filters below valid.
        If JoinCashState Then req = req & ", CashState as CS"

        'Jointures --------------------------------------------------------------------------------------

        'présélection des documents

        req = req & " WHERE SO.CompanyCode" & Line.CompanyCode.VBtoSQLEgal

        'join opération de caisse
        If JoinCashState Then
            ' Ties the sale to its cash operation through the company and the cash-state
            ' reference.
            req = req & " AND CS.CompanyCode=SO.CompanyCode"
            req = req & " AND CS.InternalRef=SO.CashState_InternalRef"
        End If

        ' SMI1 must match on all three sale keys. This is an inner join, so sales without a CTNUM
        ' entry produce no rows.
        req = req & " AND SO.CompanyCode = SMI1.SaleOperation_CompanyCode"
        req = req & " AND SO.CashState_InternalRef = SMI1.SaleOperation_CashStateRef"
        req = req & " AND SO.InternalRef = SMI1.SaleOperation_InternalRef"

        ' NumOrder pairs each CTNUM row with the UPID row at the same position. Without it, a sale
        ' with n entries of each would produce n×n rows.
        If SMI_UPID Then
            req = req & " AND SO.CompanyCode = SMI2.SaleOperation_CompanyCode"
            req = req & " AND SO.CashState_InternalRef = SMI2.SaleOperation_CashStateRef"
            req = req & " AND SO.InternalRef = SMI2.SaleOperation_InternalRef"
            req = req & " AND SMI1.NumOrder=SMI2.NumOrder"
        End If

        ' Both bounds are inclusive. Any other WorkingDate adds no date window.
        Select Case WorkingDate
            Case EWorkingDate.EWDAccountingDate
                req = req & " AND CS.AccountingDate>=" & StartDate.DateTimeVBtoSQL(GA.BaseType)
                req = req & " AND CS.AccountingDate<=" & EndDate.DateTimeVBtoSQL(GA.BaseType)
            Case EWorkingDate.EWDOperationDate
                req = req & " AND SO.OperationDate>=" & StartDate.DateTimeVBtoSQL(GA.BaseType)
                req = req & " AND SO.OperationDate<=" & EndDate.DateTimeVBtoSQL(GA.BaseType)
        End Select

        ' Restricts SMI1 to CTNUM entries, giving one result row per CTNUM entry of a sale.
        req = req & " AND SMI1.MoreInfoCode" & (New GBasic.GBString("CTNUM")).VBtoSQLEgal()
        If SMI_UPID Then req = req & " AND SMI2.MoreInfoCode" & (New GBasic.GBString("UPID")).VBtoSQLEgal()
        ' The limit fragments are appended after the fixed conditions, each on its own column.
        req = req & Limit.MakeQueryLimitNumeric(ERefCriteria.ERCStartValidityDate, "SO.StartValidityDate", GA.BaseType)
        req = req & Limit.MakeQueryLimitNumeric(ERefCriteria.ERCEndValidityDate, "SO.EndValidityDate", GA.BaseType)
        req = req & Limit.MakeQueryLimitNumeric(ERefCriteria.ERCTicketPrice, "SO.TicketPrice", GA.BaseType)
        req = req & Limit.MakeQueryLimit(ERefCriteria.ERCSaleOperationType, "SO.OperationType")

        ' These CS filters match the criteria that set JoinCashState, so the CS alias is present
        ' when they are used.
        req = req & Limit.MakeQueryLimit(ERefCriteria.ERCCashDesk, "CS.CashDeskCode")
        req = req & Limit.MakeQueryLimit(ERefCriteria.ERCCashDeskModel, "CS.CashDeskModelCode")
        req = req & Limit.MakeQueryLimit(ERefCriteria.ERCUser, "CS.UserCode")
        req = req & Limit.MakeQueryLimit(ERefCriteria.ERCPriceGroup, "SO.PriceGroupCode")
        ' Contract customer and voucher use the null-aware limit variant.
        req = req & Limit.MakeQueryLimitWithNull(ERefCriteria.ERCContractCustomerCode, "SO.ContractCustomerCode")

        req = req & Limit.MakeQueryTicketLimit(GA.BaseType)
        req = req & Limit.MakeQueryLimitBoolean(ERefCriteria.ERCSaleDeposit, "SO.Deposit", GA.BaseType)
        req = req & Limit.MakeQueryLimitWithNull(ERefCriteria.ERCVoucher, "SO.Voucher")

        ' Reached only after every column code was accepted.
        Return True

    End Function


End Class
