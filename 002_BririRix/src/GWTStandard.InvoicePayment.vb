' Builds the SQL text that reads invoice payments from the Payment table for one export line. The
' line's column expressions are walked in order: each recognised reference code adds its Payment
' column, and database-backed ones get a positional alias. Customer-contract details other than
' the code itself are flagged with NeedExpandCC rather than selected. Company, date-window and
' limit filters come last, and the finished text goes back through the ByRef req argument.
Option Strict Off
Option Explicit On
Imports GBasic.GTools
Imports GBasic.GDeclaration
Partial Friend Class GWTStandard
	Implements GWTInterface

    ''' <summary>
    ''' Returns True with req holding the whole statement. If a column uses an unknown reference
    ''' code, it records an error on the global error object and returns False, leaving req half
    ''' built. NeedExpandCC flags set before that stay on the column objects.
    ''' </summary>
    Private Function MakeQueryInvoicePayment(ByRef Line As GLine, ByRef Limit As GLimit, ByRef WorkingDate As GDeclaration.EWorkingDate, ByRef req As String) As Boolean
        ' These two columns always come first, ahead of every column expression. The ColN aliases
        ' therefore follow the expression's index in ColExpList, not its position in the result
        ' row.
        req = "SELECT P.CompanyCode, P.ContractCustomer_Code as CCCode"
        Dim n As Short
        ' ColExpList is read from index 1 to Count. An empty list leaves only the two fixed
        ' columns.
        For n = 1 To Line.ColExpList.Count
            Dim colExp As GColExp = Line.ColExpList.Item(n)
            Select Case colExp.RefInfo_Code
                Case GDeclaration.ERefInfoCode.ERI_PaymentType_Code
                    req = String.Concat(req, ", P.PaymentType_Code")
                Case GDeclaration.ERefInfoCode.ERIAmount, GDeclaration.ERefInfoCode.ERISecondAmount
                    req = String.Concat(req, ", P.Amount")
                ' Every customer-contract field reads only ContractCustomer_Code from Payment,
                ' because Payment holds no other customer data here.
                Case GDeclaration.ERefInfoCode.ERI_CC_TaxID, GDeclaration.ERefInfoCode.ERI_CC_Code, GDeclaration.ERefInfoCode.ERI_CC_Name, GDeclaration.ERefInfoCode.ERI_CC_Address1, GDeclaration.ERefInfoCode.ERI_CC_Address2, GDeclaration.ERefInfoCode.ERI_CC_Address3, GDeclaration.ERefInfoCode.ERI_CC_PostCode, GDeclaration.ERefInfoCode.ERI_CC_Country, GDeclaration.ERefInfoCode.ERI_CC_Town, GDeclaration.ERefInfoCode.ERI_CC_TelephonNumber, GDeclaration.ERefInfoCode.ERI_CC_FaxNumber, GDeclaration.ERefInfoCode.ERI_CC_Mail, GDeclaration.ERefInfoCode.ERI_CC_Comment, GDeclaration.ERefInfoCode.ERI_CC_Contract_Code, GDeclaration.ERefInfoCode.ERI_CC_Nationality, GDeclaration.ERefInfoCode.ERI_CC_DateOfPayment, GDeclaration.ERefInfoCode.ERI_CC_BillingPeriod, GDeclaration.ERefInfoCode.ERI_CC_UpdateDate, GDeclaration.ERefInfoCode.ERI_CC_DefaultPayment, GDeclaration.ERefInfoCode.ERI_CC_DateOfPaymentType, GDeclaration.ERefInfoCode.ERI_CC_IBAN_Num, GDeclaration.ERefInfoCode.ERI_CC_IBAN_Label, GDeclaration.ERefInfoCode.ERI_CC_BAddress1, GDeclaration.ERefInfoCode.ERI_CC_BAddress2, GDeclaration.ERefInfoCode.ERI_CC_BAddress3, GDeclaration.ERefInfoCode.ERI_CC_BPostCode, GDeclaration.ERefInfoCode.ERI_CC_BTown, GDeclaration.ERefInfoCode.ERI_CC_BCountry, GDeclaration.ERefInfoCode.ERI_CC_ContactName, GDeclaration.ERefInfoCode.ERI_CC_ContactSurname, GDeclaration.ERefInfoCode.ERI_CC_InsertDate, GDeclaration.ERefInfoCode.ERI_CC_ExternRef, GDeclaration.ERefInfoCode.ERI_CC_ContactJob, GDeclaration.ERefInfoCode.ERI_CC_BContactName, GDeclaration.ERefInfoCode.ERI_CC_BTelephonNumber, GDeclaration.ERefInfoCode.ERI_CC_BFaxNumber, GDeclaration.ERefInfoCode.ERI_CC_BMail, GDeclaration.ERefInfoCode.ERI_CC_IBAN_BankName, GDeclaration.ERefInfoCode.ERI_CC_IBAN_BankBIC, GDeclaration.ERefInfoCode.ERI_CC_IBAN_BankAddress1, GDeclaration.ERefInfoCode.ERI_CC_IBAN_BankAddress2, GDeclaration.ERefInfoCode.ERI_CC_IBAN_BankPostCode, GDeclaration.ERefInfoCode.ERI_CC_IBAN_BankTown, GDeclaration.ERefInfoCode.ERI_CC_IBAN_BankCountry, GDeclaration.ERefInfoCode.ERI_CC_ActivityCode, GDeclaration.ERefInfoCode.ERI_CC_LegalStatus, GDeclaration.ERefInfoCode.ERI_CC_Contract_Type
                    req = String.Concat(req, ", P.ContractCustomer_Code")
                    ' Any field other than the code itself is flagged so its value can be derived
                    ' later from the selected code.
                    If colExp.RefInfo_Code <> GDeclaration.ERefInfoCode.ERI_CC_Code Then colExp.NeedExpandCC = True
                Case GDeclaration.ERefInfoCode.ERI_IP_InsertDate
                    req = String.Concat(req, ", P.InsertDate")
                Case GDeclaration.ERefInfoCode.ERI_IP_Lettering
                    ' Lettering is taken as the first two characters of the payment code.
                    req = String.Concat(req, ", Left(P.Code,2)")
                Case GDeclaration.ERefInfoCode.ERICompanyCode
                    req = String.Concat(req, ", P.CompanyCode")
                Case GDeclaration.ERefInfoCode.ERI_IP_ExternalRef
                    req = String.Concat(req, ", P.ExternalRef")
                Case GDeclaration.ERefInfoCode.ERI_IP_Comment
                    req = String.Concat(req, ", P.Comment")
                Case GDeclaration.ERefInfoCode.ERI_IP_Code
                    req = String.Concat(req, ", P.Code")
                Case GDeclaration.ERefInfoCode.ERI_IP_PaymentDate
                    req = String.Concat(req, ", P.PaymentDate")
                ' The empty cases below accept these codes without adding a Payment column, since
                ' their values do not come from this table.
                Case GDeclaration.ERefInfoCode.ERI_VersionG7
                Case GDeclaration.ERefInfoCode.ERIFixedDate, GDeclaration.ERefInfoCode.ERIFixedNumber, GDeclaration.ERefInfoCode.ERIFixedText, GDeclaration.ERefInfoCode.ERISeparator
                Case GDeclaration.ERefInfoCode.ERINumCounter
                Case GDeclaration.ERefInfoCode.ERIStartDate, GDeclaration.ERefInfoCode.ERIEndDate, GDeclaration.ERefInfoCode.ERIStartRunDate
                Case GDeclaration.ERefInfoCode.ERI_Season_Code, GDeclaration.ERefInfoCode.ERI_Season_Label, GDeclaration.ERefInfoCode.ERI_Season_StartDate, GDeclaration.ERefInfoCode.ERI_Season_EndDate
                Case GDeclaration.ERefInfoCode.ERI_RunningBatch_Code, GDeclaration.ERefInfoCode.ERI_RunningBatch_Label, GDeclaration.ERefInfoCode.ERI_RunningBatch_UserCode, GDeclaration.ERefInfoCode.ERI_RunningExport_Code, GDeclaration.ERefInfoCode.ERI_RunningExport_Label, GDeclaration.ERefInfoCode.ERI_RunningTableExp_Code, GDeclaration.ERefInfoCode.ERI_RunningTableExp_Label
                Case GDeclaration.ERefInfoCode.ERI_MainCurrency_Code, GDeclaration.ERefInfoCode.ERI_MainCurrency_CodeAlpha, GDeclaration.ERefInfoCode.ERI_MainCurrency_Label
                Case GDeclaration.ERefInfoCode.ERI_RunningExportNumOrder, GDeclaration.ERefInfoCode.ERI_RunningTableExpNumOrder
                ' Any code not listed above is invalid for payments. The error message includes
                ' the numeric code, and building stops at once.
                Case Else
                    GGlobal.GGEXPI.Error.InitWithString(GGlobal.MMsg.GetGlobalErrMessage(GDeclaration.ERunGlobalErrMsg.ERGEMFieldNotValid, True), , "GWTStandard", "MakeQueryInvoicePayment", GGlobal.MMessage.FindMessage(GDeclaration.EEMsg.EEMRefInfo_unknown, CInt(colExp.RefInfo_Code)))
                    Return False
            End Select
            ' The alias binds to the column just appended. For example, if the third expression is
            ' an amount, the text gains ", P.Amount as Col3".
            If GGlobal.MRefInfo.IsDBRefInfo(colExp.RefInfo_Code) Then req = String.Concat(req, " as Col", CStr(n))
        Next n
        req = String.Concat(req, " FROM Payment as P")
        ' The company filter is always applied, using the comparison text that VBtoSQLEgal
        ' produces for Line.CompanyCode.
        req = String.Concat(req, " WHERE P.CompanyCode", Line.CompanyCode.VBtoSQLEgal)
        ' Only two working-date modes filter by date, and both bounds are inclusive. Any other
        ' WorkingDate value adds no date condition, so every date for the company is read.
        Select Case WorkingDate
            Case GDeclaration.EWorkingDate.EWDInvoicePaymentDate
                ' StartDate and EndDate are class members, formatted for the database type held in
                ' GI.BaseType.
                req = String.Concat(req, " AND P.PaymentDate>=", StartDate.DateTimeVBtoSQL(UpgradeSupport.GInvoicingGIGlobal_definst.GI.BaseType))
                req = String.Concat(req, " AND P.PaymentDate<=", EndDate.DateTimeVBtoSQL(UpgradeSupport.GInvoicingGIGlobal_definst.GI.BaseType))
            Case GDeclaration.EWorkingDate.EWDInsertDate
                req = String.Concat(req, " AND P.InsertDate>=", StartDate.DateTimeVBtoSQL(UpgradeSupport.GInvoicingGIGlobal_definst.GI.BaseType))
                req = String.Concat(req, " AND P.InsertDate<=", EndDate.DateTimeVBtoSQL(UpgradeSupport.GInvoicingGIGlobal_definst.GI.BaseType))
        End Select
        ' Each limit's text is appended straight after the existing WHERE conditions. For the SQL
        ' to stay valid, it must supply its own leading connector or be empty. The criteria cover
        ' payment code, PType, contract customer and payment type.
        req = String.Concat(req, Limit.MakeQueryLimit(GDeclaration.ERefCriteria.ERCIPCode, "P.Code"))
        req = String.Concat(req, Limit.MakeQueryLimit(GDeclaration.ERefCriteria.ERCIPPType, "P.PType"))
        req = String.Concat(req, Limit.MakeQueryLimit(GDeclaration.ERefCriteria.ERCContractCustomerCode, "P.ContractCustomer_Code"))
        req = String.Concat(req, Limit.MakeQueryLimit(GDeclaration.ERefCriteria.ERCPaymentType, "P.PaymentType_Code"))
        Return True
    End Function

End Class
