' Builds the SQL SELECT statements that read payment order rows and badge history rows for an
' export line, and loads the contract customers allowed by a limit's criteria. Each query builder
' walks the line's column expressions in order, appends one selected column per supported
' expression, aliases database-backed ones by their position, and flags columns whose value must
' be expanded afterwards. It then adds the company, date-range and limit conditions. Both builders
' report an unsupported expression through the global error object and return False, so req must
' not be used unless they return True. The badge history builder works out which extra tables to
' join from the columns, the working date and the criteria.
Partial Friend Class GWTStandard
    Implements GWTInterface

#Region "Runtime Functions"
    ''' <summary>
    ''' Returns True with CCs left Nothing when the limit uses neither the contract customer type
    ''' criterion nor the order entry criterion, so Nothing here means no list was built, not that
    ''' no customer matched. Otherwise CCs holds one entry per matching contract customer of the
    ''' current global company, keyed by its trimmed code, and the result is that of the query.
    ''' </summary>
    Private Function BuildCCs(ByRef Line As GLine, ByRef Limit As GLimit, ByRef BaseType As GBasic.GDeclaration.EDBDriverType, ByRef CCs As GBasic.GCollectionGBString) As Boolean
        Const SourceName As String = "BuildCCs"
        Dim Req As String
        Dim RS As GBasic.GMDBResultSet = Nothing
        Dim CC As GBasic.GBString
        BuildCCs = True
        CCs = Nothing
        If Limit.UseCriteria(GDeclaration.ERefCriteria.ERCContractCustomerType) Or Limit.UseCriteria(GDeclaration.ERefCriteria.ERCCCOrderEntry) Then
            CCs = New GBasic.GCollectionGBString
            Req = "SELECT Code,CustomerType"
            Req = Req & " FROM ContractCustomer"
            Req = Req & " WHERE CompanyCode" & GGlobal.GGEXPI.Company.Code.VBtoSQLEgal
            ' Each limit fragment is appended straight after the company condition, so each one
            ' supplies its own connector.
            Req = Req & Limit.MakeQueryLimit(GDeclaration.ERefCriteria.ERCContractCustomerType, "CustomerType")
            ' BaseType is passed so the boolean order entry condition is written for the given
            ' database driver type.
            Req = Req & Limit.MakeQueryLimitBoolean(GDeclaration.ERefCriteria.ERCCCOrderEntry, "OrderEntry", BaseType)
            ' If the query fails, the function returns False with CCs already created but empty,
            ' and RS is neither read nor closed.
            BuildCCs = UpgradeSupport.GDataGDGlobal_definst.GD.ExecuteQueryWithResultNoNbr(Req, RS)
            If BuildCCs Then
                Do While Not RS.EOF
                    CC = New GBasic.GBString
                    ' The key is the trimmed code so a lookup by an unpadded code finds the entry;
                    ' the stored value comes from SQLToVB and this code does not trim it.
                    CC.SQLToVB(RS.rdoColumns("Code"))
                    CCs.Add(CC, Trim(RS.rdoColumns("Code").Value), Nothing, Nothing)
                    RS.MoveNext()
                Loop
                ' The result set is closed only after the loop has read every row.
                RS.Close()
            End If
        End If
    End Function
#End Region

#Region "Make Query Functions"
    ''' <summary>
    ''' Builds in req a SELECT over the payment order work table chosen by WorkTable, with one
    ''' column per expression of Line in ColExpList order. The rows are restricted to Line's
    ''' company, to the StartDate to EndDate range on the column picked by WorkingDate, and to the
    ''' payment type and contract customer limits. Returns True when every expression is supported;
    ''' otherwise it sets the global error and returns False with req only half built.
    ''' </summary>
    Private Function MakeQueryPaymentOrder(ByRef Line As GLine, _
                                     ByRef Limit As GLimit, _
                                     ByRef WorkingDate As GDeclaration.EWorkingDate, _
                                     ByRef WorkTable As GGCLient.GDeclaration.EPaymentOrderWorkTable, _
                                     ByRef req As String) As Boolean
        Const SourceName As String = "MakeQueryPaymentOrder"
        'SELECT
        req = "SELECT PORD.CompanyCode"
        Dim I As Short

        For I = 1 To Line.ColExpList.Count
            With Line.ColExpList(I)
                Select Case .RefInfo_Code
                    Case GDeclaration.ERefInfoCode.ERI_PaymentType_Code
                        req = req & ", PORD.PaymentTypeCode"
                    ' Every contract customer field maps to the same ContractCustomer_Code column,
                    ' since only the code is selected from the payment order table.
                    Case GDeclaration.ERefInfoCode.ERI_CC_TaxID, _
                            GDeclaration.ERefInfoCode.ERI_CC_Code, _
                            GDeclaration.ERefInfoCode.ERI_CC_Name, _
                            GDeclaration.ERefInfoCode.ERI_CC_Address1, _
                            GDeclaration.ERefInfoCode.ERI_CC_Address2, _
                            GDeclaration.ERefInfoCode.ERI_CC_Address3, _
                            GDeclaration.ERefInfoCode.ERI_CC_PostCode, _
                            GDeclaration.ERefInfoCode.ERI_CC_Country, _
                            GDeclaration.ERefInfoCode.ERI_CC_Town, _
                            GDeclaration.ERefInfoCode.ERI_CC_BillingPeriod, _
                            GDeclaration.ERefInfoCode.ERI_CC_UpdateDate, _
                            GDeclaration.ERefInfoCode.ERI_CC_TelephonNumber, _
                            GDeclaration.ERefInfoCode.ERI_CC_FaxNumber, _
                            GDeclaration.ERefInfoCode.ERI_CC_Mail, _
                            GDeclaration.ERefInfoCode.ERI_CC_Comment, _
                            GDeclaration.ERefInfoCode.ERI_CC_Nationality, _
                            GDeclaration.ERefInfoCode.ERI_CC_DateOfPayment, _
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
                            GDeclaration.ERefInfoCode.ERI_CC_Contract_Type, _
                            GDeclaration.ERefInfoCode.ERI_CC_Contract_Code
                        req = req & ", PORD.ContractCustomer_Code"
                        ' Any field other than the code itself is flagged NeedExpandCC, because
                        ' the value read is the code and not the requested field; the code column
                        ' is used as read.
                        If .RefInfo_Code <> GDeclaration.ERefInfoCode.ERI_CC_Code Then .NeedExpandCC = True
                    Case GDeclaration.ERefInfoCode.ERI_PORD_InsertDate
                        req = req & ", PORD.InsertDate"
                    Case GDeclaration.ERefInfoCode.ERI_PORD_EncashDate
                        req = req & ", PORD.EncashDate"
                    Case GDeclaration.ERefInfoCode.ERI_PORD_Amount
                        req = req & ", PORD.Amount"
                    Case GDeclaration.ERefInfoCode.ERI_PORD_ExternalRef
                        req = req & ", PORD.ExternalRef"
                    Case GDeclaration.ERefInfoCode.ERI_PORD_Code
                        req = req & ", PORD.Code"
                    Case GDeclaration.ERefInfoCode.ERI_PORD_Comment
                        req = req & ", PORD.Comment"
                    Case GDeclaration.ERefInfoCode.ERI_Client_Code
                        req = req & ", PORD.Client_Code"
                    ' Expressions listed here with an empty body are accepted, but they add
                    ' nothing to the SELECT at this point.
                    Case GDeclaration.ERefInfoCode.ERI_VersionG7
                    Case GDeclaration.ERefInfoCode.ERI_RunningTableExp_LineNum, GDeclaration.ERefInfoCode.ERI_RunningExport_LineNum, GDeclaration.ERefInfoCode.ERI_RunningBatch_LineNum
                        ' The constant 1 only reserves a column at this position; the real line
                        ' number replaces it later.
                        req = req & ", 1" ' A affecter dans le traitement FormatColumn
                    Case GDeclaration.ERefInfoCode.ERIFixedDate, GDeclaration.ERefInfoCode.ERIFixedNumber, GDeclaration.ERefInfoCode.ERIFixedText, GDeclaration.ERefInfoCode.ERISeparator
                    Case GDeclaration.ERefInfoCode.ERIStartRunDate
                    Case GDeclaration.ERefInfoCode.ERINumCounter
                    Case GDeclaration.ERefInfoCode.ERI_Season_Code, GDeclaration.ERefInfoCode.ERI_Season_Label, GDeclaration.ERefInfoCode.ERI_Season_StartDate, GDeclaration.ERefInfoCode.ERI_Season_EndDate
                    Case GDeclaration.ERefInfoCode.ERI_RunningBatch_Code, GDeclaration.ERefInfoCode.ERI_RunningBatch_Label, GDeclaration.ERefInfoCode.ERI_RunningBatch_UserCode, GDeclaration.ERefInfoCode.ERI_RunningExport_Code, GDeclaration.ERefInfoCode.ERI_RunningExport_Label, GDeclaration.ERefInfoCode.ERI_RunningTableExp_Code, GDeclaration.ERefInfoCode.ERI_RunningTableExp_Label
                    Case GDeclaration.ERefInfoCode.ERI_RunningExportNumOrder, GDeclaration.ERefInfoCode.ERI_RunningTableExpNumOrder
                    ' Any reference info not listed above is rejected. The error message names the
                    ' offending field, and returning False stops the build with req incomplete.
                    Case Else
                        GGlobal.GGEXPI.Error.InitWithString(GGlobal.MMsg.GetGlobalErrMessage(GDeclaration.ERunGlobalErrMsg.ERGEMFieldNotValid, True), GBasic.GDeclaration.EErrorLevel.ERPErrorR1, "GWTStandard", SourceName, GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDRefInfo, .RefInfo_Code), "", 0, "")
                        Return False
                End Select
                ' Only database-backed expressions get the ColN alias, where N is the expression's
                ' index in ColExpList.
                If GGlobal.MRefInfo.IsDBRefInfo(.RefInfo_Code) Then req = req & " as Col" & I
            End With
        Next I
        ' The source table depends on WorkTable, but it is always aliased PORD, so the column and
        ' condition text is the same for every work table.
        req = req & " FROM " & UpgradeSupport.GGCLientGGCGlobal_definst.GGC.GetPaymentTableName(WorkTable) & " as PORD"

        ' The company comes from Line, not from the global company that BuildCCs uses.
        req = req & " WHERE PORD.CompanyCode" & Line.CompanyCode.VBtoSQLEgal()
        ' Both bounds are inclusive. Any WorkingDate other than insert date or encash date adds no
        ' date condition, so the query then covers all dates.
        Select Case WorkingDate
            Case GDeclaration.EWorkingDate.EWDInsertDate
                ' The dates are rendered with the client global's BaseType so the date literal
                ' matches that database.
                req = req & " AND PORD.InsertDate>=" & StartDate.DateTimeVBtoSQL(UpgradeSupport.GGCLientGGCGlobal_definst.GGC.BaseType)
                req = req & " AND PORD.InsertDate<=" & EndDate.DateTimeVBtoSQL(UpgradeSupport.GGCLientGGCGlobal_definst.GGC.BaseType)
            Case GDeclaration.EWorkingDate.EWDEncashDate
                req = req & " AND PORD.EncashDate>=" & StartDate.DateTimeVBtoSQL(UpgradeSupport.GGCLientGGCGlobal_definst.GGC.BaseType)
                req = req & " AND PORD.EncashDate<=" & EndDate.DateTimeVBtoSQL(UpgradeSupport.GGCLientGGCGlobal_definst.GGC.BaseType)
        End Select
        ' These limit fragments follow the WHERE conditions directly, so each one supplies its own
        ' connector.
        req = req & Limit.MakeQueryLimit(GDeclaration.ERefCriteria.ERCPaymentType, "PORD.PaymentTypeCode")
        req = req & Limit.MakeQueryLimitWithNull(GDeclaration.ERefCriteria.ERCContractCustomerCode, "PORD.ContractCustomer_Code")

        Return True
    End Function

    ''' <summary>
    ''' Builds in req a SELECT over BadgeHisto. It adds the Client, Member and Family tables as
    ''' comma joins only when a selected column, the working date or a criterion refers to them.
    ''' Returns True on success, or sets the global error and returns False at the first unsupported
    ''' expression.
    ''' </summary>
    Private Function MakeQueryBadgeHisto(ByRef Line As GLine, _
                                         ByRef Limit As GLimit, _
                                         ByRef WorkingDate As GDeclaration.EWorkingDate, ByRef req As String) As Boolean
        Const SourceName As String = "MakeQueryBadgeHisto"
        Dim I As Short
        Dim CNeeded As Boolean
        CNeeded = False
        ' A family code criterion filters on M.Family_Code, so that criterion alone already
        ' requires the Member table.
        Dim NeedMember As Boolean = Limit.UseCriteria(GDeclaration.ERefCriteria.ERCFamilyCode)
        Dim NeedFamilly As Boolean = False
        ' Filtering by update date uses C.UpdateDate, which can only be referenced once Client is
        ' joined.
        If WorkingDate = GDeclaration.EWorkingDate.EWDUpdateDate Then
            CNeeded = True
        End If

        ' Client type and client external reference criteria filter on C.ClientType and
        ' C.CExternalRef, so they also force the Client join. The other criteria applied below use
        ' BH or M columns.
        For I = 1 To Limit.CriteriaList.Count
            With Limit.CriteriaList(I)
                Select Case .Criteria
                    Case GDeclaration.ERefCriteria.ERCClientType, GDeclaration.ERefCriteria.ERCClientExternalRef
                        CNeeded = True
                End Select
            End With
        Next I

        req = "SELECT BH.CompanyCode"
        For I = 1 To Line.ColExpList.Count
            With Line.ColExpList(I)
                Select Case .RefInfo_Code
                    Case GDeclaration.ERefInfoCode.ERI_BH_CardSystemCode
                        req = req & ", BH.CardSystemCode"
                    Case GDeclaration.ERefInfoCode.ERI_BH_ContractType
                        req = req & ", BH.CardType"
                    Case GDeclaration.ERefInfoCode.ERI_BH_ContractCode
                        req = req & ", BH.ContractCode"
                    ' Client fields other than the code come from C and set CNeeded. The client
                    ' code itself is read from BH.Client_Code, which needs no join.
                    Case GDeclaration.ERefInfoCode.ERI_Client_Type
                        req = req & ", C.ClientType"
                        CNeeded = True
                    Case GDeclaration.ERefInfoCode.ERI_Client_Ref
                        req = req & ", C.CExternalRef"
                        CNeeded = True
                    Case GDeclaration.ERefInfoCode.ERI_Client_Name
                        req = req & ", C.Name"
                        CNeeded = True
                    Case GDeclaration.ERefInfoCode.ERI_Client_Surname
                        req = req & ", C.Surname"
                        CNeeded = True
                    Case GDeclaration.ERefInfoCode.ERI_Client_Sex
                        req = req & ", C.Sex"
                        CNeeded = True
                    Case GDeclaration.ERefInfoCode.ERI_Client_BirthDate
                        req = req & ", C.BirthDate"
                        CNeeded = True
                    Case GDeclaration.ERefInfoCode.ERI_Client_Address1
                        req = req & ", C.Address1"
                        CNeeded = True
                    Case GDeclaration.ERefInfoCode.ERI_Client_Address2
                        req = req & ", C.Address2"
                        CNeeded = True
                    Case GDeclaration.ERefInfoCode.ERI_Client_Address3
                        req = req & ", C.Address3"
                        CNeeded = True
                    Case GDeclaration.ERefInfoCode.ERI_Client_PostCode
                        req = req & ", C.PostCode"
                        CNeeded = True
                    Case GDeclaration.ERefInfoCode.ERI_Client_Town
                        req = req & ", C.Town"
                        CNeeded = True
                    Case GDeclaration.ERefInfoCode.ERI_Client_TelephonNumber
                        req = req & ", C.TelephonNumber"
                        CNeeded = True
                    Case GDeclaration.ERefInfoCode.ERI_Client_FaxNumber
                        req = req & ", C.FaxNumber"
                        CNeeded = True
                    Case GDeclaration.ERefInfoCode.ERI_Client_Mail
                        req = req & ", C.Mail"
                        CNeeded = True
                    Case GDeclaration.ERefInfoCode.ERI_Client_Comment
                        req = req & ", C.Comment"
                        CNeeded = True
                    Case GDeclaration.ERefInfoCode.ERI_Client_InsertDate
                        req = req & ", C.InsertDate"
                        CNeeded = True
                    Case GDeclaration.ERefInfoCode.ERI_Client_Code
                        req = req & ", BH.Client_Code"
                    Case GDeclaration.ERefInfoCode.ERI_BH_NumBadge
                        req = req & ", BH.NumBadge"
                    ' The Luhn key variant reads the same plain badge number and sets
                    ' NeedExpandLuhnKey, since the query itself returns only the number.
                    Case GDeclaration.ERefInfoCode.ERI_BH_NumBadge_LuhnKey
                        req = req & ", BH.NumBadge"
                        .NeedExpandLuhnKey = True
                    Case GDeclaration.ERefInfoCode.ERI_BH_DeliveryDate
                        req = req & ", BH.DeliveryDate"
                    Case GDeclaration.ERefInfoCode.ERI_BH_Valid
                        req = req & ", BH.Valid"
                    Case GDeclaration.ERefInfoCode.ERI_BH_CauseDate
                        req = req & ", BH.CauseDate"
                    Case GDeclaration.ERefInfoCode.ERI_BH_CauseListCode
                        req = req & ", BH.Cause_ListCode"
                    Case GDeclaration.ERefInfoCode.ERI_BH_EndValidityDate
                        req = req & ", BH.EndValidityDate"
                    Case GDeclaration.ERefInfoCode.ERI_Client_Address4
                        req = req & ", C.Address4"
                        CNeeded = True
                    Case GDeclaration.ERefInfoCode.ERI_Client_Country
                        req = req & ", C.Country_ListCode"
                        CNeeded = True
                    Case GDeclaration.ERefInfoCode.ERI_Client_Mobile
                        req = req & ", C.MobilNumber"
                        CNeeded = True
                    Case GDeclaration.ERefInfoCode.ERI_Client_Mailing
                        req = req & ", C.Mailing"
                        CNeeded = True
                    Case GDeclaration.ERefInfoCode.ERI_Client_CommercialMailing
                        req = req & ", C.CommercialMailing"
                        CNeeded = True
                    Case GDeclaration.ERefInfoCode.ERI_Client_ThirdPartMailing
                        req = req & ", C.ThirdPartMailing"
                        CNeeded = True
                    ' Family columns need both Member and Family, because Family is reached
                    ' through M.Family_Code. The family chef flag is read from Member, so it needs
                    ' Member only.
                    Case GDeclaration.ERefInfoCode.ERI_Client_Family_Ref
                        req = req & ", F.FExternalRef"
                        CNeeded = True
                        NeedMember = True
                        NeedFamilly = True
                    Case GDeclaration.ERefInfoCode.ERI_Client_Family_Code
                        req = req & ", F.Code"
                        CNeeded = True
                        NeedMember = True
                        NeedFamilly = True
                    Case GDeclaration.ERefInfoCode.ERI_Client_Family_Chef
                        req = req & ", M.FamilyChef"
                        CNeeded = True
                        NeedMember = True
                    Case GDeclaration.ERefInfoCode.ERI_VersionG7
                    ' The constant 1 only reserves the column position for a line number that is
                    ' assigned later.
                    Case GDeclaration.ERefInfoCode.ERI_RunningTableExp_LineNum, GDeclaration.ERefInfoCode.ERI_RunningExport_LineNum, GDeclaration.ERefInfoCode.ERI_RunningBatch_LineNum
                        req = req & ", 1" ' A affecter dans le traitement FormatColumn
                    Case GDeclaration.ERefInfoCode.ERIFixedDate, GDeclaration.ERefInfoCode.ERIFixedNumber, GDeclaration.ERefInfoCode.ERIFixedText, GDeclaration.ERefInfoCode.ERISeparator
                    Case GDeclaration.ERefInfoCode.ERI_Season_Code, GDeclaration.ERefInfoCode.ERI_Season_Label, GDeclaration.ERefInfoCode.ERI_Season_StartDate, GDeclaration.ERefInfoCode.ERI_Season_EndDate
                    Case GDeclaration.ERefInfoCode.ERI_RunningBatch_Code, GDeclaration.ERefInfoCode.ERI_RunningBatch_Label, GDeclaration.ERefInfoCode.ERI_RunningBatch_UserCode, GDeclaration.ERefInfoCode.ERI_RunningExport_Code, GDeclaration.ERefInfoCode.ERI_RunningExport_Label, GDeclaration.ERefInfoCode.ERI_RunningTableExp_Code, GDeclaration.ERefInfoCode.ERI_RunningTableExp_Label
                    Case GDeclaration.ERefInfoCode.ERI_RunningExportNumOrder, GDeclaration.ERefInfoCode.ERI_RunningTableExpNumOrder
                    ' Any reference info not listed above is rejected with the same error as the
                    ' payment order builder, and req is left incomplete.
                    Case Else
                        GGlobal.GGEXPI.Error.InitWithString(GGlobal.MMsg.GetGlobalErrMessage(GDeclaration.ERunGlobalErrMsg.ERGEMFieldNotValid, True), GBasic.GDeclaration.EErrorLevel.ERPErrorR1, "GWTStandard", SourceName, GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDRefInfo, .RefInfo_Code), "", 0, "")
                        Return False
                End Select
                If GGlobal.MRefInfo.IsDBRefInfo(.RefInfo_Code) Then req = req & " as Col" & I
            End With
        Next I
        ' Tables are listed comma separated and linked through conditions in the WHERE clause.
        ' Each table added here must get its matching conditions below, or every badge history row
        ' would pair with every row of that table.
        req = req & " FROM BadgeHisto as BH"

        If CNeeded Then req = req & ", Client as C"
        If NeedMember Then req = req & ", Member as M"
        If NeedFamilly Then req = req & ", Family as F"

        ' The company filter always comes first, so every later condition, including the limit
        ' fragments, starts with its own AND.
        req = req & " WHERE BH.CompanyCode" & Line.CompanyCode.VBtoSQLEgal()

        ' Client and Member are each matched on the company and the client code of the badge
        ' history row.
        If CNeeded Then
            req = req & " AND C.CompanyCode=BH.CompanyCode"
            req = req & " AND C.Code=BH.Client_Code"
        End If
        If NeedMember Then
            req = req & " AND M.CompanyCode=BH.CompanyCode"
            req = req & " AND M.Client_Code=BH.Client_Code"
        End If
        ' Family is matched through the member's family code. This is valid only because
        ' NeedFamilly is set solely in the cases that also set NeedMember.
        If NeedFamilly Then
            req = req & " AND F.CompanyCode=BH.CompanyCode"
            req = req & " AND F.Code=M.Family_Code"
        End If

        ' Insert date here means the badge history creation date, while update date filters on the
        ' client's update date. Any other value adds no date condition. Both bounds are inclusive.
        Select Case WorkingDate
            Case GDeclaration.EWorkingDate.EWDInsertDate
                req = req & " AND BH.CreationDate>=" & StartDate.DateTimeVBtoSQL(UpgradeSupport.GGCLientGGCGlobal_definst.GGC.BaseType)
                req = req & " AND BH.CreationDate<=" & EndDate.DateTimeVBtoSQL(UpgradeSupport.GGCLientGGCGlobal_definst.GGC.BaseType)
            Case GDeclaration.EWorkingDate.EWDUpdateDate
                req = req & " AND C.UpdateDate>=" & StartDate.DateTimeVBtoSQL(UpgradeSupport.GGCLientGGCGlobal_definst.GGC.BaseType)
                req = req & " AND C.UpdateDate<=" & EndDate.DateTimeVBtoSQL(UpgradeSupport.GGCLientGGCGlobal_definst.GGC.BaseType)
        End Select

        ' The numeric and boolean variants take BaseType so their literals are written for the
        ' client database type.
        req = req & Limit.MakeQueryLimitNumeric(GDeclaration.ERefCriteria.ERCClientCardType, "BH.CardType", UpgradeSupport.GGCLientGGCGlobal_definst.GGC.BaseType)
        req = req & Limit.MakeQueryLimitBoolean(GDeclaration.ERefCriteria.ERCBadgeHistoValid, "BH.Valid", UpgradeSupport.GGCLientGGCGlobal_definst.GGC.BaseType)
        ' These two limits reference C columns, and the criteria loop above has already forced the
        ' Client join whenever these criteria are present.
        req = req & Limit.MakeQueryLimitWithNull(GDeclaration.ERefCriteria.ERCClientType, "C.ClientType")
        req = req & Limit.MakeQueryLimitWithNull(GDeclaration.ERefCriteria.ERCClientExternalRef, "C.CExternalRef")
        req = req & Limit.MakeQueryLimit(GDeclaration.ERefCriteria.ERCClientCard, "BH.NumBadge")
        ' This family limit relies on Member being joined, which NeedMember guarantees whenever
        ' the family code criterion is used.
        req = req & Limit.MakeQueryLimit(GDeclaration.ERefCriteria.ERCFamilyCode, "M.Family_Code")
        Return True
    End Function

#End Region

End Class
