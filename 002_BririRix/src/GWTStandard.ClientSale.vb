' Builds the SQL SELECT text for a client-sale export line from the line's column list, the limit
' criteria and the chosen working date. The function returns the text through the ByRef req
' argument and reports success as its Boolean result. Each column's RefInfo_Code adds one
' expression to the select list, or none, and may set flags on that column for later expansion. It
' may also force the optional Member and ClientSaleMoreInfo joins. The FROM clause and the WHERE
' filters are then appended, the filters bounded by the class's StartDate and EndDate.
Imports GBasic
Imports GGCLient

Partial Friend Class GWTStandard
    Implements BririRix.GWTInterface

    'Objets sources

    Private Function MakeQueryClientSale(ByRef Line As GLine, ByRef Limit As GLimit, ByRef WorkingDate As GDeclaration.EWorkingDate, ByRef req As String) As Boolean
        ' Holds the 1-based position of the current column in Line.ColExpList, which is also the
        ' number in its "Col" alias.
        Dim i As Short
        Dim sField As String
        ' The two join flags start from the limit criteria and can then be switched on by the
        ' columns, so the CSMI and M aliases exist whenever a select expression or a filter below
        ' names them.
        Dim NeedJoinToMoreInfo As Boolean
        Dim NeedJoinToMember As Boolean
        Dim ColExp As GColExp
        Dim StrDate As String

        ' The date format is read once and is used only by the operation-day column, which formats
        ' SO.OperationDate as a string.
        StrDate = GBDate.StringFormatOfDate()
        NeedJoinToMoreInfo = Limit.UseCriteria(GDeclaration.ERefCriteria.ERCMoreInfoCode) Or Limit.UseCriteria(GDeclaration.ERefCriteria.ERCMoreInfoValue)
        NeedJoinToMember = Limit.UseCriteria(GDeclaration.ERefCriteria.ERCFamilyCode)

        ' These five leading columns appear in every query ahead of the numbered columns, whatever
        ' Line asks for. The contract customer code is aliased CCCode so it cannot clash with a
        ' ColN alias.
        req = "SELECT C.CompanyCode, SO.TicketCompanyCode, SO.TicketCode, SO.TicketMinUnit, SO.ContractCustomerCode as CCCode"
        For i = 1 To Line.ColExpList.Count
            ColExp = Line.ColExpList.Item(i)
            Select Case ColExp.RefInfo_Code
                'CLIENT SECTION
                Case GDeclaration.ERefInfoCode.ERI_Client_Family_Code
                    ' Family_Code lives in the Member table, so picking this column forces the
                    ' Member join even when no family criterion is set.
                    req = req & ", M.Family_Code"
                    'force NeedJoinTomember
                    NeedJoinToMember = True

                Case GDeclaration.ERefInfoCode.ERI_CashState_InternalRef
                    req = req & ", SO.CashState_InternalRef"

                Case GDeclaration.ERefInfoCode.ERI_NbRefUnit, GDeclaration.ERefInfoCode.ERI_NbTicketRefUnit
                    ' Builds one string of the form quantity;company;code;usage, for example
                    ' 3;C1;TK;2, from the sale row. It then flags the column with
                    ' NeedExpandNbRefUnit, since the query returns only this composite value and
                    ' not a final unit count.
                    req = req & ", " & GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GGCLientGGCGlobal_definst.GGC.BaseType, "SO.TicketQuantity") & " + ';' + SO.TicketCompanyCode +';' + SO.TicketCode + ';' +" & GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GGCLientGGCGlobal_definst.GGC.BaseType, "SO.TicketUsage")
                    ColExp.NeedExpandNbRefUnit = True

                Case GDeclaration.ERefInfoCode.ERITicketAccGroup_Code
                    ' The accounting-group and ticket-type-group cases emit the same key and
                    ' differ only in the expand flag they set. The key is the trimmed ticket code
                    ' glued to the trimmed text of TicketMinUnit with no separator, so code 'AB '
                    ' and min unit 3 give 'AB3'.
                    req = req & "," & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GGCLientGGCGlobal_definst.GGC.BaseType, "SO.TicketCode")
                    req = req & "+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GGCLientGGCGlobal_definst.GGC.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GGCLientGGCGlobal_definst.GGC.BaseType, "SO.TicketMinUnit"))
                    ColExp.NeedExpandAccs = True

                Case GDeclaration.ERefInfoCode.ERITicketTypeGroup_Code
                    req = req & "," & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GGCLientGGCGlobal_definst.GGC.BaseType, "SO.TicketCode")
                    req = req & "+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GGCLientGGCGlobal_definst.GGC.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GGCLientGGCGlobal_definst.GGC.BaseType, "SO.TicketMinUnit"))
                    ColExp.NeedExpandTTypes = True

                    'COMMON SALE OPERATION SECTION
                Case GDeclaration.ERefInfoCode.ERI_Client_SaleID
                    ' The first assignment only converts InternalRef to a string. The second joins
                    ' the trimmed cash-state reference and that string with no separator, so
                    ' 'CS01' and 42 give 'CS0142'.
                    sField = GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GGCLientGGCGlobal_definst.GGC.BaseType, "SO.InternalRef")
                    sField = GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GGCLientGGCGlobal_definst.GGC.BaseType, "SO.CashState_InternalRef") & "+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GGCLientGGCGlobal_definst.GGC.BaseType, sField)
                    req = req & ", " & sField
                Case GDeclaration.ERefInfoCode.ERITransactionCode
                    req = req & ", SO.TransactionCode"
                Case GDeclaration.ERefInfoCode.ERI_Order_Code
                    req = req & ", SO.OrderCode"
                Case GDeclaration.ERefInfoCode.ERICashDesk_Code
                    sField = GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GGCLientGGCGlobal_definst.GGC.BaseType, "SO.CashState_InternalRef")
                    ' Takes two characters of the trimmed cash-state reference, starting at
                    ' position (length - 15), counted from its own length. For a 20-character
                    ' reference the substring starts at position 5. The expression is built as SQL
                    ' text, so the arithmetic runs in the database.
                    req = req & ", " & GBasicGBGlobal_definst.GB.SQLConverter.GMid(GGCLientGGCGlobal_definst.GGC.BaseType, sField, GBasicGBGlobal_definst.GB.SQLConverter.GLen(GGCLientGGCGlobal_definst.GGC.BaseType, sField) & "- 15", 2)
                Case GDeclaration.ERefInfoCode.ERIOperationDate
                    req = req & ", SO.OperationDate"
                Case GDeclaration.ERefInfoCode.ERIOperationDateDay
                    req = req & ", " & GBasicGBGlobal_definst.GB.SQLConverter.GFormatDate(GGCLientGGCGlobal_definst.GGC.BaseType, "SO.OperationDate", StrDate)
                Case GDeclaration.ERefInfoCode.ERI_OperationType
                    req = req & ", SO.OperationType"
                Case GDeclaration.ERefInfoCode.ERI_Ticket_StartValidityDate
                    req = req & ", SO.StartValidityDate"
                Case GDeclaration.ERefInfoCode.ERI_Ticket_EndValidityDate
                    req = req & ", SO.EndValidityDate"
                Case GDeclaration.ERefInfoCode.ERI_MainInternalRef
                    req = req & ", SO.MSaleOperation_InternalRef"
                Case GDeclaration.ERefInfoCode.ERI_InternalRef
                    req = req & ", SO.InternalRef"
                Case GDeclaration.ERefInfoCode.ERI_Ticket_MinUnit
                    req = req & ", SO.TicketMinUnit"
                Case GDeclaration.ERefInfoCode.ERI_Ticket_ShortCode
                    req = req & ", SO.TicketCode"
                Case GDeclaration.ERefInfoCode.ERI_Ticket_Usage
                    req = req & ", SO.TicketUsage"
                ' Product type, customer type, unit and duration all select the same
                ' company;code;usage key without quantity. They rely on NeedExpandCategory to turn
                ' it into the requested attribute.
                Case GDeclaration.ERefInfoCode.ERIProductType, GDeclaration.ERefInfoCode.ERICustomerType, GDeclaration.ERefInfoCode.ERIUnit, GDeclaration.ERefInfoCode.ERIDuration
                    req = req & ", SO.TicketCompanyCode + ';' + SO.TicketCode + ';' +"
                    req = req & GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GGCLientGGCGlobal_definst.GGC.BaseType, "SO.TicketUsage")
                    ColExp.NeedExpandCategory = True

                ' Each MoreInfo column reads from the CSMI alias, so it switches the MoreInfo join
                ' on.
                Case GDeclaration.ERefInfoCode.ERI_MoreInfo_Quantity
                    req = req & ", CSMI.Quantity"
                    NeedJoinToMoreInfo = True
                Case GDeclaration.ERefInfoCode.ERI_MoreInfo_NumOrder
                    req = req & ", CSMI.NumOrder"
                    NeedJoinToMoreInfo = True
                Case GDeclaration.ERefInfoCode.ERI_MoreInfo_Code
                    req = req & ", CSMI.MoreInfoCode"
                    NeedJoinToMoreInfo = True
                Case GDeclaration.ERefInfoCode.ERI_MoreInfo_Info
                    req = req & ", CSMI.Info"
                    NeedJoinToMoreInfo = True

                Case GDeclaration.ERefInfoCode.ERI_Client_Type
                    req = req & ", C.ClientType"
                Case GDeclaration.ERefInfoCode.ERI_Client_Country
                    req = req & ", C.Country_ListCode"
                Case GDeclaration.ERefInfoCode.ERI_Client_Mobile
                    req = req & ", C.MobilNumber"
                Case GDeclaration.ERefInfoCode.ERI_Client_Mailing
                    req = req & ", C.Mailing"
                Case GDeclaration.ERefInfoCode.ERI_Client_CommercialMailing
                    req = req & ", C.CommercialMailing"
                Case GDeclaration.ERefInfoCode.ERI_Client_ThirdPartMailing
                    req = req & ", C.ThirdPartMailing"
                Case GDeclaration.ERefInfoCode.ERI_Client_Ref
                    req = req & ", C.CExternalRef"
                Case GDeclaration.ERefInfoCode.ERICompanyCode
                    req = req & ", C.CompanyCode"
                Case GDeclaration.ERefInfoCode.ERI_Client_Code
                    req = req & ", C.Code"
                Case GDeclaration.ERefInfoCode.ERI_Client_Name
                    req = req & ", C.Name"
                Case GDeclaration.ERefInfoCode.ERI_Client_Surname
                    req = req & ", C.Surname"
                Case GDeclaration.ERefInfoCode.ERI_Client_Sex
                    req = req & ", C.Sex"
                Case GDeclaration.ERefInfoCode.ERI_Client_BirthDate
                    req = req & ", C.BirthDate"
                Case GDeclaration.ERefInfoCode.ERI_Client_Address1
                    req = req & ", C.Address1"
                Case GDeclaration.ERefInfoCode.ERI_Client_Address2
                    req = req & ", C.Address2"
                Case GDeclaration.ERefInfoCode.ERI_Client_Address3
                    req = req & ", C.Address3"
                Case GDeclaration.ERefInfoCode.ERI_Client_Address4
                    req = req & ", C.Address4"
                Case GDeclaration.ERefInfoCode.ERI_Client_PostCode
                    req = req & ", C.PostCode"
                Case GDeclaration.ERefInfoCode.ERI_Client_Town
                    req = req & ", C.Town"
                Case GDeclaration.ERefInfoCode.ERI_Client_TelephonNumber
                    req = req & ", C.TelephonNumber"
                Case GDeclaration.ERefInfoCode.ERI_Client_FaxNumber
                    req = req & ", C.FaxNumber"
                Case GDeclaration.ERefInfoCode.ERI_Client_Mail
                    req = req & ", C.Mail"
                Case GDeclaration.ERefInfoCode.ERI_Client_Comment
                    req = req & ", C.Comment"
                Case GDeclaration.ERefInfoCode.ERI_Client_InsertDate
                    req = req & ", C.InsertDate"

                    'Section Console
                Case GDeclaration.ERefInfoCode.ERI_RunningTableExp_LineNum, GDeclaration.ERefInfoCode.ERI_RunningExport_LineNum, GDeclaration.ERefInfoCode.ERI_RunningBatch_LineNum
                    ' The running line-number columns get a constant 1 per row, which keeps a slot
                    ' in the select list for that column.
                    req = req & ", 1"

                Case GDeclaration.ERefInfoCode.ERI_Ticket_UsageCode
                    req = req & "," & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GGCLientGGCGlobal_definst.GGC.BaseType, "SO.TicketCode")
                    ' Pads the usage to two digits with Right('00'+usage,2) after the trimmed
                    ' ticket code. Code 'TK' with usage 5 gives 'TK' + Right('005',2) = 'TK05'.
                    req = req & "+ Right('00'+"
                    req = req & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GGCLientGGCGlobal_definst.GGC.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GGCLientGGCGlobal_definst.GGC.BaseType, "SO.TicketUsage"))
                    req = req & ",2)"
                Case GDeclaration.ERefInfoCode.ERI_Ticket_Label
                    req = req & ", SO.TicketLabel"
                Case GDeclaration.ERefInfoCode.ERIQuantity
                    req = req & ", SO.TicketQuantity"
                ' The accounting date and the accounting day number both read SO.AccountingDate.
                ' Likewise the two amount codes below both read SO.Amount.
                Case GDeclaration.ERefInfoCode.ERIAccountingDate, GDeclaration.ERefInfoCode.ERIAccountingDayNumber
                    req = req & ", SO.AccountingDate"
                Case GDeclaration.ERefInfoCode.ERIAmount, GDeclaration.ERefInfoCode.ERISecondAmount
                    req = req & ", SO.Amount"
                Case GDeclaration.ERefInfoCode.ERIPriceGroupCode
                    req = req & ", SO.PriceGroupCode"
                Case GDeclaration.ERefInfoCode.ERITaxRate
                    req = req & ", SO.RateTax"
                Case GDeclaration.ERefInfoCode.ERI_Ticket_Price
                    req = req & ", SO.TicketPrice"
                Case GDeclaration.ERefInfoCode.ERIAmountHT
                    ' Net amount is the stored amount less the stored tax amount. The tax column
                    ' below instead derives tax from the rate.
                    req = req & ", SO.Amount-SO.TaxAmount"
                Case GDeclaration.ERefInfoCode.ERITaxAmount
                    ' Extracts tax from a tax-inclusive amount. With Amount 120 and RateTax 20 it
                    ' gives 20*120/(100+20) = 20.
                    req = req & ", (SO.RateTax*SO.Amount/(100+SO.RateTax))"
                Case GDeclaration.ERefInfoCode.ERIVoucher
                    req = req & ", SO.Voucher"

                    '-----------------------------------------
                    'SECTION : Contract customer fields
                    '-----------------------------------------
                Case GDeclaration.ERefInfoCode.ERI_CC_TaxID, GDeclaration.ERefInfoCode.ERI_CC_Code, GDeclaration.ERefInfoCode.ERI_CC_Name, GDeclaration.ERefInfoCode.ERI_CC_Address1, GDeclaration.ERefInfoCode.ERI_CC_Address2, GDeclaration.ERefInfoCode.ERI_CC_Address3, GDeclaration.ERefInfoCode.ERI_CC_PostCode, GDeclaration.ERefInfoCode.ERI_CC_Country, GDeclaration.ERefInfoCode.ERI_CC_Town, GDeclaration.ERefInfoCode.ERI_CC_TelephonNumber, GDeclaration.ERefInfoCode.ERI_CC_FaxNumber, GDeclaration.ERefInfoCode.ERI_CC_Mail, GDeclaration.ERefInfoCode.ERI_CC_Comment, GDeclaration.ERefInfoCode.ERI_CC_Contract_Code, GDeclaration.ERefInfoCode.ERI_CC_Nationality, GDeclaration.ERefInfoCode.ERI_CC_DateOfPayment, GDeclaration.ERefInfoCode.ERI_CC_BillingPeriod, GDeclaration.ERefInfoCode.ERI_CC_UpdateDate, GDeclaration.ERefInfoCode.ERI_CC_DefaultPayment, GDeclaration.ERefInfoCode.ERI_CC_DateOfPaymentType, GDeclaration.ERefInfoCode.ERI_CC_IBAN_Num, GDeclaration.ERefInfoCode.ERI_CC_IBAN_Label, GDeclaration.ERefInfoCode.ERI_CC_BAddress1, GDeclaration.ERefInfoCode.ERI_CC_BAddress2, GDeclaration.ERefInfoCode.ERI_CC_BAddress3, GDeclaration.ERefInfoCode.ERI_CC_BPostCode, GDeclaration.ERefInfoCode.ERI_CC_BTown, GDeclaration.ERefInfoCode.ERI_CC_BCountry, GDeclaration.ERefInfoCode.ERI_CC_ContactName, GDeclaration.ERefInfoCode.ERI_CC_ContactSurname, GDeclaration.ERefInfoCode.ERI_CC_InsertDate, GDeclaration.ERefInfoCode.ERI_CC_ExternRef, GDeclaration.ERefInfoCode.ERI_CC_ContactJob, GDeclaration.ERefInfoCode.ERI_CC_BContactName, GDeclaration.ERefInfoCode.ERI_CC_BTelephonNumber, GDeclaration.ERefInfoCode.ERI_CC_BFaxNumber, GDeclaration.ERefInfoCode.ERI_CC_BMail, GDeclaration.ERefInfoCode.ERI_CC_IBAN_BankName, GDeclaration.ERefInfoCode.ERI_CC_IBAN_BankBIC, GDeclaration.ERefInfoCode.ERI_CC_IBAN_BankAddress1, GDeclaration.ERefInfoCode.ERI_CC_IBAN_BankAddress2, GDeclaration.ERefInfoCode.ERI_CC_IBAN_BankPostCode, GDeclaration.ERefInfoCode.ERI_CC_IBAN_BankTown, GDeclaration.ERefInfoCode.ERI_CC_IBAN_BankCountry, GDeclaration.ERefInfoCode.ERI_CC_ActivityCode, GDeclaration.ERefInfoCode.ERI_CC_LegalStatus, GDeclaration.ERefInfoCode.ERI_CC_Contract_Type

                    ' Every contract-customer field selects only the customer code. Each such
                    ' column repeats SO.ContractCustomerCode under its own ColN alias.
                    req = req + ", SO.ContractCustomerCode"

                    ' The code column is already the final value, so only the other
                    ' contract-customer fields are flagged NeedExpandCC to be looked up from the
                    ' code.
                    If ColExp.RefInfo_Code <> GDeclaration.ERefInfoCode.ERI_CC_Code Then

                        ColExp.NeedExpandCC = True

                    End If
                    'END of section

                    '-----------------------------------------
                    'Application Info Section
                    '-----------------------------------------
                Case GDeclaration.ERefInfoCode.ERI_VersionG7
                    'Traité en delphi pour des raisons de date

                    '-----------------------------------------
                    'Fixed fields Section
                    '-----------------------------------------
                Case GDeclaration.ERefInfoCode.ERIFixedDate, GDeclaration.ERefInfoCode.ERIFixedNumber, GDeclaration.ERefInfoCode.ERIFixedText, GDeclaration.ERefInfoCode.ERISeparator, GDeclaration.ERefInfoCode.ERIStartRunDate, GDeclaration.ERefInfoCode.ERINumCounter

                    '- - - - - - - - - - - - -
                    'Info Season

                Case GDeclaration.ERefInfoCode.ERI_Season_Code, GDeclaration.ERefInfoCode.ERI_Season_Label, GDeclaration.ERefInfoCode.ERI_Season_StartDate, GDeclaration.ERefInfoCode.ERI_Season_EndDate
                    'Rien
                    '- - - - - - - - - - - - -
                    'Running info

                Case GDeclaration.ERefInfoCode.ERI_RunningBatch_Code, GDeclaration.ERefInfoCode.ERI_RunningBatch_Label, GDeclaration.ERefInfoCode.ERI_RunningBatch_UserCode, GDeclaration.ERefInfoCode.ERI_RunningExport_Code, GDeclaration.ERefInfoCode.ERI_RunningExport_Label, GDeclaration.ERefInfoCode.ERI_RunningTableExp_Code, GDeclaration.ERefInfoCode.ERI_RunningTableExp_Label,
                    GDeclaration.ERefInfoCode.ERI_RunningExportNumOrder, GDeclaration.ERefInfoCode.ERI_RunningTableExpNumOrder
                    'Fait en delphi

                    '- - - - - - - - - - - - -
                    'Construction du code
                Case GDeclaration.ERefInfoCode.ERI_Sale_ExternalRef
                    ' The external sale reference is read straight from the sale row.
                    req = req + ", SO.ExternalRef"

                Case Else
                    ' Any code not listed above is rejected. The error names the column through
                    ' the message found for its numeric code, and req is left half built, so
                    ' callers must not use it when False is returned.
                    GGlobal.GGEXPI.Error.InitWithString(GGlobal.MMsg.GetGlobalErrMessage(GDeclaration.ERunGlobalErrMsg.ERGEMFieldNotValid, True), GBasic.GDeclaration.EErrorLevel.PrivateError, "GWTStandard", "MakeQueryClientSale", GGlobal.MMessage.FindMessage(GDeclaration.EMessageType.EMTTable, CInt(ColExp.RefInfo_Code)), "", 0, "")
                    Return False
            End Select

            ' Only codes that IsDBRefInfo accepts get a "Col" alias. The alias uses the column's
            ' position, so numbers can skip: DB, fixed text, DB gives Col1 and Col3.
            If GGlobal.MRefInfo.IsDBRefInfo(ColExp.RefInfo_Code) Then

                req = req & " as " & "Col" & i

            End If
        Next i

        'Finalisation de la requete
        req = req + " FROM ((Client as C"
        ' Client and sale are matched on both company and client code. A sale whose client row is
        ' missing is left out by the inner join.
        req = req & " INNER JOIN ClientSaleOperation AS SO"

        req = req + " ON (SO.ClientCompanyCode = C.CompanyCode"
        req = req + " AND SO.ClientCode = C.Code)"

        ' The parentheses are balanced across all four join combinations. The FROM opens two, each
        ' optional join closes one before its ON clause opens another, and the unconditional ")"
        ' after each block closes the pending one. Whichever joins are present, nothing is left
        ' open before WHERE.
        If NeedJoinToMember Then
            req = req + ") "
            req = req + " LEFT JOIN Member AS M"
            req = req + " ON (C.CompanyCode = M.CompanyCode"
            req = req + " AND C.Code=M.Client_Code"
        End If
        req = req + ")"

        ' MoreInfo rows are matched on the sale's company, cash-state reference and internal
        ' reference. A sale with several MoreInfo rows therefore yields one result row per
        ' MoreInfo row.
        If NeedJoinToMoreInfo Then
            req = req + ") "
            req = req & " LEFT JOIN ClientSaleMoreInfo AS CSMI"
            req = req + " ON (SO.CompanyCode = CSMI.ClientSaleOperation_CompanyCode"
            req = req + " AND SO.CashState_InternalRef = CSMI.ClientSaleOperation_CashStateRef"
            req = req + " AND SO.InternalRef = CSMI.ClientSaleOperation_InternalRef"
        End If
        req = req + ")"

        'Filtrage de la société
        req = req & " WHERE C.CompanyCode" & Line.CompanyCode.VBtoSQLEgal()

        ' The working date picks which sale date is bounded, with both StartDate and EndDate
        ' inclusive. Any other WorkingDate value adds no date filter, leaving only the company
        ' filter above.
        Select Case WorkingDate
            Case GDeclaration.EWorkingDate.EWDAccountingDate
                req = req & " AND SO.AccountingDate>=" & StartDate.DateTimeVBtoSQL(GGCLientGGCGlobal_definst.GGC.BaseType)
                req = req & " AND SO.AccountingDate<=" & EndDate.DateTimeVBtoSQL(GGCLientGGCGlobal_definst.GGC.BaseType)
            Case GDeclaration.EWorkingDate.EWDOperationDate
                req = req & " AND SO.OperationDate>=" & StartDate.DateTimeVBtoSQL(GGCLientGGCGlobal_definst.GGC.BaseType)
                req = req & " AND SO.OperationDate<=" & EndDate.DateTimeVBtoSQL(GGCLientGGCGlobal_definst.GGC.BaseType)
            Case GDeclaration.EWorkingDate.EWDStartValidityDate
                req = req & " AND SO.StartValidityDate>=" & StartDate.DateTimeVBtoSQL(GGCLientGGCGlobal_definst.GGC.BaseType)
                req = req & " AND SO.StartValidityDate<=" & EndDate.DateTimeVBtoSQL(GGCLientGGCGlobal_definst.GGC.BaseType)
        End Select


        ' Each limit helper returns a fragment that is appended straight after the existing WHERE
        ' conditions, so each fragment must bring its own connector. The CSMI and M fragments
        ' depend on the joins forced at the top from the same criteria.
        req = req & Limit.MakeQueryLimitWithNull(GDeclaration.ERefCriteria.ERCClientType, "C.ClientType")
        req = req & Limit.MakeQueryLimit(GDeclaration.ERefCriteria.ERCPriceGroup, "SO.PriceGroupCode")
        req = req & Limit.MakeQueryLimitWithNull(GDeclaration.ERefCriteria.ERCMoreInfoCode, "CSMI.MoreInfoCode")
        req = req & Limit.MakeQueryLimit(GDeclaration.ERefCriteria.ERCMoreInfoValue, "CSMI.Info")
        req = req & Limit.MakeQueryLimitWithNull(GDeclaration.ERefCriteria.ERCClientExternalRef, "C.CExternalRef")
        req = req & Limit.MakeQueryLimitWithNull(GDeclaration.ERefCriteria.ERCContractCustomerCode, "SO.ContractCustomerCode")
        req = req & Limit.MakeQueryLimit(GDeclaration.ERefCriteria.ERCFamilyCode, "M.Family_Code")
        ' The ticket filter gets the database type so it can build dialect-specific SQL, as the
        ' converter calls above do.
        req = req & Limit.MakeQueryTicketLimit(GGCLientGGCGlobal_definst.GGC.BaseType)
        req = req & Limit.MakeQueryLimitWithNull(GDeclaration.ERefCriteria.ERCVoucher, "SO.Voucher")

        ' Reaching here means every column was recognised and req holds the complete statement.
        Return True
    End Function

End Class
