' Builds SQL SELECT statements for an export line, one over client payment operations joined to
' their clients and one over contract customer records. Each function walks the line's export
' columns in order and adds one select expression per reference-info code. It then adds the FROM
' clause, a company filter, an optional date range chosen by the working-date kind, and the limit
' criteria. The query comes back through the ByRef req argument. If a column code has no matching
' case, the function records an error and returns False.
Option Strict Off
Option Explicit On

Imports GBasic
Imports GBasic.GBGlobal
Imports GCard.GCGlobal
Imports GPLApplication.GPLAGlobal
Imports GAccount.GAGlobal
Imports GCButton.GCBGlobal
Imports GUI.GGHMasterItem
Imports GSDControl.GSDCGlobal
Imports GInvoicing.GIGlobal
Imports GFacility.GFGlobal
Imports GXEcombo.GXEGlobal
Imports GGCLient.GGCGlobal
Imports GData.GDGlobal
Imports GBarCode.GBCGlobal
Imports GFreeTime.GFTGlobal
Imports GMask
Imports GXTextBox.GXTEGlobal
Imports GUnivers.GUGlobal
Imports GXDBGrid.GXDBGGlobal
Imports GXVariable
Imports GSale
Imports GSale.GSGlobal
Partial Friend Class GWTStandard
	Implements GWTInterface
	
	''' <summary>
	''' Returns True with req holding the full query. The first selected column is always the
	''' unaliased C.CompanyCode, so export columns start at the second position of the result row.
	''' </summary>
	Private Function MakeQueryClientPayment(ByRef Line As GLine, ByRef Limit As GLimit, ByRef WorkingDate As EWorkingDate, ByRef req As String) As Boolean
		
		Dim ColExp As GColExp
		Dim ColExpNum As Short
  Dim ColExpMax As Short
  Dim temp As String
  Dim ReferentialInformation As String

		
		'Initialisation de la requete
		req = "SELECT C.CompanyCode"
		'Constitution de la clause SELECT a partir de la ligne d'export
		ColExpMax = Line.ColExpList.Count
		' The collection is read from index 1. ColExpNum is also the alias number, so aliases
		' follow the column's place in the line, not how many columns were added: if column 1 is
		' fixed text and column 2 is an amount that IsDBRefInfo accepts, the amount is selected as
		' Col2.
		For ColExpNum = 1 To ColExpMax
			ColExp = Line.ColExpList.Item(ColExpNum)
			Select Case ColExp.RefInfo_Code
				
				'Donnees Etat de franchise
				Case ERefInfoCode.ERI_CashState_InternalRef
					req = req & ", CPO.CashState_InternalRef"
					
					'Donnees paiement
				Case ERefInfoCode.ERI_Client_PaymentID
					' The payment identifier is a computed expression rather than a stored column.
					' The internal ref is converted to a string, both refs are trimmed, and the
					' two are joined with a literal "+". The converter calls shape the SQL text
					' for the client database's base type.
					temp = GB.SQLConverter.GCStr(GGCLientGGCGlobal_definst.GGC.BaseType, "CPO.InternalRef")
					ReferentialInformation = GB.SQLConverter.GTrim(GGCLientGGCGlobal_definst.GGC.BaseType, "CPO.CashState_InternalRef") & "+" & GB.SQLConverter.GTrim(GGCLientGGCGlobal_definst.GGC.BaseType, temp)
					req = req & ", " & ReferentialInformation
				Case ERefInfoCode.ERIAmount
					req = req & ", CPO.Amount"
				Case ERefInfoCode.ERI_PaymentType_Code
					req = req & ", CPO.PaymentTypeCode"
				Case ERefInfoCode.ERI_OperationType 
					req = req & ", CPO.OperationType"
				Case ERefInfoCode.ERITransactionCode
					req = req & ", CPO.TransactionCode"
				' Both the accounting date and the accounting day number read the same
				' AccountingDate column.
				Case ERefInfoCode.ERIAccountingDate, ERefInfoCode.ERIAccountingDayNumber
					req = req & ", CPO.AccountingDate"
					
					'Donnees client
				Case ERefInfoCode.ERI_Client_Type
					req = req & ", C.ClientType"
				Case ERefInfoCode.ERI_Client_Country
					req = req & ", C.Country_ListCode"
				Case ERefInfoCode.ERI_Client_Mobile
					req = req & ", C.MobilNumber"
					
					'Col Mailing dynamique
					'Col CommercialMailing dynamique
					'Col ThirdPartMailing dynamique
				Case ERefInfoCode.ERI_Client_Mailing
					req = req & ", C.Mailing"
				Case ERefInfoCode.ERI_Client_CommercialMailing
					req = req & ", C.CommercialMailing"
				Case ERefInfoCode.ERI_Client_ThirdPartMailing
					req = req & ", C.ThirdPartMailing"
					
				Case ERefInfoCode.ERI_Client_Ref
					req = req & ", C.CExternalRef"
				Case ERefInfoCode.ERICompanyCode
					req = req & ", C.CompanyCode"
				Case ERefInfoCode.ERI_Client_Code
					req = req & ", C.Code"
				Case ERefInfoCode.ERI_Client_Name
					req = req & ", C.Name"
				Case ERefInfoCode.ERI_Client_Surname
					req = req & ", C.Surname"
				Case ERefInfoCode.ERI_Client_Sex
					req = req & ", C.Sex"
				Case ERefInfoCode.ERI_Client_BirthDate
					req = req & ", C.BirthDate"
				Case ERefInfoCode.ERI_Client_Address1
					req = req & ", C.Address1"
				Case ERefInfoCode.ERI_Client_Address2
					req = req & ", C.Address2"
				Case ERefInfoCode.ERI_Client_Address3
					req = req & ", C.Address3"
				Case ERefInfoCode.ERI_Client_Address4
					req = req & ", C.Address4"
				Case ERefInfoCode.ERI_Client_PostCode
					req = req & ", C.PostCode"
				Case ERefInfoCode.ERI_Client_Town
					req = req & ", C.Town"
				Case ERefInfoCode.ERI_Client_TelephonNumber
					req = req & ", C.TelephonNumber"
				Case ERefInfoCode.ERI_Client_FaxNumber
					req = req & ", C.FaxNumber"
				Case ERefInfoCode.ERI_Client_Mail
					req = req & ", C.Mail"
				Case ERefInfoCode.ERI_Client_Comment
					req = req & ", C.Comment"
				Case ERefInfoCode.ERI_Client_InsertDate
					req = req & ", C.InsertDate"
				' Line-number codes select the constant 1, so these columns still get a slot and
				' an alias in the result row.
				Case ERefInfoCode.ERI_RunningTableExp_LineNum, ERefInfoCode.ERI_RunningExport_LineNum, ERefInfoCode.ERI_RunningBatch_LineNum
					req = req & ", 1"
					'Donnees contrat client
				Case ERefInfoCode.ERI_CC_TaxID, ERefInfoCode.ERI_CC_Code, ERefInfoCode.ERI_CC_Name, ERefInfoCode.ERI_CC_Address1, ERefInfoCode.ERI_CC_Address2, ERefInfoCode.ERI_CC_Address3, ERefInfoCode.ERI_CC_PostCode, ERefInfoCode.ERI_CC_Country, ERefInfoCode.ERI_CC_Town, ERefInfoCode.ERI_CC_TelephonNumber, ERefInfoCode.ERI_CC_FaxNumber, ERefInfoCode.ERI_CC_Mail, ERefInfoCode.ERI_CC_Comment, ERefInfoCode.ERI_CC_Contract_Code, ERefInfoCode.ERI_CC_Nationality, ERefInfoCode.ERI_CC_DateOfPayment, ERefInfoCode.ERI_CC_BillingPeriod, ERefInfoCode.ERI_CC_UpdateDate, ERefInfoCode.ERI_CC_DefaultPayment, ERefInfoCode.ERI_CC_DateOfPaymentType, ERefInfoCode.ERI_CC_IBAN_Num, ERefInfoCode.ERI_CC_IBAN_Label, ERefInfoCode.ERI_CC_BAddress1, ERefInfoCode.ERI_CC_BAddress2, ERefInfoCode.ERI_CC_BAddress3, ERefInfoCode.ERI_CC_BPostCode, ERefInfoCode.ERI_CC_BTown, ERefInfoCode.ERI_CC_BCountry, ERefInfoCode.ERI_CC_ContactName, ERefInfoCode.ERI_CC_ContactSurname, ERefInfoCode.ERI_CC_InsertDate, ERefInfoCode.ERI_CC_ExternRef, ERefInfoCode.ERI_CC_ContactJob, ERefInfoCode.ERI_CC_BContactName, ERefInfoCode.ERI_CC_BTelephonNumber, ERefInfoCode.ERI_CC_BFaxNumber, ERefInfoCode.ERI_CC_BMail, ERefInfoCode.ERI_CC_IBAN_BankName, ERefInfoCode.ERI_CC_IBAN_BankBIC, ERefInfoCode.ERI_CC_IBAN_BankAddress1, ERefInfoCode.ERI_CC_IBAN_BankAddress2, ERefInfoCode.ERI_CC_IBAN_BankPostCode, ERefInfoCode.ERI_CC_IBAN_BankTown, ERefInfoCode.ERI_CC_IBAN_BankCountry, ERefInfoCode.ERI_CC_ActivityCode, ERefInfoCode.ERI_CC_LegalStatus, ERefInfoCode.ERI_CC_Contract_Type
					' Every contract customer code selects only the client's ContractCustomer_Code
					' key. This query cannot reach the contract customer fields themselves.
					req = req & ", C.ContractCustomer_Code"
					' The key itself is already the wanted value. Any other contract customer
					' field is flagged NeedExpandCC so it can be resolved from that key.
					If ColExp.RefInfo_Code <>  ERefInfoCode.ERI_CC_Code Then
						ColExp.NeedExpandCC = True
					End If
					'Donnees version G7
				Case ERefInfoCode.ERI_VersionG7
					
					'Numero de ligne et compteur
				Case ERefInfoCode.ERINumCounter, ERefInfoCode.ERIFixedNumber, ERefInfoCode.ERIFixedDate, ERefInfoCode.ERIFixedText, ERefInfoCode.ERISeparator, ERefInfoCode.ERIStartRunDate
					'Donnees saison
				Case ERefInfoCode.ERI_Season_Code, ERefInfoCode.ERI_Season_EndDate, ERefInfoCode.ERI_Season_Label, ERefInfoCode.ERI_Season_StartDate
					'Donnees tourniquet
				Case ERefInfoCode.ERI_RunningBatch_Code, ERefInfoCode.ERI_RunningBatch_Label, ERefInfoCode.ERI_RunningBatch_UserCode, ERefInfoCode.ERI_RunningExport_Code, ERefInfoCode.ERI_RunningExport_Label, ERefInfoCode.ERI_RunningTableExp_Code, ERefInfoCode.ERI_RunningTableExp_Label 
				' These cases, like the empty ones just above, accept codes whose values are not
				' read from this query. They add nothing to the SELECT and let the loop continue
				' without an error.
				Case ERefInfoCode.ERI_RunningExportNumOrder, ERefInfoCode.ERI_RunningTableExpNumOrder 
					
					
				Case Else 
					
					
					' An unhandled code stops the build at this column. The error text names the
					' code, and req is left holding only part of a query.
					GGlobal.GGEXPI.Error.InitWithString(GGlobal.MMsg.GetGlobalErrMessage(ERunGlobalErrMsg.ERGEMFieldNotValid, True), GBasic.GDeclaration.EErrorLevel.ELError, "GWTStandard", "MakeQueryClientPayment", GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDRefInfo, ColExp.RefInfo_Code), "", 0, "")
					Return False
			End Select
			' An alias is only added when IsDBRefInfo reports the code as database-backed, so
			' non-database columns get no Col name.
			If GGlobal.MRefInfo.IsDBRefInfo(ColExp.RefInfo_Code) Then
				req = req & " as Col" & ColExpNum
			End If
		Next ColExpNum
		
		'Constitution de la clause FROM
		req = req & " FROM (Client as C"
		' The inner join matches on both company code and client code. Clients without payment
		' operations are left out, and a client with several operations appears once per
		' operation.
		req = req & " INNER JOIN ClientPaymentOperation AS CPO"
		req = req & " ON (CPO.ClientCompanyCode = C.CompanyCode"
		req = req & " AND CPO.ClientCode = C.Code)"
		req = req & ")"
		
		
		'Constitution de la clause WHERE
		'Criteres de base
		req = req & " WHERE C.CompanyCode" & Line.CompanyCode.VBtoSQLEgal
		
		
		'Dates
		Select Case WorkingDate
			' Both bounds are inclusive. Only accounting date and operation date add a filter, so
			' any other WorkingDate value leaves the query without a date range.
			Case EWorkingDate.EWDAccountingDate
				' The dates are converted with the client database's base type, the same one used
				' for the payment identifier expression.
				req = req & " AND CPO.AccountingDate>=" & StartDate.DateTimeVBtoSQL(GGCLientGGCGlobal_definst.GGC.BaseType)
				req = req & " AND CPO.AccountingDate<=" & EndDate.DateTimeVBtoSQL(GGCLientGGCGlobal_definst.GGC.BaseType)
			Case EWorkingDate.EWDOperationDate
				req = req & " AND CPO.OperationDate>=" & StartDate.DateTimeVBtoSQL(GGCLientGGCGlobal_definst.GGC.BaseType)
				req = req & " AND CPO.OperationDate<=" & EndDate.DateTimeVBtoSQL(GGCLientGGCGlobal_definst.GGC.BaseType)
		End Select
		
		
		'Limits
		req = req & Limit.MakeQueryLimitWithNull(ERefCriteria.ERCClientType, "C.ClientType")
		' Client type and external ref use the WithNull variant, while payment type uses the plain
		' MakeQueryLimit. Each call returns a fragment that is appended directly after the WHERE
		' criteria already built.
		req = req & Limit.MakeQueryLimitWithNull(ERefCriteria.ERCClientExternalRef, "C.CExternalRef")
		req = req & Limit.MakeQueryLimit(ERefCriteria.ERCPaymentType, "CPO.PaymentTypeCode")
		
		' Reaching this point means every export column was matched by some case.
		MakeQueryClientPayment = True
	End Function
	''' <summary>
	''' Same pattern as MakeQueryClientPayment but against the ContractCustomer table alone. Column
	''' names are unqualified, and the first selected column is the unaliased CompanyCode. Dates and
	''' the boolean limit use the GD base type instead of the client database's.
	''' </summary>
	Private Function MakeQueryCC(ByRef Line As GLine, ByRef Limit As GLimit, ByRef WorkingDate As EWorkingDate, ByRef req As String) As Boolean
		
		Dim ColExp As GColExp
		Dim ColExpNum As Short
  Dim ColExpMax As Short
		
		'Initialisation de la requete
		req = "SELECT CompanyCode"
		'Constitution de la clause SELECT a partir de la ligne d'export
		ColExpMax = Line.ColExpList.Count
		For ColExpNum = 1 To ColExpMax
			ColExp = Line.ColExpList.Item(ColExpNum)
			Select Case ColExp.RefInfo_Code
				
				' Fixed values and separators add nothing, because their content does not come
				' from the database.
				Case ERefInfoCode.ERIFixedNumber, ERefInfoCode.ERIFixedDate, ERefInfoCode.ERIFixedText, ERefInfoCode.ERISeparator
				Case ERefInfoCode.ERI_CC_TaxID
					req = req & ", TaxID"
				Case ERefInfoCode.ERI_CC_BillingPeriod
					req = req & ", BillingPeriod"
				Case ERefInfoCode.ERICompanyCode
					req = req & ", CompanyCode"
				Case ERefInfoCode.ERI_CC_DateOfPaymentType
					req = req & ", DateOfPaymentType"
				Case ERefInfoCode.ERI_CC_DefaultPayment
					req = req & ", DefaultPayment"
				Case ERefInfoCode.ERI_CC_UpdateDate
					req = req & ", UpdateDate"
				Case ERefInfoCode.ERI_CC_DateOfPayment
					req = req & ", DateOfPayment"
				Case ERefInfoCode.ERI_CC_Nationality
					req = req & ", Nationality"
				Case ERefInfoCode.ERI_CC_Contract_Code
					req = req & ", Contract_Code"
				Case ERefInfoCode.ERI_CC_Comment
					req = req & ", Comment"
				Case ERefInfoCode.ERI_CC_Mail
					req = req & ", Mail"
				Case ERefInfoCode.ERI_CC_FaxNumber
					req = req & ", FaxNumber"
				Case ERefInfoCode.ERI_CC_TelephonNumber
					req = req & ", TelephonNumber"
				Case ERefInfoCode.ERI_CC_Country
					req = req & ", Country"
				Case ERefInfoCode.ERI_CC_PostCode
					req = req & ", PostCode"
				Case ERefInfoCode.ERI_CC_Address3
					req = req & ", Address3"
				Case ERefInfoCode.ERI_CC_Address2
					req = req & ", Address2"
				Case ERefInfoCode.ERI_CC_Address1
					req = req & ", Address1"
				Case ERefInfoCode.ERI_CC_Type
					req = req & ", CustomerType"
				Case ERefInfoCode.ERI_CC_Town
					req = req & ", Town"
				Case ERefInfoCode.ERI_CC_Code
					req = req & ", Code"
				Case ERefInfoCode.ERI_CC_Name
					req = req & ", Name"
				Case ERefInfoCode.ERI_CC_IBAN_Num, ERefInfoCode.ERI_CC_IBAN_Label, ERefInfoCode.ERI_CC_IBAN_BankName, ERefInfoCode.ERI_CC_IBAN_BankBIC, ERefInfoCode.ERI_CC_IBAN_BankAddress1, ERefInfoCode.ERI_CC_IBAN_BankAddress2, ERefInfoCode.ERI_CC_IBAN_BankPostCode, ERefInfoCode.ERI_CC_IBAN_BankTown, ERefInfoCode.ERI_CC_IBAN_BankCountry
					' All bank-detail codes select the contract customer Code and set
					' NeedExpandCC. Their values are therefore resolved from the code rather than
					' read from this table.
					req = req & " , Code"
					ColExp.NeedExpandCC = True
				' Run date, counter, season and run-info codes are accepted without adding a
				' column.
				Case ERefInfoCode.ERIStartRunDate, ERefInfoCode.ERINumCounter
				Case ERefInfoCode.ERI_Season_Code, ERefInfoCode.ERI_Season_EndDate, ERefInfoCode.ERI_Season_Label, ERefInfoCode.ERI_Season_StartDate
				Case ERefInfoCode.ERI_CC_ExternRef
					req = req & ", ExternRef"
				Case ERefInfoCode.ERI_CC_ContactJob
					req = req & ", ContactJob"
				Case ERefInfoCode.ERI_CC_BContactName
					req = req & ", BContactName"
				Case ERefInfoCode.ERI_CC_BTelephonNumber
					req = req & ", BTelephonNumber"
				Case ERefInfoCode.ERI_CC_BFaxNumber
					req = req & ", BFaxNumber"
				Case ERefInfoCode.ERI_CC_BMail
					req = req & ", BMail"
				Case ERefInfoCode.ERI_CC_InsertDate
					req = req & ", InsertDate"
				Case ERefInfoCode.ERI_RunningBatch_Code, ERefInfoCode.ERI_RunningBatch_Label, ERefInfoCode.ERI_RunningBatch_UserCode, ERefInfoCode.ERI_RunningExport_Code, ERefInfoCode.ERI_RunningExport_Label, ERefInfoCode.ERI_RunningTableExp_Code, ERefInfoCode.ERI_RunningTableExp_Label
				Case ERefInfoCode.ERI_RunningExportNumOrder, ERefInfoCode.ERI_RunningTableExpNumOrder
					
				' Line-number codes select the constant 1, as in the client payment query.
				Case ERefInfoCode.ERI_RunningBatch_LineNum, ERefInfoCode.ERI_RunningTableExp_LineNum, ERefInfoCode.ERI_RunningExport_LineNum
					req = req & ", 1"
					'Contact personnalisé
				Case ERefInfoCode.ERI_CC_BAddress1
					req = req & ", BAddress1"
				Case ERefInfoCode.ERI_CC_BAddress2
					req = req & ", BAddress2"
				Case ERefInfoCode.ERI_CC_BAddress3
					req = req & ", BAddress3"
				Case ERefInfoCode.ERI_CC_BPostCode
					req = req & ", BPostCode"
				Case ERefInfoCode.ERI_CC_BTown
					req = req & ", BTown"
				Case ERefInfoCode.ERI_CC_BCountry
					req = req & ", BCountry"
				Case ERefInfoCode.ERI_CC_ContactName
					req = req & ", ContactName"
				Case ERefInfoCode.ERI_CC_ContactSurname
					req = req & ", ContactSurname"
				Case ERefInfoCode.ERI_CC_Contract_Type
					req = req & ", ContractType"
				Case ERefInfoCode.ERI_CC_LegalStatus
					req = req & ", LegalStatus"
				Case ERefInfoCode.ERI_CC_ActivityCode
					req = req & ", ActivityCode"
					'Puisque on force l'utilisation de G7 comme source de donnée
				Case ERefInfoCode.ERI_VersionG7
					
				Case Else 
					
					' The error is recorded under this function's name. False is returned with req
					' only partly built.
					GGlobal.GGEXPI.Error.InitWithString(GGlobal.MMsg.GetGlobalErrMessage(ERunGlobalErrMsg.ERGEMFieldNotValid, True), GBasic.GDeclaration.EErrorLevel.ELError, "GWTStandard", "MakeQueryCC", GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDRefInfo, ColExp.RefInfo_Code), "", 0, "")
					Return False
			End Select
			' The alias uses the column's position in the line, so numbering matches
			' MakeQueryClientPayment for the same line layout.
			If GGlobal.MRefInfo.IsDBRefInfo(ColExp.RefInfo_Code) Then
				req = req & " as Col" & ColExpNum
			End If
		Next ColExpNum
		
		'Constitution de la clause FROM
		req = req & " FROM ContractCustomer"
		
		'Constitution de la clause WHERE
		'Criteres de base
		req = req & " WHERE CompanyCode" & Line.CompanyCode.VBtoSQLEgal
		
		
		'Dates
		Select Case WorkingDate
			' Only insert date and update date add a filter here. The accounting and operation
			' dates used by the client payment query leave this query without a date range.
			Case EWorkingDate.EWDInsertDate
				' Both bounds are inclusive and formatted for the GD database's base type.
				req = req & " AND InsertDate>=" & StartDate.DateTimeVBtoSQL(GDataGDGlobal_definst.GD.BaseType)
				req = req & " AND InsertDate<=" & EndDate.DateTimeVBtoSQL(GDataGDGlobal_definst.GD.BaseType)
			Case EWorkingDate.EWDUpdateDate
				req = req & " AND UpdateDate>=" & StartDate.DateTimeVBtoSQL(GDataGDGlobal_definst.GD.BaseType)
				req = req & " AND UpdateDate<=" & EndDate.DateTimeVBtoSQL(GDataGDGlobal_definst.GD.BaseType)
		End Select
		
		
		'Limits
		req = req & Limit.MakeQueryLimitBoolean(ERefCriteria.ERCCCOrderEntry, "OrderEntry", GDataGDGlobal_definst.GD.BaseType)
		' The OrderEntry limit is a boolean criterion that needs the base type to format its
		' value. Code, customer type and contract type use the plain limit helper.
		req = req & Limit.MakeQueryLimit(ERefCriteria.ERCContractCustomerCode, "Code")
		req = req & Limit.MakeQueryLimit(ERefCriteria.ERCContractCustomerType, "CustomerType")
		req = req & Limit.MakeQueryLimit(ERefCriteria.ERCContractType, "ContractType")
		
		' Reaching this point means every export column was handled, so req holds the full query.
		MakeQueryCC = True
	End Function
End Class
