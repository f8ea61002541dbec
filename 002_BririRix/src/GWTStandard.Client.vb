' Builds the SQL text that reads client rows for one export line, writes it into the ByRef req
' argument, and returns True only when every column code of the line is recognised. Each column
' expression of Line adds a selected field, mostly from Client (alias C). Some column codes set
' flags that later add Member (M) and Family (F) to the FROM list, with their join conditions. The
' WHERE clause then limits rows by the line's company code, by the class's StartDate and EndDate
' on the date chosen by WorkingDate, and by the criteria held in Limit. An unknown column code
' records a critical error and leaves the function returning False, with req only partly built.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic

Partial Class GWTStandard
	Implements BririRix.GWTInterface
	
    ''' <summary>
    ''' req is rebuilt from its start. ColExp items of Line may be changed here through
    ''' NeedExpandCC, so callers see that flag after the call.
    ''' </summary>
    Private Function MakeQueryClient(ByRef Line As GLine, ByRef Limit As GLimit, ByRef WorkingDate As GDeclaration.EWorkingDate, ByRef req As String) As Boolean
		Dim i As Short
        Dim ColExp As GColExp
        ' NeedMemberFamily adds the Member join, and NeedFamily adds the Family join on top of it.
        Dim NeedMemberFamily As Boolean
        Dim NeedFamily As Boolean
		
        NeedFamily = False
        ' Starts True when Limit filters on family code, because the condition added at the end
        ' refers to M.Family_Code, and M must then be in the FROM list.
        NeedMemberFamily = NeedFamily Or Limit.UseCriteria(GDeclaration.ERefCriteria.ERCFamilyCode)

        ' CompanyCode is always the first selected field and has no alias, so column i of the line
        ' is the field named Col i, at result position i+1.
        req = "SELECT C.CompanyCode"

        ' For example, take a line whose two columns are Client_Name and Family_Code, both
        ' reported as database fields. The loop yields "SELECT C.CompanyCode, C.Name as Col1,
        ' F.Code as Col2", and the family case later makes the FROM list end with ", Member as M,
        ' Family as F".
        For i = 1 To Line.ColExpList.Count
            ColExp = Line.ColExpList.Item(i)
            Select Case ColExp.RefInfo_Code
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

                ' Family fields are reached only through the Member row of the client, so both
                ' joins are needed.
                Case GDeclaration.ERefInfoCode.ERI_Client_Family_Ref
                    req = req & ", F.FExternalRef"
                    NeedMemberFamily = True
                    NeedFamily = True
                Case GDeclaration.ERefInfoCode.ERI_Client_Family_Code
                    req = req & ", F.Code"
                    NeedMemberFamily = True
                    NeedFamily = True
                ' The family chef flag is read from the Member row, so only the Member join is
                ' needed.
                Case GDeclaration.ERefInfoCode.ERI_Client_Family_Chef
                    req = req & ", M.FamilyChef"
                    NeedMemberFamily = True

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

                ' Every contract customer field selects only C.ContractCustomer_Code. Fields other
                ' than the code itself get NeedExpandCC set on their ColExp, and this flag stays
                ' on Line after the call.
                Case GDeclaration.ERefInfoCode.ERI_CC_TaxID, GDeclaration.ERefInfoCode.ERI_CC_Code, GDeclaration.ERefInfoCode.ERI_CC_Name, GDeclaration.ERefInfoCode.ERI_CC_Address1, GDeclaration.ERefInfoCode.ERI_CC_Address2, GDeclaration.ERefInfoCode.ERI_CC_Address3, GDeclaration.ERefInfoCode.ERI_CC_PostCode, GDeclaration.ERefInfoCode.ERI_CC_Country, GDeclaration.ERefInfoCode.ERI_CC_Town, GDeclaration.ERefInfoCode.ERI_CC_TelephonNumber, GDeclaration.ERefInfoCode.ERI_CC_FaxNumber, GDeclaration.ERefInfoCode.ERI_CC_Mail, GDeclaration.ERefInfoCode.ERI_CC_Comment, GDeclaration.ERefInfoCode.ERI_CC_Contract_Code, GDeclaration.ERefInfoCode.ERI_CC_Nationality, GDeclaration.ERefInfoCode.ERI_CC_DateOfPayment
                    req = req & ", C.ContractCustomer_Code"
                    If ColExp.RefInfo_Code <> GDeclaration.ERefInfoCode.ERI_CC_Code Then
                        ColExp.NeedExpandCC = True
                    End If

                ' Same handling as the contract customer codes in the previous case.
                Case GDeclaration.ERefInfoCode.ERI_CC_UpdateDate, GDeclaration.ERefInfoCode.ERI_CC_DefaultPayment, GDeclaration.ERefInfoCode.ERI_CC_DateOfPaymentType, GDeclaration.ERefInfoCode.ERI_CC_IBAN_Num, GDeclaration.ERefInfoCode.ERI_CC_IBAN_Label, GDeclaration.ERefInfoCode.ERI_CC_BAddress1, GDeclaration.ERefInfoCode.ERI_CC_BAddress2, GDeclaration.ERefInfoCode.ERI_CC_BAddress3, GDeclaration.ERefInfoCode.ERI_CC_BPostCode, GDeclaration.ERefInfoCode.ERI_CC_BTown, GDeclaration.ERefInfoCode.ERI_CC_BCountry, GDeclaration.ERefInfoCode.ERI_CC_ContactName, GDeclaration.ERefInfoCode.ERI_CC_ContactSurname, GDeclaration.ERefInfoCode.ERI_CC_InsertDate, GDeclaration.ERefInfoCode.ERI_CC_ExternRef, GDeclaration.ERefInfoCode.ERI_CC_ContactJob, GDeclaration.ERefInfoCode.ERI_CC_BContactName, GDeclaration.ERefInfoCode.ERI_CC_BTelephonNumber, GDeclaration.ERefInfoCode.ERI_CC_BFaxNumber, GDeclaration.ERefInfoCode.ERI_CC_BMail, GDeclaration.ERefInfoCode.ERI_CC_IBAN_BankName, GDeclaration.ERefInfoCode.ERI_CC_IBAN_BankBIC, GDeclaration.ERefInfoCode.ERI_CC_IBAN_BankAddress1, GDeclaration.ERefInfoCode.ERI_CC_IBAN_BankAddress2, GDeclaration.ERefInfoCode.ERI_CC_IBAN_BankPostCode, GDeclaration.ERefInfoCode.ERI_CC_IBAN_BankTown, GDeclaration.ERefInfoCode.ERI_CC_IBAN_BankCountry, GDeclaration.ERefInfoCode.ERI_CC_ActivityCode, GDeclaration.ERefInfoCode.ERI_CC_LegalStatus, GDeclaration.ERefInfoCode.ERI_CC_Contract_Type, GDeclaration.ERefInfoCode.ERI_CC_BillingPeriod
                    req = req & ", C.ContractCustomer_Code"
                    If ColExp.RefInfo_Code <> GDeclaration.ERefInfoCode.ERI_CC_Code Then
                        ColExp.NeedExpandCC = True
                    End If

                ' In a VB Select Case, an empty Case does nothing and does not fall into later
                ' cases. So run, G7, season, export and order codes add no field here.
                Case GDeclaration.ERefInfoCode.ERIStartRunDate, GDeclaration.ERefInfoCode.ERINumCounter

                    '--- NEW G7 ---'
                Case GDeclaration.ERefInfoCode.ERI_VersionG7
                Case GDeclaration.ERefInfoCode.ERI_Season_Code, GDeclaration.ERefInfoCode.ERI_Season_Label, GDeclaration.ERefInfoCode.ERI_Season_StartDate, GDeclaration.ERefInfoCode.ERI_Season_EndDate
                Case GDeclaration.ERefInfoCode.ERI_RunningExport_Code, GDeclaration.ERefInfoCode.ERI_RunningExport_Label, GDeclaration.ERefInfoCode.ERI_RunningBatch_Code, GDeclaration.ERefInfoCode.ERI_RunningBatch_Label, GDeclaration.ERefInfoCode.ERI_RunningTableExp_Code, GDeclaration.ERefInfoCode.ERI_RunningTableExp_Label, GDeclaration.ERefInfoCode.ERI_RunningBatch_UserCode
                Case GDeclaration.ERefInfoCode.ERI_RunningExportNumOrder, GDeclaration.ERefInfoCode.ERI_RunningTableExpNumOrder
                ' Only the three line-number codes select the constant 1.
                Case GDeclaration.ERefInfoCode.ERI_RunningTableExp_LineNum, GDeclaration.ERefInfoCode.ERI_RunningExport_LineNum, GDeclaration.ERefInfoCode.ERI_RunningBatch_LineNum
                    req = req & ", 1"

                ' Separators and fixed values also add no field.
                Case GDeclaration.ERefInfoCode.ERISeparator
                Case GDeclaration.ERefInfoCode.ERIFixedDate, GDeclaration.ERefInfoCode.ERIFixedText, GDeclaration.ERefInfoCode.ERIFixedNumber
                ' The error message includes the text found for the unknown code. The function
                ' result was never set, so Exit Function returns False.
                Case Else
                    GGlobal.GGEXPI.Error.InitWithString(GGlobal.MMsg.GetGlobalErrMessage(GDeclaration.ERunGlobalErrMsg.ERGEMFieldNotValid, True), GBasic.GDeclaration.EErrorLevel.ECriticalLevel, "GWTStandard", "MakeQueryClient", GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDRefInfo, ColExp.RefInfo_Code), "", 0, "")
                    Exit Function
            End Select

            ' The alias is added only when IsDBRefInfo accepts the code. Using i keeps each alias
            ' tied to the column's position in ColExpList, even when earlier columns added no
            ' field.
            If GGlobal.MRefInfo.IsDBRefInfo(ColExp.RefInfo_Code) Then
                req = req & " as Col" & i
            End If
        Next i

        ' Tables are listed with commas and joined through WHERE conditions below. Each table
        ' added here needs its matching conditions.
        req = req & " FROM Client as C"
        If NeedMemberFamily Then
            req = req & ", Member as M"
        End If

        If NeedFamily Then
            req = req & ", Family as F"
        End If

        ' The company filter always comes first, so every later condition can start with AND. Its
        ' comparison text comes from VBtoSQLEgal.
        req = req & " WHERE C.CompanyCode" & Line.CompanyCode.VBtoSQLEgal

        ' Member is matched to the client by company and client code.
        If NeedMemberFamily Then
            req = req & " AND M.CompanyCode=C.CompanyCode"
            req = req & " AND M.Client_Code=C.Code"
        End If

        ' Family is matched through the member's Family_Code. Every case that sets NeedFamily also
        ' sets NeedMemberFamily, so M is always present here.
        If NeedFamily Then
            req = req & " AND F.CompanyCode=C.CompanyCode"
            req = req & " AND F.Code=M.Family_Code"
        End If

        ' Both bounds are inclusive. StartDate and EndDate are class members, formatted for the
        ' database type given by BaseType. Any other WorkingDate adds no date condition.
        Select Case WorkingDate
            Case GDeclaration.EWorkingDate.EWDInsertDate
                req = req & " AND C.InsertDate>=" & StartDate.DateTimeVBtoSQL(UpgradeSupport.GGCLientGGCGlobal_definst.GGC.BaseType)
                req = req & " AND C.InsertDate<=" & EndDate.DateTimeVBtoSQL(UpgradeSupport.GGCLientGGCGlobal_definst.GGC.BaseType)
            Case GDeclaration.EWorkingDate.EWDUpdateDate
                req = req & " AND C.UpdateDate>=" & StartDate.DateTimeVBtoSQL(UpgradeSupport.GGCLientGGCGlobal_definst.GGC.BaseType)
                req = req & " AND C.UpdateDate<=" & EndDate.DateTimeVBtoSQL(UpgradeSupport.GGCLientGGCGlobal_definst.GGC.BaseType)
        End Select


        ' Limit appends its conditions for client type, external reference and family code. The
        ' family condition relies on the Member join arranged at the start.
        req = req & Limit.MakeQueryLimitWithNull(GDeclaration.ERefCriteria.ERCClientType, "C.ClientType")
        req = req & Limit.MakeQueryLimitWithNull(GDeclaration.ERefCriteria.ERCClientExternalRef, "C.CExternalRef")
        req = req & Limit.MakeQueryLimit(GDeclaration.ERefCriteria.ERCFamilyCode, "M.Family_Code")

        ' Reached only when every column code matched one of the cases above.
        MakeQueryClient = True

    End Function
End Class
