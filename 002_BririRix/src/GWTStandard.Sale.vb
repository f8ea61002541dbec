' Builds the SQL text that reads sale operations for one export line, returning it through req and
' reporting success as the Boolean result. The column loop runs first because it decides two
' things the FROM and WHERE clauses depend on: whether CashState (CS) and SaleMoreInfo (SMI) must
' be joined, and which NeedExpand flags to set on each column expression. Those flags mark columns
' whose selected value is a composite key rather than the final text. After the columns come the
' tables, the join conditions, the working-date period and then each Limit criterion, all appended
' as AND clauses. An unsupported column code stops the build with an error and returns False.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic

Partial Class GWTStandard
    Implements GWTInterface

    ' **************************************************************
    ' Purpose: Build the query for the given criterias and Sale information
    ' Inputs: Line: Line definition
    '         Limit: Criterias to apply
    '         WorkingDate: Date used to select the period
    ' Outputs:
    '         req: request to execute
    ' Before: True if request Ok
    ' After:
    ' **************************************************************
    Private Function MakeQuerySale(ByRef Line As GLine, ByRef Limit As GLimit, ByRef WorkingDate As GDeclaration.EWorkingDate, ByRef req As String) As Boolean
        Dim i As Short
        Dim CashStateNeeded As Boolean
        Dim MoreInfoNeeded As Boolean
        Dim ColExp As GColExp
        ' Read once and used only when a column asks for the operation date formatted as a day.
        Dim sFormat As String = GBasic.GBDate.StringFormatOfDate

        ' CashState must be joined before the loop whenever a filter will reference CS. The
        ' accounting-date period below tests CS.AccountingDate, and the user, cash desk model and
        ' cash desk criteria test CS columns. The loop can only turn this flag on, never off.
        CashStateNeeded = (WorkingDate = GDeclaration.EWorkingDate.EWDAccountingDate) Or Limit.UseCriteria(GDeclaration.ERefCriteria.ERCUser) Or Limit.UseCriteria(GDeclaration.ERefCriteria.ERCCashDeskModel) Or Limit.UseCriteria(GDeclaration.ERefCriteria.ERCCashDesk)

        ' These four columns lead every query, so the per-line columns begin at the fifth
        ' position. The contract customer code is selected under the alias CCCode.
        req = "SELECT SO.TicketCompanyCode, SO.TicketCode, SO.TicketMinUnit, SO.ContractCustomerCode as CCCode"

        ' The loop is 1-based and i serves both as the index into ColExpList and as the number in
        ' the ColN alias. For example, the third column becomes "... as Col3".
        For i = 1 To Line.ColExpList.Count
            ColExp = Line.ColExpList.Item(i)
            Select Case ColExp.RefInfo_Code

                Case GDeclaration.ERefInfoCode.ERINumControlTicket
                    req = req & ", SO.NumControlTicket"

                Case GDeclaration.ERefInfoCode.ERI_Ticket_SD_CustomerType
                    ' Selects the composite key "company;ticket;usage", built from the GCStr
                    ' expression of TicketUsage, for example "C1;T9;3". It also flags the column
                    ' for customer-type expansion. The validity and category cases below select
                    ' the same key and differ only in the flag they set.
                    req = req & ", SO.TicketCompanyCode + ';' + SO.TicketCode + ';' +"
                    req = req & GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "SO.TicketUsage")
                    ColExp.NeedExpandSDCustomerType = True

                Case GDeclaration.ERefInfoCode.ERI_Ticket_SD_Validity
                    req = req & ", SO.TicketCompanyCode + ';' + SO.TicketCode + ';' +"
                    req = req & GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "SO.TicketUsage")
                    ColExp.NeedExpandSDValidity = True

                Case GDeclaration.ERefInfoCode.ERI_Currency_Code, GDeclaration.ERefInfoCode.ERI_Currency_CodeAlpha, GDeclaration.ERefInfoCode.ERI_Currency_Label
                    req = req & ", SO.CurrencyCode"
                    ' Only the alpha code and the label need expansion. The plain currency code is
                    ' read straight from SO.CurrencyCode.
                    ColExp.NeedExpandCurrency = Not (ColExp.RefInfo_Code = GDeclaration.ERefInfoCode.ERI_Currency_Code)

                Case GDeclaration.ERefInfoCode.ERI_NbRefUnit, GDeclaration.ERefInfoCode.ERI_NbTicketRefUnit
                    ' Puts the quantity in front of the usual key, for example quantity 2 gives
                    ' "2;C1;T9;3". This lets the reference-unit count be expanded from a single
                    ' selected value.
                    req = req & ", " & GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "SO.TicketQuantity") & " + ';' + SO.TicketCompanyCode +';' + SO.TicketCode + ';' +"
                    req = req & GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "SO.TicketUsage")
                    ColExp.NeedExpandNbRefUnit = True

                Case GDeclaration.ERefInfoCode.ERI_MoreInfo_Quantity
                    req = req & ", SMI.Quantity"
                    ' Any SMI column sets MoreInfoNeeded. That adds SaleMoreInfo to FROM, adds its
                    ' three-key join and adds its two criteria further down.
                    MoreInfoNeeded = True
                Case GDeclaration.ERefInfoCode.ERI_MoreInfo_NumOrder
                    req = req & ", SMI.NumOrder"
                    MoreInfoNeeded = True
                Case GDeclaration.ERefInfoCode.ERI_MoreInfo_Code
                    req = req & ", SMI.MoreInfoCode"
                    MoreInfoNeeded = True
                Case GDeclaration.ERefInfoCode.ERI_MoreInfo_Info
                    req = req & ", SMI.Info"
                    MoreInfoNeeded = True

                Case GDeclaration.ERefInfoCode.ERI_Ticket_NumFirstTicket
                    req = req & ", SO.NumFirstTicket"

                Case GDeclaration.ERefInfoCode.ERI_Order_Code
                    req = req & ", SO.OrderCode"
                Case GDeclaration.ERefInfoCode.ERITransactionCode
                    req = req & ", SO.TransactionCode"
                Case GDeclaration.ERefInfoCode.ERI_Client_Code
                    req = req & ", SO.ClientCode"

                Case GDeclaration.ERefInfoCode.ERI_Ticket_DiscountRate
                    req = req & ", SO.DiscountRate"

                Case GDeclaration.ERefInfoCode.ERI_Ticket_Usage
                    req = req & ", SO.TicketUsage"
                Case GDeclaration.ERefInfoCode.ERI_Ticket_UsageCode
                    ' Concatenates the trimmed ticket code with the usage left-padded to two
                    ' digits. For example, code "ABC" with usage 5 gives Right('005',2) = "05", so
                    ' the result is "ABC05". A usage of 123 would keep only "23".
                    req = req & "," & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "SO.TicketCode")
                    req = req & "+ Right('00'+"
                    req = req & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "SO.TicketUsage"))
                    req = req & ",2)"
                Case GDeclaration.ERefInfoCode.ERI_Ticket_MinUnit
                    req = req & ", SO.TicketMinUnit"
                Case GDeclaration.ERefInfoCode.ERI_Ticket_ShortCode
                    req = req & ", SO.TicketCode"
                Case GDeclaration.ERefInfoCode.ERI_Ticket_FullCode
                    ' Ticket code followed directly by the min unit, both trimmed, with no
                    ' separator. Code "ABC" and min unit 1 give "ABC1".
                    req = req & "," & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "SO.TicketCode")
                    req = req & "+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "SO.TicketMinUnit"))

                Case GDeclaration.ERefInfoCode.ERI_MainInternalRef
                    req = req & ", SO.MSaleOperation_InternalRef"
                Case GDeclaration.ERefInfoCode.ERI_OperationType
                    req = req & ", SO.OperationType"
                Case GDeclaration.ERefInfoCode.ERI_CashState_InternalRef
                    req = req & ", SO.CashState_InternalRef"
                Case GDeclaration.ERefInfoCode.ERI_InternalRef
                    req = req & ", SO.InternalRef"

                Case GDeclaration.ERefInfoCode.ERIOperationDate
                    req = req & ", SO.OperationDate"
                Case GDeclaration.ERefInfoCode.ERIOperationDateDay
                    ' Formats OperationDate on the database side with the date format read at the
                    ' start of the method.
                    req = req & ", " & GBasicGBGlobal_definst.GB.SQLConverter.GFormatDate(GAccountGAGlobal_definst.GA.BaseType, "SO.OperationDate", sFormat)
                Case GDeclaration.ERefInfoCode.ERI_Ticket_StartValidityDate
                    req = req & ", SO.StartValidityDate"
                Case GDeclaration.ERefInfoCode.ERI_Ticket_EndValidityDate
                    req = req & ", SO.EndValidityDate"

                Case GDeclaration.ERefInfoCode.ERI_Ticket_Price
                    req = req & ", SO.TicketPrice"
                Case GDeclaration.ERefInfoCode.ERIVoucher
                    req = req & ", SO.Voucher"

                Case GDeclaration.ERefInfoCode.ERIPriceGroupCode
                    req = req & ", SO.PriceGroupCode"
                Case GDeclaration.ERefInfoCode.ERIProductType, GDeclaration.ERefInfoCode.ERICustomerType, GDeclaration.ERefInfoCode.ERIUnit, GDeclaration.ERefInfoCode.ERIDuration
                    req = req & ", SO.TicketCompanyCode + ';' + SO.TicketCode + ';' +"
                    req = req & GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "SO.TicketUsage")
                    ColExp.NeedExpandCategory = True
                Case GDeclaration.ERefInfoCode.ERIQuantity
                    req = req & ", SO.TicketQuantity"

                Case GDeclaration.ERefInfoCode.ERICompanyCode
                    ' Every CS column also forces the CashState join, so the column can resolve in
                    ' the FROM list.
                    req = req & ", CS.CompanyCode"
                    CashStateNeeded = True
                Case GDeclaration.ERefInfoCode.ERIPositionNumber
                    req = req & ", CS.PositionNumber"
                    CashStateNeeded = True
                Case GDeclaration.ERefInfoCode.ERIUserCode
                    req = req & ", CS.UserCode"
                    CashStateNeeded = True
                Case GDeclaration.ERefInfoCode.ERICashDeskModel_Code
                    req = req & ", CS.CashDeskModelCode"
                    CashStateNeeded = True
                Case GDeclaration.ERefInfoCode.ERICashDesk_Code
                    req = req & ", CS.CashDeskCode"
                    CashStateNeeded = True

                Case GDeclaration.ERefInfoCode.ERI_Ticket_Label
                    ' Company code, ticket code and min unit, each trimmed and joined with no
                    ' separator, then flagged for expansion.
                    req = req & ", " & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "SO.TicketCompanyCode")
                    req = req & "+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "SO.TicketCode")
                    req = req & "+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "SO.TicketMinUnit"))
                    ColExp.NeedExpandTs = True
                Case GDeclaration.ERefInfoCode.ERITicketAccGroup_Code
                    ' Selects the same ticket-code-plus-min-unit expression as the full code case,
                    ' but flags it for the accounting group expansion. The type group case below
                    ' flags it for the type groups instead.
                    req = req & "," & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "SO.TicketCode")
                    req = req & "+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "SO.TicketMinUnit"))
                    ColExp.NeedExpandAccs = True
                Case GDeclaration.ERefInfoCode.ERITicketTypeGroup_Code
                    req = req & "," & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "SO.TicketCode")
                    req = req & "+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "SO.TicketMinUnit"))
                    ColExp.NeedExpandTTypes = True

                Case GDeclaration.ERefInfoCode.ERITaxRate
                    req = req & ", SO.RateTax"

                Case GDeclaration.ERefInfoCode.ERI_RunningTableExp_LineNum, GDeclaration.ERefInfoCode.ERI_RunningExport_LineNum, GDeclaration.ERefInfoCode.ERI_RunningBatch_LineNum
                    ' Selects the constant 1 on every row for the line-number codes.
                    req = req & ", 1"

                Case GDeclaration.ERefInfoCode.ERIAmountHT
                    ' The amount before tax is Amount minus the stored TaxAmount column.
                    req = req & ", SO.Amount-SO.TaxAmount"
                Case GDeclaration.ERefInfoCode.ERITaxAmount
                    ' The tax amount is derived from the rate, treating Amount as tax-inclusive.
                    ' For example, Amount 120 at RateTax 20 gives 20*120/120 = 20.
                    req = req & ", (SO.RateTax*SO.Amount/(100+SO.RateTax))"

                Case GDeclaration.ERefInfoCode.ERIAmount, GDeclaration.ERefInfoCode.ERISecondAmount
                    ' Both amount codes select the same Amount column, each under its own ColN
                    ' alias.
                    req = req & ", SO.Amount"

                Case GDeclaration.ERefInfoCode.ERIAccountingDate, GDeclaration.ERefInfoCode.ERIAccountingDayNumber
                    ' The accounting date and the accounting day number both read
                    ' CS.AccountingDate, so CashState must be joined.
                    req = req & ", CS.AccountingDate"
                    CashStateNeeded = True

                Case GDeclaration.ERefInfoCode.ERI_CC_TaxID, GDeclaration.ERefInfoCode.ERI_CC_Code, GDeclaration.ERefInfoCode.ERI_CC_Name, GDeclaration.ERefInfoCode.ERI_CC_Address1, GDeclaration.ERefInfoCode.ERI_CC_Address2, GDeclaration.ERefInfoCode.ERI_CC_Address3, GDeclaration.ERefInfoCode.ERI_CC_PostCode, GDeclaration.ERefInfoCode.ERI_CC_Country, GDeclaration.ERefInfoCode.ERI_CC_Town, GDeclaration.ERefInfoCode.ERI_CC_TelephonNumber, GDeclaration.ERefInfoCode.ERI_CC_FaxNumber, GDeclaration.ERefInfoCode.ERI_CC_Mail, GDeclaration.ERefInfoCode.ERI_CC_Comment, GDeclaration.ERefInfoCode.ERI_CC_Contract_Code, GDeclaration.ERefInfoCode.ERI_CC_Nationality, GDeclaration.ERefInfoCode.ERI_CC_DateOfPayment, GDeclaration.ERefInfoCode.ERI_CC_BillingPeriod, GDeclaration.ERefInfoCode.ERI_CC_UpdateDate, GDeclaration.ERefInfoCode.ERI_CC_DefaultPayment, GDeclaration.ERefInfoCode.ERI_CC_DateOfPaymentType, GDeclaration.ERefInfoCode.ERI_CC_IBAN_Num, GDeclaration.ERefInfoCode.ERI_CC_IBAN_Label,
                    GDeclaration.ERefInfoCode.ERI_CC_BAddress1, GDeclaration.ERefInfoCode.ERI_CC_BAddress2, GDeclaration.ERefInfoCode.ERI_CC_BAddress3, GDeclaration.ERefInfoCode.ERI_CC_BPostCode, GDeclaration.ERefInfoCode.ERI_CC_BTown, GDeclaration.ERefInfoCode.ERI_CC_BCountry, GDeclaration.ERefInfoCode.ERI_CC_ContactName, GDeclaration.ERefInfoCode.ERI_CC_ContactSurname, GDeclaration.ERefInfoCode.ERI_CC_InsertDate, GDeclaration.ERefInfoCode.ERI_CC_ExternRef, GDeclaration.ERefInfoCode.ERI_CC_ContactJob, GDeclaration.ERefInfoCode.ERI_CC_BContactName, GDeclaration.ERefInfoCode.ERI_CC_BTelephonNumber, GDeclaration.ERefInfoCode.ERI_CC_BFaxNumber, GDeclaration.ERefInfoCode.ERI_CC_BMail,
                    GDeclaration.ERefInfoCode.ERI_CC_IBAN_BankName, GDeclaration.ERefInfoCode.ERI_CC_IBAN_BankBIC, GDeclaration.ERefInfoCode.ERI_CC_IBAN_BankAddress1, GDeclaration.ERefInfoCode.ERI_CC_IBAN_BankAddress2, GDeclaration.ERefInfoCode.ERI_CC_IBAN_BankPostCode, GDeclaration.ERefInfoCode.ERI_CC_IBAN_BankTown, GDeclaration.ERefInfoCode.ERI_CC_IBAN_BankCountry, GDeclaration.ERefInfoCode.ERI_CC_ActivityCode, GDeclaration.ERefInfoCode.ERI_CC_LegalStatus, GDeclaration.ERefInfoCode.ERI_CC_Contract_Type
                    ' Every contract customer field selects only SO.ContractCustomerCode. The
                    ' plain code is used as is, and every other field is flagged for expansion
                    ' from that code.
                    req = req & ", SO.ContractCustomerCode"
                    If ColExp.RefInfo_Code <> GDeclaration.ERefInfoCode.ERI_CC_Code Then
                        ColExp.NeedExpandCC = True
                    End If

                ' This case and the empty cases that follow add nothing to the select list, so
                ' these codes are accepted without a database column. The alias step after the
                ' Select still runs, but it adds an alias only when IsDBRefInfo holds for the
                ' code.
                Case GDeclaration.ERefInfoCode.ERI_VersionG7

                Case GDeclaration.ERefInfoCode.ERIFixedDate, GDeclaration.ERefInfoCode.ERIFixedNumber, GDeclaration.ERefInfoCode.ERIFixedText, GDeclaration.ERefInfoCode.ERISeparator, GDeclaration.ERefInfoCode.ERINumCounter

                Case GDeclaration.ERefInfoCode.ERIStartDate, GDeclaration.ERefInfoCode.ERIEndDate, GDeclaration.ERefInfoCode.ERIStartRunDate

                Case GDeclaration.ERefInfoCode.ERI_Season_Code, GDeclaration.ERefInfoCode.ERI_Season_Label, GDeclaration.ERefInfoCode.ERI_Season_StartDate, GDeclaration.ERefInfoCode.ERI_Season_EndDate

                Case GDeclaration.ERefInfoCode.ERI_RunningBatch_Code, GDeclaration.ERefInfoCode.ERI_RunningBatch_Label, GDeclaration.ERefInfoCode.ERI_RunningBatch_UserCode, GDeclaration.ERefInfoCode.ERI_RunningExport_Code, GDeclaration.ERefInfoCode.ERI_RunningExport_Label, GDeclaration.ERefInfoCode.ERI_RunningTableExp_Code, GDeclaration.ERefInfoCode.ERI_RunningTableExp_Label

                Case GDeclaration.ERefInfoCode.ERI_MainCurrency_Code, GDeclaration.ERefInfoCode.ERI_MainCurrency_CodeAlpha, GDeclaration.ERefInfoCode.ERI_MainCurrency_Label

                Case GDeclaration.ERefInfoCode.ERI_RunningExportNumOrder, GDeclaration.ERefInfoCode.ERI_RunningTableExpNumOrder

                Case GDeclaration.ERefInfoCode.ERI_Sale_ExternalRef
                    req = req & ", SO.ExternalRef"

                Case Else
                    ' Records a field-not-valid error whose detail is the message found for this
                    ' ref info code.
                    With GGlobal.GGEXPI.Error
                        .InitWithString(GGlobal.MMsg.GetGlobalErrMessage(GDeclaration.ERunGlobalErrMsg.ERGEMFieldNotValid, True), GBasic.GDeclaration.EErrorLevel.ENoError, "GWTStandard", "MakeQuerySale", GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDRefInfo, ColExp.RefInfo_Code), "", 0, "")
                    End With
                    ' Returning here leaves req partly built. Callers must test the result before
                    ' using req.
                    Return False
            End Select
            ' Only database-backed codes receive a ColN alias, so each alias number still matches
            ' the column's position in ColExpList.
            If GGlobal.MRefInfo.IsDBRefInfo(ColExp.RefInfo_Code) Then
                req = req & " as Col" & CStr(i)
            End If
        Next

        ' The tables are listed comma-separated, and the join conditions go into WHERE below. This
        ' is why each optional table also adds its own AND clauses there.
        req = req & " FROM SaleOperation AS SO"

        If CashStateNeeded Then
            req = req & ", CashState as CS"
        End If
        If MoreInfoNeeded Then
            req = req & ", SaleMoreInfo as SMI"
        End If

        ' The SO.CompanyCode text is followed directly by the result of VBtoSQLEgal. That result
        ' therefore has to supply both the operator and the company value.
        req = req & " WHERE SO.CompanyCode" & Line.CompanyCode.VBtoSQLEgal

        If CashStateNeeded Then
            ' CashState rows match on both company and internal ref. Without these lines the comma
            ' join would pair every sale with every cash state.
            req = req & " AND CS.CompanyCode=SO.CompanyCode"
            req = req & " AND CS.InternalRef=SO.CashState_InternalRef"
        End If

        If MoreInfoNeeded Then
            ' SaleMoreInfo is matched on all three sale keys: company, cash state ref and internal
            ' ref.
            req = req & " AND SO.CompanyCode = SMI.SaleOperation_CompanyCode"
            req = req & " AND SO.CashState_InternalRef = SMI.SaleOperation_CashStateRef"
            req = req & " AND SO.InternalRef = SMI.SaleOperation_InternalRef"
        End If

        ' The period is inclusive at both ends, with StartDate and EndDate converted for the base
        ' type. Any other working-date value gets no Case here and adds no period filter.
        Select Case WorkingDate

            Case GDeclaration.EWorkingDate.EWDAccountingDate

                req = req & " AND CS.AccountingDate>=" & StartDate.DateTimeVBtoSQL(GAccountGAGlobal_definst.GA.BaseType)
                req = req & " AND CS.AccountingDate<=" & EndDate.DateTimeVBtoSQL(GAccountGAGlobal_definst.GA.BaseType)

            Case GDeclaration.EWorkingDate.EWDOperationDate

                req = req & " AND SO.OperationDate>=" & StartDate.DateTimeVBtoSQL(GAccountGAGlobal_definst.GA.BaseType)
                req = req & " AND SO.OperationDate<=" & EndDate.DateTimeVBtoSQL(GAccountGAGlobal_definst.GA.BaseType)

            Case GDeclaration.EWorkingDate.EWDStartValidityDate

                req = req & " AND SO.StartValidityDate>=" & StartDate.DateTimeVBtoSQL(GAccountGAGlobal_definst.GA.BaseType)
                req = req & " AND SO.StartValidityDate<=" & EndDate.DateTimeVBtoSQL(GAccountGAGlobal_definst.GA.BaseType)

        End Select

        ' Each Limit helper returns the text to append for its own criterion, and the results are
        ' concatenated in order. The numeric variants also take the base type.
        req = req & Limit.MakeQueryLimitNumeric(GDeclaration.ERefCriteria.ERCStartValidityDate, "SO.StartValidityDate", GAccountGAGlobal_definst.GA.BaseType)
        req = req & Limit.MakeQueryLimitNumeric(GDeclaration.ERefCriteria.ERCEndValidityDate, "SO.EndValidityDate", GAccountGAGlobal_definst.GA.BaseType)
        req = req & Limit.MakeQueryLimitNumeric(GDeclaration.ERefCriteria.ERCTicketPrice, "SO.TicketPrice", GAccountGAGlobal_definst.GA.BaseType)
        req = req & Limit.MakeQueryLimit(GDeclaration.ERefCriteria.ERCSaleOperationType, "SO.OperationType")

        req = req & Limit.MakeQueryLimit(GDeclaration.ERefCriteria.ERCCashDesk, "CS.CashDeskCode")
        req = req & Limit.MakeQueryLimit(GDeclaration.ERefCriteria.ERCCashDeskModel, "CS.CashDeskModelCode")
        req = req & Limit.MakeQueryLimit(GDeclaration.ERefCriteria.ERCUser, "CS.UserCode")
        req = req & Limit.MakeQueryLimit(GDeclaration.ERefCriteria.ERCPriceGroup, "SO.PriceGroupCode")
        ' The contract customer and voucher criteria go through the WithNull variant of the Limit
        ' helper.
        req = req & Limit.MakeQueryLimitWithNull(GDeclaration.ERefCriteria.ERCContractCustomerCode, "SO.ContractCustomerCode")
        ' The ticket limit is built by Limit itself from the base type, without a column name
        ' supplied here.
        req = req & Limit.MakeQueryTicketLimit(GAccountGAGlobal_definst.GA.BaseType)

        req = req & Limit.MakeQueryLimitBoolean(GDeclaration.ERefCriteria.ERCSaleDeposit, "SO.Deposit", GAccountGAGlobal_definst.GA.BaseType)
        req = req & Limit.MakeQueryLimitWithNull(GDeclaration.ERefCriteria.ERCVoucher, "SO.Voucher")

        ' The SMI criteria are appended only when SMI is joined, because a filter on
        ' SMI.MoreInfoCode or SMI.Info would have no table to refer to otherwise.
        If MoreInfoNeeded Then
            req = req & Limit.MakeQueryLimitWithNull(GDeclaration.ERefCriteria.ERCMoreInfoCode, "SMI.MoreInfoCode")
            req = req & Limit.MakeQueryLimitWithNull(GDeclaration.ERefCriteria.ERCMoreInfoValue, "SMI.Info")
        End If

        ' Reaching here means every column code was accepted, and req holds the complete
        ' statement.
        Return True
    End Function

End Class
