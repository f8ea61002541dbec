' Builds the SQL SELECT text that reads voucher rows from OrderOperation, joining CashState when a
' column, the accounting-date filter or a limit needs it. Each entry of Line.ColExpList adds zero
' or one select column, and some entries get NeedExpand flags so that later code can turn the raw
' key into the value it displays. The WHERE clause combines the line's company code, the
' class-level StartDate/EndDate range on the chosen working date, and the clauses that Limit
' builds for each criterion. The finished text comes back through req, and the Boolean result is
' False only when a column code is not supported.
Imports GSDControl.VariablesInterface
Imports GSale.SalesInterface
Imports GInvoicing.InvoicingInterface
Imports GUI.UIInterface
Imports GBasic.BasicInterface

Partial Friend Class GWTStandard
	Implements GWTInterface

	' Statement substitution
	Private Function MakeQueryVoucher(ByRef Line As GLine, ByRef Limit As GLimit, ByRef WorkingDate As GDeclaration.EWorkingDate, ByRef req As String) As Boolean
		Dim i As Short
		Dim NeedCashState As Boolean
		Dim ColExp As GColExp
		Dim lDate As String
		Dim NeedAccountingDate As Boolean
		
		' Formats date in a format accepted by the database
		lDate = GBasic.GBDate.StringFormatOfDate
		
		' Start to build the query
		' ------------------------
		' Does the select need something from cash state table?
		NeedAccountingDate = (WorkingDate = GDeclaration.EWorkingDate.EWDAccountingDate)
		' The user, cash desk model and cash desk limits filter on CS columns (see the
		' MakeQueryLimit calls below), so they need the CashState join just as the accounting-date
		' range does.
		NeedCashState = NeedAccountingDate Or Limit.UseCriteria(GDeclaration.ERefCriteria.ERCUser) Or Limit.UseCriteria(GDeclaration.ERefCriteria.ERCCashDeskModel) Or Limit.UseCriteria(GDeclaration.ERefCriteria.ERCCashDesk)
		
		' These four leading columns are always selected, so a line whose ColExpList is empty
		' still yields a valid query.
		req = "SELECT OO.TicketCompanyCode, OO.TicketCode, OO.TicketMinUnit, OO.ContractCustomerCode as CCCode"
		' ColExpList is 1-based, and the loop index i is reused for the ColN alias added after the
		' Select Case.
		For i = 1 To Line.ColExpList.Count
			ColExp = Line.ColExpList.Item(i)
			' What do we need to put in the select ?
			Select Case ColExp.RefInfo_Code
				' Ticket order operation type
				Case GDeclaration.ERefInfoCode.ERI_OperationType
					req = req & ", OO.OperationType"
					' Ticket order internal ref
				Case GDeclaration.ERefInfoCode.ERI_InternalRef
					req = req & ", OO.InternalRef"
					' Currency Code NBS (numeric) or NBS or ISO (alpha) or label
				Case GDeclaration.ERefInfoCode.ERI_Currency_Code, GDeclaration.ERefInfoCode.ERI_Currency_CodeAlpha, GDeclaration.ERefInfoCode.ERI_Currency_Label
					req = req & ", OO.CurrencyCode"
					' A numeric currency code is shown as it is read; the alpha code and the label
					' both have to be looked up from it later.
					ColExp.NeedExpandCurrency = (ColExp.RefInfo_Code <> GDeclaration.ERefInfoCode.ERI_Currency_Code)
					' Number of ticket units
				Case GDeclaration.ERefInfoCode.ERI_NbRefUnit, GDeclaration.ERefInfoCode.ERI_NbTicketRefUnit
					' Packs quantity, company, ticket and usage into one string separated by ';'.
					' For example, quantity 3, company C1, ticket T9 and usage 2 give "3;C1;T9;2",
					' which the NbRefUnit expansion then splits.
					req = req & ", " & GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "OO.TicketQuantity") & " + ';' + OO.TicketCompanyCode +';' + OO.TicketCode + ';' +" & GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "OO.TicketUsage")
					ColExp.NeedExpandNbRefUnit = True
					' Ticket order operation date
				Case GDeclaration.ERefInfoCode.ERIOperationDate
					req = req & ", OO.OperationDate"
					' Ticket order operation date
				Case GDeclaration.ERefInfoCode.ERIOperationDateDay
					' Converts the operation date to text using the database date format read into
					' lDate at the start.
					req = req & ", " & GBasicGBGlobal_definst.GB.SQLConverter.GFormatDate(GAccountGAGlobal_definst.GA.BaseType, "OO.OperationDate", lDate)
				Case GDeclaration.ERefInfoCode.ERI_Ticket_StartValidityDate
					req = req & ", OO.StartValidityDate"
					
				Case GDeclaration.ERefInfoCode.ERI_Ticket_EndValidityDate
					req = req & ", OO.EndValidityDate"
					
				Case GDeclaration.ERefInfoCode.ERI_Ticket_Price
					req = req & ", OO.TicketPrice"
					
					' Ticket order voucher
				Case GDeclaration.ERefInfoCode.ERIVoucher
					req = req & ", OO.Voucher"
					' Price group code
				Case GDeclaration.ERefInfoCode.ERIPriceGroupCode
					req = req & ", OO.PriceGroupCode"
					' Ticket product type, customer type, unit, or duration
				Case GDeclaration.ERefInfoCode.ERIProductType, GDeclaration.ERefInfoCode.ERICustomerType, GDeclaration.ERefInfoCode.ERIUnit, GDeclaration.ERefInfoCode.ERIDuration
					' Product type, customer type, unit and duration all share one
					' company;ticket;usage key, and the category expansion picks the attribute
					' that the column asks for.
					req = req & ", OO.TicketCompanyCode + ';' + OO.TicketCode + ';' +"
					req = req & GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "OO.TicketUsage")
					ColExp.NeedExpandCategory = True
					' Number of tickets
				Case GDeclaration.ERefInfoCode.ERIQuantity
					req = req & ", OO.TicketQuantity"
					' Company code
				Case GDeclaration.ERefInfoCode.ERICompanyCode
					req = req & ", CS.CompanyCode"
					' Company code, position, user, cash desk model, cash desk and accounting date
					' are read from CS, so choosing any of them forces the join.
					NeedCashState = True
					' Cash state position number
				Case GDeclaration.ERefInfoCode.ERIPositionNumber
					req = req & ", CS.PositionNumber"
					NeedCashState = True
					' Cash state user code
				Case GDeclaration.ERefInfoCode.ERIUserCode
					req = req & ", CS.UserCode"
					NeedCashState = True
					' Cash state cash desk model
				Case GDeclaration.ERefInfoCode.ERICashDeskModel_Code
					req = req & ", CS.CashDeskModelCode"
					NeedCashState = True
					' Cash state cash desk
				Case GDeclaration.ERefInfoCode.ERICashDesk_Code
					req = req & ", CS.CashDeskCode"
					NeedCashState = True
					' Ticket label
				Case GDeclaration.ERefInfoCode.ERI_Ticket_Label
					' The trimmed company code, ticket code and min unit are joined with no
					' separator; the Ts expansion resolves the label from this key.
					req = req & ", " & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "OO.TicketCompanyCode")
					req = req & "+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "OO.TicketCode")
					req = req & "+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "OO.TicketMinUnit"))
					ColExp.NeedExpandTs = True
					' Account group code
				Case GDeclaration.ERefInfoCode.ERITicketAccGroup_Code
					' Unlike the label key, this key leaves out the company code: it is the
					' trimmed ticket code followed by the min unit.
					req = req & "," & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "OO.TicketCode")
					req = req & "+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "OO.TicketMinUnit"))
					ColExp.NeedExpandAccs = True
					' Ticket type group code
				Case GDeclaration.ERefInfoCode.ERITicketTypeGroup_Code
					req = req & "," & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "OO.TicketCode")
					req = req & "+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "OO.TicketMinUnit"))
					ColExp.NeedExpandTTypes = True
				Case GDeclaration.ERefInfoCode.ERI_Ticket_UsageCode
					req = req & "," & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "OO.TicketCode")
					' Right('00'+usage,2) pads the usage to two characters. For example, ticket T9
					' with usage 5 gives "T905", and usage 12 gives "T912".
					req = req & "+ Right('00'+"
					req = req & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "OO.TicketUsage"))
					req = req & ",2)"
					' Ticket code
				Case GDeclaration.ERefInfoCode.ERI_Ticket_ShortCode
					req = req & ", OO.TicketCode"
				Case GDeclaration.ERefInfoCode.ERI_Ticket_FullCode
					req = req & "," & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "OO.TicketCode")
					req = req & "+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "OO.TicketMinUnit"))
					' Tax rate
				Case GDeclaration.ERefInfoCode.ERITaxRate
					req = req & ", OO.RateTax"
					' Line num of the current running element
				Case GDeclaration.ERefInfoCode.ERI_RunningTableExp_LineNum, GDeclaration.ERefInfoCode.ERI_RunningExport_LineNum, GDeclaration.ERefInfoCode.ERI_RunningBatch_LineNum
					' Each row gets the constant 1 here, so the query itself carries no real line
					' number.
					req = req & ", 1"
					' Amount HT
				Case GDeclaration.ERefInfoCode.ERIAmountHT
					' Amount includes tax, so subtracting TaxAmount gives the amount before tax.
					req = req & ", OO.Amount-OO.TaxAmount"
					' Tax amount
				Case GDeclaration.ERefInfoCode.ERITaxAmount
					' Works out the tax from the tax-inclusive amount and the rate. For example,
					' RateTax 20 and Amount 120 give 20*120/120 = 20.
					req = req & ", (OO.RateTax*OO.Amount/(100+OO.RateTax))"
					' Amount TTC
				Case GDeclaration.ERefInfoCode.ERIAmount, GDeclaration.ERefInfoCode.ERISecondAmount
					' Both the main amount and the second amount read the same column.
					req = req & ", OO.Amount"
					' Accounting date
				Case GDeclaration.ERefInfoCode.ERIAccountingDate, GDeclaration.ERefInfoCode.ERIAccountingDayNumber
					req = req & ", CS.AccountingDate"
					NeedCashState = True
					
					' Card infos
				Case GDeclaration.ERefInfoCode.ERI_CC_TaxID, GDeclaration.ERefInfoCode.ERI_CC_Code, GDeclaration.ERefInfoCode.ERI_CC_Name, GDeclaration.ERefInfoCode.ERI_CC_Address1, GDeclaration.ERefInfoCode.ERI_CC_Address2, GDeclaration.ERefInfoCode.ERI_CC_Address3, GDeclaration.ERefInfoCode.ERI_CC_PostCode, GDeclaration.ERefInfoCode.ERI_CC_Country, GDeclaration.ERefInfoCode.ERI_CC_Town, GDeclaration.ERefInfoCode.ERI_CC_TelephonNumber, GDeclaration.ERefInfoCode.ERI_CC_FaxNumber, GDeclaration.ERefInfoCode.ERI_CC_Mail, GDeclaration.ERefInfoCode.ERI_CC_Comment, GDeclaration.ERefInfoCode.ERI_CC_Contract_Code, GDeclaration.ERefInfoCode.ERI_CC_Nationality, GDeclaration.ERefInfoCode.ERI_CC_DateOfPayment, GDeclaration.ERefInfoCode.ERI_CC_BillingPeriod, GDeclaration.ERefInfoCode.ERI_CC_UpdateDate, GDeclaration.ERefInfoCode.ERI_CC_DefaultPayment, GDeclaration.ERefInfoCode.ERI_CC_DateOfPaymentType, GDeclaration.ERefInfoCode.ERI_CC_IBAN_Num, GDeclaration.ERefInfoCode.ERI_CC_IBAN_Label, GDeclaration.ERefInfoCode.ERI_CC_BAddress1, GDeclaration.ERefInfoCode.ERI_CC_BAddress2, GDeclaration.ERefInfoCode.ERI_CC_BAddress3, GDeclaration.ERefInfoCode.ERI_CC_BPostCode, GDeclaration.ERefInfoCode.ERI_CC_BTown, GDeclaration.ERefInfoCode.ERI_CC_BCountry, GDeclaration.ERefInfoCode.ERI_CC_ContactName, GDeclaration.ERefInfoCode.ERI_CC_ContactSurname, GDeclaration.ERefInfoCode.ERI_CC_InsertDate, GDeclaration.ERefInfoCode.ERI_CC_ExternRef, GDeclaration.ERefInfoCode.ERI_CC_ContactJob, GDeclaration.ERefInfoCode.ERI_CC_BContactName, GDeclaration.ERefInfoCode.ERI_CC_BTelephonNumber, GDeclaration.ERefInfoCode.ERI_CC_BFaxNumber, GDeclaration.ERefInfoCode.ERI_CC_BMail, GDeclaration.ERefInfoCode.ERI_CC_IBAN_BankName, GDeclaration.ERefInfoCode.ERI_CC_IBAN_BankBIC, GDeclaration.ERefInfoCode.ERI_CC_IBAN_BankAddress1, GDeclaration.ERefInfoCode.ERI_CC_IBAN_BankAddress2, GDeclaration.ERefInfoCode.ERI_CC_IBAN_BankPostCode, GDeclaration.ERefInfoCode.ERI_CC_IBAN_BankTown, GDeclaration.ERefInfoCode.ERI_CC_IBAN_BankCountry, GDeclaration.ERefInfoCode.ERI_CC_ActivityCode, GDeclaration.ERefInfoCode.ERI_CC_LegalStatus, GDeclaration.ERefInfoCode.ERI_CC_Contract_Type
					req = req & ", OO.ContractCustomerCode"
					' The customer code itself is the value to show; every other customer field
					' must be looked up from that code, so only those fields set NeedExpandCC.
					If ColExp.RefInfo_Code <> GDeclaration.ERefInfoCode.ERI_CC_Code Then ColExp.NeedExpandCC = True
					
					' Don t need any thing in the sql for these ones
				Case GDeclaration.ERefInfoCode.ERI_VersionG7, GDeclaration.ERefInfoCode.ERIFixedDate, GDeclaration.ERefInfoCode.ERIFixedNumber, GDeclaration.ERefInfoCode.ERIFixedText, GDeclaration.ERefInfoCode.ERISeparator, GDeclaration.ERefInfoCode.ERINumCounter
					' Indexation is done in the interface directly
				Case GDeclaration.ERefInfoCode.ERIStartDate, GDeclaration.ERefInfoCode.ERIEndDate, GDeclaration.ERefInfoCode.ERIStartRunDate
					' Season infos are done in the interface directly
				Case GDeclaration.ERefInfoCode.ERI_Season_Code, GDeclaration.ERefInfoCode.ERI_Season_Label, GDeclaration.ERefInfoCode.ERI_Season_StartDate, GDeclaration.ERefInfoCode.ERI_Season_EndDate
					' Running infos are done in the interface directly
				Case GDeclaration.ERefInfoCode.ERI_RunningBatch_Code, GDeclaration.ERefInfoCode.ERI_RunningBatch_Label, GDeclaration.ERefInfoCode.ERI_RunningBatch_UserCode, GDeclaration.ERefInfoCode.ERI_RunningExport_Code, GDeclaration.ERefInfoCode.ERI_RunningExport_Label, GDeclaration.ERefInfoCode.ERI_RunningTableExp_Code, GDeclaration.ERefInfoCode.ERI_RunningTableExp_Label
					' Main currency
				Case GDeclaration.ERefInfoCode.ERI_MainCurrency_Code, GDeclaration.ERefInfoCode.ERI_MainCurrency_CodeAlpha, GDeclaration.ERefInfoCode.ERI_MainCurrency_Label
					' Numorder values are done in the interface
				Case GDeclaration.ERefInfoCode.ERI_RunningExportNumOrder, GDeclaration.ERefInfoCode.ERI_RunningTableExpNumOrder
					
				Case GDeclaration.ERefInfoCode.ERI_Sale_ExternalRef
					req = req & ", OO.ExternalRef"
					
				' Any code not listed above records an error naming the ref info and returns
				' False, leaving req only partly built, so callers must not run it.
				Case Else
					GGlobal.GGEXPI.Error.InitWithString(GGlobal.MMsg.GetGlobalErrMessage(GDeclaration.ERunGlobalErrMsg.ERGEMFieldNotValid, True), GBasic.GDeclaration.EErrorLevel.ERRORLEVEL_LOWEST, "GWTStandard", "MakeQueryVoucher", GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDRefInfo, CInt(ColExp.RefInfo_Code)), "", 0, "")
					Return False
			End Select
			
			' Add an alias to follow the same rule as counter select MakeQuery
			If GGlobal.MRefInfo.IsDBRefInfo(ColExp.RefInfo_Code) Then req = req & " as Col" & CStr(i)
		Next 
		
		' Tickets are always in orderoperations
		req = req & " FROM OrderOperation AS OO"
		' Do we need to find info in cash state table ?
		If NeedCashState Then req = req & ", CashState as CS"
		' Every query is limited to the line's company code, using the comparison text that
		' VBtoSQLEgal returns.
		req = req & " WHERE OO.CompanyCode" & Line.CompanyCode.VBtoSQLEgal
		' CashState is added to the FROM list with a comma, so these two conditions are the only
		' thing that ties each OO row to its own cash state row.
		If NeedCashState Then
			req = req & " AND CS.CompanyCode=OO.CompanyCode"
			req = req & " AND CS.InternalRef=OO.CashState_InternalRef"
		End If
		' Restrict along starting date and ending date
		Select Case WorkingDate
			' Both ends of the range are inclusive. Any other working-date value adds no date
			' restriction at all.
			Case GDeclaration.EWorkingDate.EWDAccountingDate
				' Filtering on CS.AccountingDate is why an accounting working date forces the
				' CashState join earlier on.
				req = req & " AND CS.AccountingDate>=" & StartDate.DateTimeVBtoSQL(GAccountGAGlobal_definst.GA.BaseType)
				req = req & " AND CS.AccountingDate<=" & EndDate.DateTimeVBtoSQL(GAccountGAGlobal_definst.GA.BaseType)
			Case GDeclaration.EWorkingDate.EWDOperationDate
				req = req & " AND OO.OperationDate>=" & StartDate.DateTimeVBtoSQL(GAccountGAGlobal_definst.GA.BaseType)
				req = req & " AND OO.OperationDate<=" & EndDate.DateTimeVBtoSQL(GAccountGAGlobal_definst.GA.BaseType)
			Case GDeclaration.EWorkingDate.EWDStartValidityDate
				req = req & " AND OO.StartValidityDate>=" & StartDate.DateTimeVBtoSQL(GAccountGAGlobal_definst.GA.BaseType)
				req = req & " AND OO.StartValidityDate<=" & EndDate.DateTimeVBtoSQL(GAccountGAGlobal_definst.GA.BaseType)
		End Select
		
		' Each Limit call adds its own clause for one criterion, and the numeric variants take the
		' database type so that dates and prices are written in the right form.
		req = req & Limit.MakeQueryLimitNumeric(GDeclaration.ERefCriteria.ERCStartValidityDate, "OO.StartValidityDate", GAccountGAGlobal_definst.GA.BaseType)
		req = req & Limit.MakeQueryLimitNumeric(GDeclaration.ERefCriteria.ERCEndValidityDate, "OO.EndValidityDate", GAccountGAGlobal_definst.GA.BaseType)
		req = req & Limit.MakeQueryLimitNumeric(GDeclaration.ERefCriteria.ERCTicketPrice, "OO.TicketPrice", GAccountGAGlobal_definst.GA.BaseType)
		req = req & Limit.MakeQueryLimit(GDeclaration.ERefCriteria.ERCSaleOperationType, "OO.OperationType")
		' These three clauses use CS columns; the join they rely on was already forced from the
		' same criteria when NeedCashState was set.
		req = req & Limit.MakeQueryLimit(GDeclaration.ERefCriteria.ERCCashDesk, "CS.CashDeskCode")
		req = req & Limit.MakeQueryLimit(GDeclaration.ERefCriteria.ERCCashDeskModel, "CS.CashDeskModelCode")
		req = req & Limit.MakeQueryLimit(GDeclaration.ERefCriteria.ERCUser, "CS.UserCode")
		req = req & Limit.MakeQueryLimit(GDeclaration.ERefCriteria.ERCPriceGroup, "OO.PriceGroupCode")
		' Contract customer code and voucher use the WithNull variant, as both columns are matched
		' through the null-aware limit form.
		req = req & Limit.MakeQueryLimitWithNull(GDeclaration.ERefCriteria.ERCContractCustomerCode, "OO.ContractCustomerCode")
		' The ticket limit is written against the sale alias SO; this query reads OrderOperation as OO.
		req = req & Limit.MakeQueryTicketLimit(GAccountGAGlobal_definst.GA.BaseType).Replace("SO.", "OO.")
		req = req & Limit.MakeQueryLimitWithNull(GDeclaration.ERefCriteria.ERCVoucher, "OO.Voucher")
		' Reached only when every column code was supported; req now holds the complete statement.
		MakeQueryVoucher = True
	End Function

End Class
