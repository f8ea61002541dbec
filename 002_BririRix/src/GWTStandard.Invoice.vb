' Builds the SQL text that reads invoice rows with status 2 for one export line. The statement has
' three fixed leading columns, then one select item per column expression of the line, then the
' FROM list, join conditions, a date window and the limit filters. The Invoice table is always
' read. InvoiceDetail and SalePaymentDetail are joined only when a selected column or a criterion
' needs them, tracked by two flags that are set while the columns are written and read again while
' FROM and WHERE are written. The date window comes from the class's StartDate and EndDate
' members.
Imports System.Data.SqlClient
Imports VB = Microsoft.VisualBasic
Imports C1.Win.C1TrueDBGrid
Imports GBasic
Imports GData
Imports GGCLient
Imports GInvoicing
Imports GSale
Imports GPLApplication
Imports GUIGeski

Partial Class GWTStandard
	Implements GWTInterface
	
	''' <summary>
	''' Returns True with the whole statement in req. On the first expression whose reference code
	''' matches no case, it records an error and returns False, leaving req only partly built. As a
	''' side effect it sets NeedExpandAccs, NeedExpandTTypes or NeedExpandCC on some expressions of
	''' Line.
	''' </summary>
	Private Function MakeQueryInvoice(ByRef Line As GLine, _
									  ByRef Limit As GLimit, _
									  ByRef WorkingDate As EWorkingDate, _
									  ByRef req As String) As Boolean
		Dim i As Short
		Dim Expr As GColExp
		Dim UseInvoiceDetail As Boolean
		Dim UseSalePaymentDetail As Boolean
		Dim DateFormat As String
		
		' The format is read once and passed to every date column conversion in the loop.
		DateFormat = GBDate.StringFormatOfDate
		
		' These three columns are always first, so the numbered expression columns start after
		' them.
		req = "SELECT I.CompanyCode, I.ContractCustomer_Code as CCCode"
		req = req & ", I.IType"
		
		' This criterion inserts a Reference column ahead of the loop columns, so the expression
		' columns then start one position later in the result. It also forces the detail join that
		' Reference comes from.
		If Limit.UseCriteria(ERefCriteria.ERCTicketAcc) Then
			req = req & ", ID.Reference as Reference"
			UseInvoiceDetail = True
		End If
		' The voucher criteria add no column; they only force the joins so that the voucher
		' filters written near the end have their tables available.
		If Limit.UseCriteria(ERefCriteria.ERCIDVoucher) Then
			UseInvoiceDetail = True
		End If
		If Limit.UseCriteria(ERefCriteria.ERCIPVoucher) Then
			UseSalePaymentDetail = True
		End If
		' Items are read 1-based, and i is also the number used in each Col alias.
		For i = 1 To Line.ColExpList.Count
			Expr = Line.ColExpList.Item(i)
			Select Case Expr.RefInfo_Code
				Case ERefInfoCode.ERICompanyCode
					req = req & ", I.CompanyCode"
					
				Case ERefInfoCode.ERIInvoicingGroup_Code
					req = req & ", I.Group_Code"
					
				Case ERefInfoCode.ERI_SPD_Voucher
					req = req & ", SPD.Voucher"
					UseSalePaymentDetail = True
					
				Case ERefInfoCode.ERI_SPD_Label
					req = req & ", SPD.Label"
					UseSalePaymentDetail = True
					
				Case ERefInfoCode.ERI_SPD_AccountingDate
					req = req & ", SPD.AccountingDate"
					UseSalePaymentDetail = True
					
				Case ERefInfoCode.ERI_ID_AccountingDate
					req = req & ", ID.AccountingDate"
					UseInvoiceDetail = True
					
				Case ERefInfoCode.ERI_ID_OperationDate
					req = req & ", ID.OperationDate"
					UseInvoiceDetail = True
					
				Case ERefInfoCode.ERI_SPD_OperationDate
					req = req & ", SPD.OperationDate"
					UseSalePaymentDetail = True
					
				Case ERefInfoCode.ERI_SPD_Amount
					req = req & ", SPD.Amount"
					UseSalePaymentDetail = True
					
				Case ERefInfoCode.ERI_PaymentType_Code
					req = req & ", SPD.PaymentTypeCode"
					UseSalePaymentDetail = True
					
				Case ERefInfoCode.ERI_ID_Reference
					req = req & ", ID.Reference"
					UseInvoiceDetail = True
					
				' Ticket account and ticket type groups are not columns of their own. The raw
				' ID.Reference is selected and the expression is flagged so that the group can be
				' derived from it.
				Case ERefInfoCode.ERITicketAccGroup_Code
					req = req & ", ID.Reference"
					Expr.NeedExpandAccs = True
					UseInvoiceDetail = True
					
				Case ERefInfoCode.ERITicketTypeGroup_Code
					req = req & ", ID.Reference"
					Expr.NeedExpandTTypes = True
					UseInvoiceDetail = True
					
				Case ERefInfoCode.ERI_ID_TaxRate
					req = req & ", ID.TaxRate"
					UseInvoiceDetail = True
					
				Case ERefInfoCode.ERI_ID_Quantity
					req = req & ", ID.Quantity"
					UseInvoiceDetail = True
					
				Case ERefInfoCode.ERI_ID_UnitPrice
					req = req & ", ID.UnitPrice"
					UseInvoiceDetail = True
					
				Case ERefInfoCode.ERI_ID_Voucher
					req = req & ", ID.Voucher"
					UseInvoiceDetail = True
					
				Case ERefInfoCode.ERI_ID_Label
					req = req & ", ID.Label"
					UseInvoiceDetail = True
					
				Case ERefInfoCode.ERI_ID_Amount
					req = req & ", ID.Amount"
					UseInvoiceDetail = True
					
				Case ERefInfoCode.ERI_ID_AmountHT
					' Amount is treated as tax-inclusive. For example, with TaxRate 20 and Amount
					' 120, the tax part is 20*120/(100+20)=20 and the amount without tax is 100.
					req = req & ", ID.Amount - (ID.TaxRate*ID.Amount/(100+ID.TaxRate))"
					UseInvoiceDetail = True
					
				Case ERefInfoCode.ERI_ID_TaxAmount
					req = req & ", (ID.TaxRate*ID.Amount/(100+ID.TaxRate))"
					UseInvoiceDetail = True
					
				Case ERefInfoCode.ERI_I_ExtraDiscount
					req = req & ", I.ExtraDiscount"
					
				Case ERefInfoCode.ERI_I_PartialPayment
					req = req & ", I.PartialPayment"
					
				Case ERefInfoCode.ERI_I_SalePayDetailAmount
					req = req & ", I.SalePayDetailAmount"
					
				Case ERefInfoCode.ERI_I_TermPayDetailAmount
					req = req & ", I.TermPayDetailAmount"
					
				Case ERefInfoCode.ERI_I_InvoiceAmount
					req = req & ", I.InvoiceAmount"
					
				Case ERefInfoCode.ERI_I_StartDate
					req = req & ", I.StartDate"
					
				Case ERefInfoCode.ERI_I_EndDate
					req = req & ", I.EndDate"
					
				Case ERefInfoCode.ERI_I_DetailLine
					req = req & ", ID.Num"
					UseInvoiceDetail = True
					
				Case ERefInfoCode.ERI_I_TaxAmount
					req = req & ", I.TaxAmount"
					
				Case ERefInfoCode.ERI_CC_TaxID, _
					ERefInfoCode.ERI_CC_Code, _
					ERefInfoCode.ERI_CC_Name, _
					ERefInfoCode.ERI_CC_Address1, _
					ERefInfoCode.ERI_CC_Address2, _
					ERefInfoCode.ERI_CC_Address3, _
					ERefInfoCode.ERI_CC_PostCode, _
					ERefInfoCode.ERI_CC_Country, _
					ERefInfoCode.ERI_CC_Town, _
					ERefInfoCode.ERI_CC_TelephonNumber, _
					ERefInfoCode.ERI_CC_FaxNumber, _
					ERefInfoCode.ERI_CC_Mail, _
					ERefInfoCode.ERI_CC_Comment, _
					ERefInfoCode.ERI_CC_Contract_Code, _
					ERefInfoCode.ERI_CC_Nationality, _
					ERefInfoCode.ERI_CC_DateOfPayment, _
					ERefInfoCode.ERI_CC_BillingPeriod, _
					ERefInfoCode.ERI_CC_UpdateDate, _
					ERefInfoCode.ERI_CC_DefaultPayment, _
					ERefInfoCode.ERI_CC_DateOfPaymentType, _
					ERefInfoCode.ERI_CC_IBAN_Num, _
					ERefInfoCode.ERI_CC_IBAN_Label, _
					ERefInfoCode.ERI_CC_BAddress1, _
					ERefInfoCode.ERI_CC_BAddress2, _
					ERefInfoCode.ERI_CC_BAddress3, _
					ERefInfoCode.ERI_CC_BPostCode, _
					ERefInfoCode.ERI_CC_BTown, _
					ERefInfoCode.ERI_CC_BCountry, _
					ERefInfoCode.ERI_CC_ContactName, _
					ERefInfoCode.ERI_CC_ContactSurname, _
					ERefInfoCode.ERI_CC_InsertDate, _
					ERefInfoCode.ERI_CC_ExternRef, _
					ERefInfoCode.ERI_CC_ContactJob, _
					ERefInfoCode.ERI_CC_BContactName, _
					ERefInfoCode.ERI_CC_BTelephonNumber, _
					ERefInfoCode.ERI_CC_BFaxNumber, _
					ERefInfoCode.ERI_CC_BMail, _
					ERefInfoCode.ERI_CC_IBAN_BankName, _
					ERefInfoCode.ERI_CC_IBAN_BankBIC, _
					ERefInfoCode.ERI_CC_IBAN_BankAddress1, _
					ERefInfoCode.ERI_CC_IBAN_BankAddress2, _
					ERefInfoCode.ERI_CC_IBAN_BankPostCode, _
					ERefInfoCode.ERI_CC_IBAN_BankTown, _
					ERefInfoCode.ERI_CC_IBAN_BankCountry, _
					ERefInfoCode.ERI_CC_ActivityCode, _
					ERefInfoCode.ERI_CC_LegalStatus, _
					ERefInfoCode.ERI_CC_Contract_Type
					' Every customer field selects only the customer code. Each field except the
					' code itself is flagged for expansion from that code.
					req = req & ", I.ContractCustomer_Code"
					If Expr.RefInfo_Code <> ERefInfoCode.ERI_CC_Code Then
						Expr.NeedExpandCC = True
					End If
					
				Case ERefInfoCode.ERI_RunningTableExp_LineNum, _
					 ERefInfoCode.ERI_RunningExport_LineNum, _
					 ERefInfoCode.ERI_RunningBatch_LineNum
					' Running line numbers have no database value, so a constant 1 holds their
					' column position.
					req = req & ", 1"
					
				Case ERefInfoCode.ERI_I_DetailAmount
					req = req & ", I.DetailAmount"
					
				Case ERefInfoCode.ERI_I_AmountHT
					req = req & ", I.DetailAmount-I.TaxAmount"
					
				Case ERefInfoCode.ERI_I_Lettering
					' Lettering is the first two characters of the invoice code; the same
					' expression is used as the lettering filter further down.
					req = req & ", Left(I.Code,2)"
					
				Case ERefInfoCode.ERI_I_Code
					req = req & ", I.Code"
					
				Case ERefInfoCode.ERI_I_InvoiceDate
					' Date columns are formatted by the SQL converter for the invoicing database
					' type, so the text differs between database types.
					req = req & ", " & GBasicGBGlobal_definst.GB.SQLConverter.GFormatDate(GInvoicingGIGlobal_definst.GI.BaseType, "I.InvoiceDate", DateFormat)
					
				Case ERefInfoCode.ERI_I_CreationDate
					req = req & ", " & GBasicGBGlobal_definst.GB.SQLConverter.GFormatDate(GInvoicingGIGlobal_definst.GI.BaseType, "I.CreationDate", DateFormat)
					
				Case ERefInfoCode.ERI_I_PaymentDate
					req = req & ", " & GBasicGBGlobal_definst.GB.SQLConverter.GFormatDate(GInvoicingGIGlobal_definst.GI.BaseType, "I.PaymentDate", DateFormat)
					
				' These codes add no select item. They are listed only so that they do not fall
				' into Case Else. Appending the alias below relies on IsDBRefInfo being False for
				' them; otherwise the alias would attach to the previous item.
				Case ERefInfoCode.ERI_VersionG7
				Case ERefInfoCode.ERIFixedDate, _
					 ERefInfoCode.ERIFixedNumber, _
					 ERefInfoCode.ERIFixedText, _
					 ERefInfoCode.ERISeparator, _
					 ERefInfoCode.ERINumCounter
					
				Case ERefInfoCode.ERIStartDate, _
					 ERefInfoCode.ERIEndDate, _
					 ERefInfoCode.ERIStartRunDate
					
				Case ERefInfoCode.ERI_Season_Code, _
					 ERefInfoCode.ERI_Season_Label, _
					 ERefInfoCode.ERI_Season_StartDate, _
					 ERefInfoCode.ERI_Season_EndDate
					
				Case ERefInfoCode.ERI_RunningBatch_Code, _
					 ERefInfoCode.ERI_RunningBatch_Label, _
					 ERefInfoCode.ERI_RunningBatch_UserCode, _
					 ERefInfoCode.ERI_RunningExport_Code, _
					 ERefInfoCode.ERI_RunningExport_Label, _
					 ERefInfoCode.ERI_RunningTableExp_Code, _
					 ERefInfoCode.ERI_RunningTableExp_Label
					
				Case ERefInfoCode.ERI_MainCurrency_Code, _
					 ERefInfoCode.ERI_MainCurrency_CodeAlpha, _
					 ERefInfoCode.ERI_MainCurrency_Label
					
				Case ERefInfoCode.ERI_RunningExportNumOrder, _
					ERefInfoCode.ERI_RunningTableExpNumOrder
					
				Case Else
					' The message names the offending reference code. The caller receives False.
					Call GGlobal.GGEXPI.Error.InitWithString(GGlobal.MMsg.GetGlobalErrMessage(ERunGlobalErrMsg.ERGEMFieldNotValid, True), _
															 GBasic.GDeclaration.EErrorLevel.ERR_ERROR, _
															 "GWTStandard", _
															 "MakeQueryInvoice", _
															 GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDRefInfo, Expr.RefInfo_Code), _
															 "", _
															 0, _
															 "")
					Return False
			End Select
			' The alias uses the position in ColExpList, not the position in the select list. For
			' example, with the ticket account criterion on and expression 1 being I.Code, the
			' statement reads "..., I.IType, ID.Reference as Reference, I.Code as Col1".
			If GGlobal.MRefInfo.IsDBRefInfo(Expr.RefInfo_Code) Then
				req = req & " as Col" & i
			End If
		Next i
		' Tables are joined with commas and their join conditions are added in WHERE. Both parts
		' read the same flags, so each joined table always gets its conditions.
		req = req & " FROM Invoice as I"
		If UseInvoiceDetail Then
			req = req & ", InvoiceDetail as ID"
		End If
		If UseSalePaymentDetail Then
			req = req & ", SalePaymentDetail as SPD"
		End If
		' The result of VBtoSQLEgal is appended directly after the column name, so it must supply
		' both the comparison and the value.
		req = req & " WHERE I.CompanyCode" & Line.CompanyCode.VBtoSQLEgal
		req = req & " AND I.Status=" & 2
		If UseInvoiceDetail Then
			req = req & " AND I.CompanyCode=ID.CompanyCode"
			req = req & " AND I.Code=ID.Invoice_Code"
		End If
		If UseSalePaymentDetail Then
			req = req & " AND I.CompanyCode=SPD.CompanyCode"
			req = req & " AND I.Code=SPD.Invoice_Code"
		End If
		' WorkingDate picks which invoice date is windowed, with both bounds inclusive. Any other
		' value adds no date filter at all.
		Select Case WorkingDate
			Case EWorkingDate.EWDInvoiceValidationDate
				req = req & " AND I.ValidationDate>=" & StartDate.DateTimeVBtoSQL(GInvoicingGIGlobal_definst.GI.BaseType)
				req = req & " AND I.ValidationDate<=" & EndDate.DateTimeVBtoSQL(GInvoicingGIGlobal_definst.GI.BaseType)
			Case EWorkingDate.EWDInvoiceDate
				req = req & " AND I.InvoiceDate>=" & StartDate.DateTimeVBtoSQL(GInvoicingGIGlobal_definst.GI.BaseType)
				req = req & " AND I.InvoiceDate<=" & EndDate.DateTimeVBtoSQL(GInvoicingGIGlobal_definst.GI.BaseType)
			Case EWorkingDate.EWDInsertDate
				req = req & " AND I.CreationDate>=" & StartDate.DateTimeVBtoSQL(GInvoicingGIGlobal_definst.GI.BaseType)
				req = req & " AND I.CreationDate<=" & EndDate.DateTimeVBtoSQL(GInvoicingGIGlobal_definst.GI.BaseType)
		End Select
		' Each Limit call appends its own filter text for one criterion. The WithNull variants are
		' used for the group and voucher columns.
		req = req & Limit.MakeQueryLimit(ERefCriteria.ERCContractCustomerCode, "I.ContractCustomer_Code")
		req = req & Limit.MakeQueryLimitWithNull(ERefCriteria.ERCInvoicingGroup, "I.Group_Code")
		req = req & Limit.MakeQueryLimit(ERefCriteria.ERCILettering, "Left(I.Code,2)")
		' The ID voucher filter is always reachable when its criterion is used, because that
		' criterion sets the detail flag above.
		If UseInvoiceDetail Then
			req = req & Limit.MakeQueryLimitWithNull(ERefCriteria.ERCIDVoucher, "ID.Voucher")
		End If
		' A payment type criterion does not set the flag by itself. It filters only when an SPD
		' column or the SPD voucher criterion has already joined SalePaymentDetail.
		If UseSalePaymentDetail Then
			req = req & Limit.MakeQueryLimit(ERefCriteria.ERCPaymentType, "SPD.PaymentTypeCode")
			req = req & Limit.MakeQueryLimitWithNull(ERefCriteria.ERCIPVoucher, "SPD.Voucher")
		End If
		Return True
	End Function
	
End Class
