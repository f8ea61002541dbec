' Builds the SQL text that reads MileHisto rows for one export line, returning it through req. A
' first pass over the limit's criteria and a second pass over the line's column expressions set
' flags that decide which extra tables (Client, Member, Family and two aliases of BadgeHisto) go
' into the FROM list. The same flags then add the matching join conditions to the WHERE clause,
' followed by the company filter, an optional operation-date range and the limit filters. The
' function returns False after recording an error when a column code is not handled, and True
' otherwise.
Imports GGCLient.GGC.ClientCardObject
Imports GFreeTime.GFree.Manage
Imports GSale.GSale1.Manage
Imports GSDCONTROL.GSDC.SheetObject
Imports GBasic.GBasic.Globals
Imports GDeclaration.GDeclaration
Imports GBasic.GBasic.SQLDBUnit
Imports GSDCONTROL.GSDC.GSDControl

Imports VB = Microsoft.VisualBasic

Partial Class GWTStandard

    '------------------------------------------------------------------------
    Private Function MakeQueryMileHisto(ByRef Line As BririRix.GLine, ByRef Limit As GLimit, ByRef WorkingDate As EWorkingDate, ByRef req As String) As Boolean
        Dim CritNum As Short
        Dim ClientNeeded As Boolean
        Dim idx As Short
        Dim LineColExp As BririRix.GColExp
        With Limit
            Dim HasMember As Boolean
            ' Member is needed from the start when a family-code criterion is used, because the
            ' last filter refers to M.Family_Code.
            HasMember = .UseCriteria(ERefCriteria.ERCFamilyCode)
            Dim HasFamily As Boolean
            Dim HasBadgeHisto As Boolean
            Dim HasBadgeHisto2 As Boolean
            Dim DateFormat As String
            ClientNeeded = False
            HasFamily = False
            HasBadgeHisto = False
            HasBadgeHisto2 = False
            DateFormat = GBasic.GBDate.StringFormatOfDate()
            ' CriteriaList is walked from 1 to Count. Client-type and client-external-ref criteria
            ' need the Client alias C, because their filters at the end are written against C
            ' columns.
            For CritNum = 1 To Limit.CriteriaList.Count
                Select Case Limit.CriteriaList(CritNum).Criteria
                    Case ERefCriteria.ERCClientCardType, ERefCriteria.ERCLoyaltyContract
                        HasBadgeHisto = True
                    Case ERefCriteria.ERCClientType, ERefCriteria.ERCClientExternalRef
                        ClientNeeded = True
                End Select
            Next

            ' MH.CompanyCode is always the first selected column, so the line's columns start at
            ' the second position of each result row.
            req = "SELECT MH.CompanyCode"
            For idx = 1 To Line.ColExpList.Count
                LineColExp = Line.ColExpList.Item(idx)
                Select Case LineColExp.RefInfo_Code
                    Case ERefInfoCode.ERI_Client_Address4
                        req = req & ", C.Address4"
                        ClientNeeded = True
                    Case ERefInfoCode.ERI_BH_ContractType
                        req = req & ", BH.CardType"
                        HasBadgeHisto = True
                    Case ERefInfoCode.ERI_BH_ContractCode
                        req = req & ", BH.ContractCode"
                        HasBadgeHisto = True
                    ' Fixed values and separators match here only so that they skip the error
                    ' branch; nothing is appended to the select list for them.
                    Case ERefInfoCode.ERIFixedDate, ERefInfoCode.ERIFixedNumber, ERefInfoCode.ERIFixedText, ERefInfoCode.ERISeparator

                    Case ERefInfoCode.ERI_Client_Code
                        req = req & ", C.Code"
                        ClientNeeded = True
                    Case ERefInfoCode.ERI_Client_Type
                        req = req & ", C.ClientType"
                        ClientNeeded = True
                    Case ERefInfoCode.ERI_Client_Country
                        req = req & ", C.Country_ListCode"
                        ClientNeeded = True
                    Case ERefInfoCode.ERI_Client_Mobile
                        req = req & ", C.MobilNumber"
                        ClientNeeded = True
                    Case ERefInfoCode.ERI_Client_Mailing
                        req = req & ", C.Mailing"
                        ClientNeeded = True
                    Case ERefInfoCode.ERI_Client_CommercialMailing
                        req = req & ", C.CommercialMailing"
                        ClientNeeded = True
                    Case ERefInfoCode.ERI_Client_ThirdPartMailing
                        req = req & ", C.ThirdPartMailing"
                        ClientNeeded = True

                    ' Family columns need Member as well as Family, because F is joined through
                    ' M.Family_Code.
                    Case ERefInfoCode.ERI_Client_Family_Ref
                        req = req & ", F.FExternalRef"
                        ClientNeeded = True
                        HasMember = True
                        HasFamily = True
                    Case ERefInfoCode.ERI_Client_Family_Code
                        req = req & ", F.Code"
                        ClientNeeded = True
                        HasMember = True
                        HasFamily = True
                    ' The family chef flag is read from Member alone, so Family is not joined for
                    ' it.
                    Case ERefInfoCode.ERI_Client_Family_Chef
                        req = req & ", M.FamilyChef"
                        ClientNeeded = True
                        HasMember = True

                    Case ERefInfoCode.ERI_Client_Ref
                        req = req & ", C.CExternalRef"
                        ClientNeeded = True
                    Case ERefInfoCode.ERI_Client_Name
                        req = req & ", C.Name"
                        ClientNeeded = True
                    Case ERefInfoCode.ERI_Client_Surname
                        req = req & ", C.Surname"
                        ClientNeeded = True
                    Case ERefInfoCode.ERI_Client_Sex
                        req = req & ", C.Sex"
                        ClientNeeded = True
                    Case ERefInfoCode.ERI_Client_BirthDate
                        req = req & ", C.BirthDate"
                        ClientNeeded = True
                    Case ERefInfoCode.ERI_Client_Address1
                        req = req & ", C.Address1"
                        ClientNeeded = True
                    Case ERefInfoCode.ERI_Client_Address2
                        req = req & ", C.Address2"
                        ClientNeeded = True
                    Case ERefInfoCode.ERI_Client_Address3
                        req = req & ", C.Address3"
                        ClientNeeded = True
                    Case ERefInfoCode.ERI_Client_PostCode
                        req = req & ", C.PostCode"
                        ClientNeeded = True
                    Case ERefInfoCode.ERI_Client_Town
                        req = req & ", C.Town"
                        ClientNeeded = True
                    Case ERefInfoCode.ERI_Client_TelephonNumber
                        req = req & ", C.TelephonNumber"
                        ClientNeeded = True
                    Case ERefInfoCode.ERI_Client_FaxNumber
                        req = req & ", C.FaxNumber"
                        ClientNeeded = True
                    Case ERefInfoCode.ERI_Client_Mail
                        req = req & ", C.Mail"
                        ClientNeeded = True
                    Case ERefInfoCode.ERI_Client_Comment
                        req = req & ", C.Comment"
                        ClientNeeded = True
                    Case ERefInfoCode.ERI_Client_InsertDate
                        req = req & ", C.InsertDate"
                        ClientNeeded = True

                    Case ERefInfoCode.ERI_BH_NumBadge
                        req = req & ", BH.Numbadge"
                        HasBadgeHisto = True
                    Case ERefInfoCode.ERIOperationDate
                        req = req & ", MH.OperationDate"
                    Case ERefInfoCode.ERIOperationDateDay
                        ' The operation date is formatted in SQL with the application's date
                        ' string format, through the converter for the database base type.
                        req = req & ", " & GBasic.GBGlobal.GB.SQLConverter.GFormatDate(GGCLient.GGCGlobal.GGC.BaseType, "MH.OperationDate", DateFormat)
                    Case ERefInfoCode.ERI_MH_Quantity
                        req = req & ", MH.Quantity"
                    ' BH2 is a second BadgeHisto row whose miles owner is the client of BH. BH
                    ' must therefore be joined too, since BH2's join condition uses it.
                    Case ERefInfoCode.ERI_MH_LinkedCard
                        req = req & ", BH2.Numbadge"
                        HasBadgeHisto = True
                        HasBadgeHisto2 = True
                    ' Running line numbers select the constant 1 as a placeholder column.
                    Case ERefInfoCode.ERI_RunningExport_LineNum, ERefInfoCode.ERI_RunningTableExp_LineNum, ERefInfoCode.ERI_RunningBatch_LineNum
                        req = req & ", 1"
                    ' These codes, and the version and season codes below, append nothing and
                    ' exist only so that they skip the error branch.
                    Case ERefInfoCode.ERI_RunningExport_Code, ERefInfoCode.ERI_RunningExport_Label, _
                        ERefInfoCode.ERI_RunningTableExp_Code, ERefInfoCode.ERI_RunningTableExp_Label, _
                        ERefInfoCode.ERI_RunningBatch_Code, ERefInfoCode.ERI_RunningBatch_Label, _
                        ERefInfoCode.ERI_RunningBatch_UserCode
                    Case ERefInfoCode.ERI_RunningExportNumOrder, ERefInfoCode.ERI_RunningTableExpNumOrder

                    Case ERefInfoCode.ERI_VersionG7
                    Case ERefInfoCode.ERI_Season_Code, ERefInfoCode.ERI_Season_Label, ERefInfoCode.ERI_Season_StartDate, ERefInfoCode.ERI_Season_EndDate
                    ' Any other code records a field-not-valid error naming the code and returns
                    ' False. req is left partly built, so callers must check the result before
                    ' using it.
                    Case Else
                        GGlobal.GGEXPI.Error.InitWithString(GGlobal.MMsg.GetGlobalErrMessage(ERunGlobalErrMsg.ERGEMFieldNotValid, True), GBasic.GDeclaration.EErrorLevel.ELError, "GWTStandard", "MakeQueryMileHisto", GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDRefInfo, LineColExp.RefInfo_Code))
                        MakeQueryMileHisto = False
                        Exit Function
                End Select

                ' Only codes that IsDBRefInfo accepts get an alias. For example, C.Name at idx 3
                ' becomes ", C.Name as Col3", while a separator gets no alias.
                If GGlobal.MRefInfo.IsDBRefInfo(LineColExp.RefInfo_Code) Then
                    req = req & " as Col" & idx
                End If
            Next

            ' The tables are listed with commas and joined through WHERE conditions. These act as
            ' inner joins, so a MileHisto row is dropped when any joined table has no matching
            ' row.
            req = req & " FROM MileHisto as MH"

            If ClientNeeded Then
                req = req & ", Client as C"
            End If
            If HasMember Then
                req = req & ", Member as M"
            End If
            If HasFamily Then
                req = req & ", Family as F"
            End If
            If HasBadgeHisto Then
                req = req & ", BadgeHisto as BH"
            End If
            If HasBadgeHisto2 Then
                req = req & ", BadgeHisto as BH2"
            End If

            ' The company filter is the first WHERE condition, which lets every later condition
            ' start with " AND".
            req = req & " WHERE MH.CompanyCode" & Line.CompanyCode.VBtoSQLEgal

            ' Client rows are matched on both company and client code.
            If ClientNeeded Then
                req = req & " AND C.CompanyCode=MH.CompanyCode"
                req = req & " AND C.Code=MH.ClientCode"
            End If
            If HasMember Then
                req = req & " AND M.CompanyCode=MH.CompanyCode"
                req = req & " AND M.Client_Code=MH.ClientCode"
            End If
            ' Family is reached only through Member, so HasFamily is always set together with
            ' HasMember.
            If HasFamily Then
                req = req & " AND F.CompanyCode=MH.CompanyCode"
                req = req & " AND F.Code=M.Family_Code"
            End If
            ' BH is joined on the client only. A client with several BadgeHisto rows therefore
            ' yields one result row per badge row for each MileHisto row.
            If HasBadgeHisto Then
                req = req & " AND BH.CompanyCode=MH.CompanyCode"
                req = req & " AND BH.Client_Code=MH.ClientCode"
            End If
            ' BH2 rows are those whose miles-owner company and code equal BH's company and client.
            If HasBadgeHisto2 Then
                req = req & " AND BH2.MilesOwner_CompanyCode=BH.CompanyCode"
                req = req & " AND BH2.MilesOwner_Code=BH.Client_Code"
            End If

            ' Only EWDOperationDate adds a date range. The range uses the class's StartDate and
            ' EndDate and includes both bounds, and any other WorkingDate value leaves the query
            ' without a date filter.
            Select Case WorkingDate
                Case EWorkingDate.EWDOperationDate
                    req = req & " AND MH.OperationDate>=" & StartDate.DateTimeVBtoSQL(GGCLient.GGCGlobal.GGC.BaseType)
                    req = req & " AND MH.OperationDate<=" & EndDate.DateTimeVBtoSQL(GGCLient.GGCGlobal.GGC.BaseType)
            End Select

            ' These filters are written against C columns. The criteria pass at the top has
            ' already set ClientNeeded when these criteria are present, so C is in the FROM list.
            req = req & Limit.MakeQueryLimitWithNull(ERefCriteria.ERCClientType, "C.ClientType")
            req = req & Limit.MakeQueryLimitWithNull(ERefCriteria.ERCClientExternalRef, "C.CExternalRef")

            ' The family-code filter is written against M, which is joined because HasMember was
            ' set from UseCriteria at the start.
            req = req & Limit.MakeQueryLimit(ERefCriteria.ERCFamilyCode, "M.Family_Code")

        End With
        ' This point is reached only when every column code was handled.
        MakeQueryMileHisto = True
    End Function 'Make query MileHisto

End Class
