' Builds the SQL text that reads payment operations for one export line, as part of GWTStandard.
' MakeQueryPayment walks the line's column expressions and adds one select item per field. Payment
' type, currency and contract-customer columns set flags on their ColExp. It joins CashState and
' PaymentMoreInfo only when a column, the working date or a limit needs them. It then appends the
' company filter, a date range taken from the class-level StartDate and EndDate, and the limit
' criteria.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Imports GGCLient
Imports GCard
Imports GInvoicing
Imports GAccount
Imports GSDControl
Imports GUIGeski
Imports GSale
Imports GData
Partial Friend Class GWTStandard
	Implements GWTInterface
	
	
	
	
	''' <summary>
	''' Builds the query into req and returns True; on a column code it cannot map it records an
	''' error and returns False, leaving req partly built.
	''' </summary>
	Private Function MakeQueryPayment(ByRef Line As GLine, ByRef Limit As GLimit, ByRef WorkingDate As GDeclaration.EWorkingDate, ByRef req As String) As Boolean
		Dim i As Short
		Dim NeedCashState As Boolean
		Dim NeedMoreInfo As Boolean
		Dim ColExp As GColExp
		Dim DateFormat As String
		
		' Only used to format the OperationDateDay column below.
		DateFormat = GBasic.GBDate.StringFormatOfDate
		
		' Pour ajout du WHERE sur la date
		NeedCashState = (WorkingDate = GDeclaration.EWorkingDate.EWDAccountingDate) Or Limit.UseCriteria(GDeclaration.ERefCriteria.ERCUser) Or Limit.UseCriteria(GDeclaration.ERefCriteria.ERCCashDeskModel) Or Limit.UseCriteria(GDeclaration.ERefCriteria.ERCCashDesk)
		
		' CompanyCode and CCCode always come first; the loop's columns follow and are aliased by
		' their list position rather than their select position.
		req = "SELECT PO.CompanyCode, PO.ContractCustomerCode as CCCode"
		' ColExpList is walked from 1, and i becomes the ColN alias number.
		For i = 1 To Line.ColExpList.Count
			ColExp = Line.ColExpList.Item(i)
			Select Case ColExp.RefInfo_Code
				Case GDeclaration.ERefInfoCode.ERITransactionCode
					req = req & ", PO.TransactionCode"
					
				Case GDeclaration.ERefInfoCode.ERI_Client_Code
					req = req & ", PO.ClientCode"
					
				Case GDeclaration.ERefInfoCode.ERI_CashState_InternalRef
					req = req & ", PO.CashState_InternalRef"
					
				' Code and label both read PaymentTypeCode; NeedExpandPaymentType is True only for
				' the label, e.g. ERI_PaymentType_Label gives True and ERI_PaymentType_Code gives
				' False.
				Case GDeclaration.ERefInfoCode.ERI_PaymentType_Code, GDeclaration.ERefInfoCode.ERI_PaymentType_Label
					req = req & ", PO.PaymentTypeCode"
					ColExp.NeedExpandPaymentType = (ColExp.RefInfo_Code <> GDeclaration.ERefInfoCode.ERI_PaymentType_Code)
					
				Case GDeclaration.ERefInfoCode.ERI_OperationType
					req = req & ", PO.OperationType"
					
				Case GDeclaration.ERefInfoCode.ERI_InternalRef
					req = req & ", PO.InternalRef"
					
				' All three currency codes read CurrencyCode; NeedExpandCurrency is True for
				' CodeAlpha and Label and False for Code.
				Case GDeclaration.ERefInfoCode.ERI_Currency_Code, GDeclaration.ERefInfoCode.ERI_Currency_CodeAlpha, GDeclaration.ERefInfoCode.ERI_Currency_Label
					req = req & ", PO.CurrencyCode"
					ColExp.NeedExpandCurrency = (ColExp.RefInfo_Code <> GDeclaration.ERefInfoCode.ERI_Currency_Code)
					
				' MoreInfo columns set NeedMoreInfo so the PMI table and its three-field join are
				' added below; without it the alias PMI would be undefined.
				Case GDeclaration.ERefInfoCode.ERI_MoreInfo_Code
					req = req & ", PMI.MoreInfoCode"
					NeedMoreInfo = True
					
				Case GDeclaration.ERefInfoCode.ERI_MoreInfo_Info
					req = req & ", PMI.Info"
					NeedMoreInfo = True
					
				Case GDeclaration.ERefInfoCode.ERIOperationDate
					req = req & ", PO.OperationDate"
					
				' The day form of the date is produced by the SQL converter for the current
				' database type, using the date format read above.
				Case GDeclaration.ERefInfoCode.ERIOperationDateDay
					req = req & "," & GBasicGBGlobal_definst.GB.SQLConverter.GFormatDate(GAccountGAGlobal_definst.GA.BaseType, "PO.OperationDate", DateFormat)
					
					
				Case GDeclaration.ERefInfoCode.ERIVoucher
					req = req & ", PO.Voucher"
					
				Case GDeclaration.ERefInfoCode.ERI_PO_AmountWithDiff
					req = req & ", PO.Amount+PO.Difference"
					
				' Every column taken from CS sets NeedCashState, so CashState and its join are
				' added; otherwise the SQL would name an alias that is not in FROM.
				Case GDeclaration.ERefInfoCode.ERICompanyCode
					req = req & ", CS.CompanyCode"
					NeedCashState = True
					
				Case GDeclaration.ERefInfoCode.ERI_PO_CurrencyAmount
					req = req & ", PO.CurrencyAmount"
					
				Case GDeclaration.ERefInfoCode.ERI_PO_CurrencyCode
					req = req & ", PO.CurrencyCode"
					
				Case GDeclaration.ERefInfoCode.ERI_PO_Difference
					req = req & ", PO.Difference"
					
				Case GDeclaration.ERefInfoCode.ERIPositionNumber
					req = req & ", CS.PositionNumber"
					NeedCashState = True
					
				Case GDeclaration.ERefInfoCode.ERIUserCode
					req = req & ", CS.UserCode"
					NeedCashState = True
					
				Case GDeclaration.ERefInfoCode.ERICashDeskModel_Code
					req = req & ", CS.CashDeskModelCode"
					NeedCashState = True
					
				Case GDeclaration.ERefInfoCode.ERICashDesk_Code
					req = req & ", CS.CashDeskCode"
					NeedCashState = True
					
				' Running line numbers select a constant 1 rather than a table field.
				Case GDeclaration.ERefInfoCode.ERI_RunningTableExp_LineNum, GDeclaration.ERefInfoCode.ERI_RunningExport_LineNum, GDeclaration.ERefInfoCode.ERI_RunningBatch_LineNum
					req = req & ", 1"
					
				' Both amount codes read the same PO.Amount field.
				Case GDeclaration.ERefInfoCode.ERIAmount, GDeclaration.ERefInfoCode.ERISecondAmount
					req = req & ", PO.Amount"
					
				' Both the date and the day number are read from CS.AccountingDate.
				Case GDeclaration.ERefInfoCode.ERIAccountingDate, GDeclaration.ERefInfoCode.ERIAccountingDayNumber
					req = req & ", CS.AccountingDate"
					NeedCashState = True
					
					
				' Every contract-customer code fetches only ContractCustomerCode; NeedExpandCC is
				' False for ERI_CC_Code and True for all the others here.
				Case GDeclaration.ERefInfoCode.ERI_CC_TaxID, _
					GDeclaration.ERefInfoCode.ERI_CC_Code, _
					GDeclaration.ERefInfoCode.ERI_CC_Name, _
					GDeclaration.ERefInfoCode.ERI_CC_Address1, _
					GDeclaration.ERefInfoCode.ERI_CC_Address2, _
					GDeclaration.ERefInfoCode.ERI_CC_Address3, _
					GDeclaration.ERefInfoCode.ERI_CC_PostCode, _
					GDeclaration.ERefInfoCode.ERI_CC_Country, _
					GDeclaration.ERefInfoCode.ERI_CC_Town, _
					GDeclaration.ERefInfoCode.ERI_CC_TelephonNumber, _
					GDeclaration.ERefInfoCode.ERI_CC_FaxNumber, _
					GDeclaration.ERefInfoCode.ERI_CC_Mail, _
					GDeclaration.ERefInfoCode.ERI_CC_Comment, _
					GDeclaration.ERefInfoCode.ERI_CC_Contract_Code, _
					GDeclaration.ERefInfoCode.ERI_CC_Nationality, _
					GDeclaration.ERefInfoCode.ERI_CC_DateOfPayment, _
					GDeclaration.ERefInfoCode.ERI_CC_BillingPeriod, _
					GDeclaration.ERefInfoCode.ERI_CC_UpdateDate, _
					GDeclaration.ERefInfoCode.ERI_CC_DefaultPayment, _
					GDeclaration.ERefInfoCode.ERI_CC_DateOfPaymentType, _
					GDeclaration.ERefInfoCode.ERI_CC_IBAN_Num, _
					GDeclaration.ERefInfoCode.ERI_CC_IBAN_Label, _
					GDeclaration.ERefInfoCode.ERI_CC_BAddress1, _
					GDeclaration.ERefInfoCode.ERI_CC_BAddress2, _
					GDeclaration.ERefInfoCode.ERI_CC_BAddress3, _
					GDeclaration.ERefInfoCode.ERI_CC_BPostCode, _
					GDeclaration.ERefInfoCode.ERI_CC_BTown, _
					GDeclaration.ERefInfoCode.ERI_CC_BCountry, _
					GDeclaration.ERefInfoCode.ERI_CC_ContactName, _
					GDeclaration.ERefInfoCode.ERI_CC_ContactSurname, _
					GDeclaration.ERefInfoCode.ERI_CC_InsertDate, _
					GDeclaration.ERefInfoCode.ERI_CC_ExternRef, _
					GDeclaration.ERefInfoCode.ERI_CC_ContactJob, _
					GDeclaration.ERefInfoCode.ERI_CC_BContactName, _
					GDeclaration.ERefInfoCode.ERI_CC_BTelephonNumber, _
					GDeclaration.ERefInfoCode.ERI_CC_BFaxNumber, _
					GDeclaration.ERefInfoCode.ERI_CC_BMail, _
					GDeclaration.ERefInfoCode.ERI_CC_IBAN_BankName, _
					GDeclaration.ERefInfoCode.ERI_CC_IBAN_BankBIC, _
					GDeclaration.ERefInfoCode.ERI_CC_IBAN_BankAddress1, _
					GDeclaration.ERefInfoCode.ERI_CC_IBAN_BankAddress2, _
					GDeclaration.ERefInfoCode.ERI_CC_IBAN_BankPostCode, _
					GDeclaration.ERefInfoCode.ERI_CC_IBAN_BankTown, _
					GDeclaration.ERefInfoCode.ERI_CC_IBAN_BankCountry, _
					GDeclaration.ERefInfoCode.ERI_CC_ActivityCode, _
					GDeclaration.ERefInfoCode.ERI_CC_LegalStatus, _
					GDeclaration.ERefInfoCode.ERI_CC_Contract_Type
					
					req = req & ", PO.ContractCustomerCode"
					ColExp.NeedExpandCC = (ColExp.RefInfo_Code <> GDeclaration.ERefInfoCode.ERI_CC_Code)
					
					
					
				' These codes add nothing to the select list.
				Case GDeclaration.ERefInfoCode.ERI_VersionG7
					' No DB field
					
				Case GDeclaration.ERefInfoCode.ERIFixedDate, GDeclaration.ERefInfoCode.ERIFixedNumber, GDeclaration.ERefInfoCode.ERIFixedText, GDeclaration.ERefInfoCode.ERISeparator, GDeclaration.ERefInfoCode.ERINumCounter
					' No DB field
					
				Case GDeclaration.ERefInfoCode.ERIStartDate, GDeclaration.ERefInfoCode.ERIEndDate, GDeclaration.ERefInfoCode.ERIStartRunDate
					' No DB field
					
				Case GDeclaration.ERefInfoCode.ERI_Season_Code, GDeclaration.ERefInfoCode.ERI_Season_Label, GDeclaration.ERefInfoCode.ERI_Season_StartDate, GDeclaration.ERefInfoCode.ERI_Season_EndDate
					' No DB field
					
				Case GDeclaration.ERefInfoCode.ERI_RunningBatch_Code, GDeclaration.ERefInfoCode.ERI_RunningBatch_Label, GDeclaration.ERefInfoCode.ERI_RunningBatch_UserCode, GDeclaration.ERefInfoCode.ERI_RunningExport_Code, GDeclaration.ERefInfoCode.ERI_RunningExport_Label, GDeclaration.ERefInfoCode.ERI_RunningTableExp_Code, GDeclaration.ERefInfoCode.ERI_RunningTableExp_Label
					' No DB field
					
				Case GDeclaration.ERefInfoCode.ERI_MainCurrency_Code, GDeclaration.ERefInfoCode.ERI_MainCurrency_CodeAlpha, GDeclaration.ERefInfoCode.ERI_MainCurrency_Label
					' No DB field
					
				Case GDeclaration.ERefInfoCode.ERI_RunningExportNumOrder, GDeclaration.ERefInfoCode.ERI_RunningTableExpNumOrder
					
				Case GDeclaration.ERefInfoCode.ERI_Payment_ExternalRef
					req = req & ", PO.ExternalRef"
					
				' Any code not listed above stops the build: an error naming the code is recorded
				' and False is returned.
				Case Else
					GGEXPI.Error.InitWithString(MMsg.GetGlobalErrMessage(GDeclaration.ERunGlobalErrMsg.ERGEMFieldNotValid, True), GBasic.GDeclaration.EErrorLevel.EErrInfo, "GWTStandard", "MakeQueryPayment", MMessage.FindMessage(EGGEXPDomain.EGGEXPDRefInfo, ColExp.RefInfo_Code), "", 0, "")
					MakeQueryPayment = False
					Exit Function
					
			End Select
			
			' The alias uses i, not a count of selected fields. For columns TransactionCode,
			' FixedText and Amount, if FixedText is not a DB code, the result is TransactionCode
			' as Col1 and Amount as Col3.
			If MRefInfo.IsDBRefInfo(ColExp.RefInfo_Code) Then
				req = req & " as Col" & CStr(i)
			End If
		Next i
		' Extra tables are listed with commas, so each one is joined through the WHERE conditions
		' added below.
		req = req & " FROM PaymentOperation AS PO"
		If NeedCashState Then
			req = req & ", CashState as CS"
		End If
		If NeedMoreInfo Then
			req = req & ", PaymentMoreInfo as PMI"
		End If
		
		' The result of VBtoSQLEgal is appended directly after the column name, so it must supply
		' both the comparison and the value.
		req = req & " WHERE PO.CompanyCode" & Line.CompanyCode.VBtoSQLEgal
		' CashState rows are matched on company and on the operation's CashState_InternalRef.
		If NeedCashState Then
			req = req & " AND CS.CompanyCode=PO.CompanyCode"
			req = req & " AND CS.InternalRef=PO.CashState_InternalRef"
		End If
		' A more-info row is tied to its operation by company, cash state reference and internal
		' reference together.
		If NeedMoreInfo Then
			req = req & " AND PO.CompanyCode = PMI.PaymentOperation_CompanyCode"
			req = req & " AND PO.CashState_InternalRef = PMI.PaymentOperation_CashStateRef"
			req = req & " AND PO.InternalRef = PMI.PaymentOperation_InternalRef"
		End If
		' Both bounds are inclusive. The accounting-date branch uses CS, which the initial
		' NeedCashState assignment guarantees is joined. Any other WorkingDate adds no date
		' filter.
		Select Case WorkingDate
			Case GDeclaration.EWorkingDate.EWDAccountingDate
				req = req & " AND CS.AccountingDate>=" & StartDate.DateTimeVBtoSQL(GAccountGAGlobal_definst.GA.BaseType)
				req = req & " AND CS.AccountingDate<=" & EndDate.DateTimeVBtoSQL(GAccountGAGlobal_definst.GA.BaseType)
				
			Case GDeclaration.EWorkingDate.EWDOperationDate
				req = req & " AND PO.OperationDate>=" & StartDate.DateTimeVBtoSQL(GAccountGAGlobal_definst.GA.BaseType)
				req = req & " AND PO.OperationDate<=" & EndDate.DateTimeVBtoSQL(GAccountGAGlobal_definst.GA.BaseType)
		End Select
		
		' Cash desk, model and user limits filter CS columns; NeedCashState was set at the start
		' whenever those criteria are used, so CS is joined.
		req = req & Limit.MakeQueryLimit(GDeclaration.ERefCriteria.ERCPaymentType, "PO.PaymentTypeCode")
		req = req & Limit.MakeQueryLimit(GDeclaration.ERefCriteria.ERCCashDesk, "CS.CashDeskCode")
		req = req & Limit.MakeQueryLimit(GDeclaration.ERefCriteria.ERCCashDeskModel, "CS.CashDeskModelCode")
		req = req & Limit.MakeQueryLimit(GDeclaration.ERefCriteria.ERCUser, "CS.UserCode")
		' Contract customer and voucher use the WithNull variant of the limit builder, unlike the
		' four limits above.
		req = req & Limit.MakeQueryLimitWithNull(GDeclaration.ERefCriteria.ERCContractCustomerCode, "PO.ContractCustomerCode")
		req = req & Limit.MakeQueryLimitWithNull(GDeclaration.ERefCriteria.ERCVoucher, "PO.Voucher")
		
		' Reached only when every column code was recognised.
		MakeQueryPayment = True
	End Function
	
End Class
