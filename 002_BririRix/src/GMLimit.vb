' Stores limits in the Limit table and turns a limit's criteria list into SQL filter text. The
' write methods share one pattern: when GCommit is True they open a transaction on GGlobal.MDB,
' run each later step only while the Boolean result stays True, and end the transaction with that
' result; with False they run inside the caller's transaction. Delete clears dependent criteria
' and table-expression links before the row itself. The MakeQuery builders read
' Limit.CriteriaList, which must be loaded first. Each returns either an empty string or text that
' begins with " AND ", ready to append to an existing WHERE clause.
Option Strict Off
Option Explicit On

Friend Class GMLimit
	
	'UPGRADE_NOTE: Enum ne peut pas avoir de valeurs d'instance, Enum a été mis à niveau vers membre statique EGMLimit. Cliquez ici pour en savoir plus : 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="DFCDE711-9694-47D7-9C50-45A99CD8E91E"'
	Private Enum EGMLimit
		''' <summary>
		''' As the only member this is 0; Find passes it as the error code when no single matching
		''' row exists.
		''' </summary>
		ELimitNotFound
	End Enum

	''' <summary>
	''' Builds one line per table expression that uses the limit. If there are none it returns True
	''' without asking. Otherwise it shows the delete-list dialog and returns True only when the
	''' user answers OK.
	''' </summary>
	Public Function IsDeleteValid(ByVal Limit As GLimit) As Boolean
		Dim TableExpList As Microsoft.VisualBasic.Collection
		Dim TableExp As GTableExp
		Dim Found As Boolean
		Dim DeleteList As GUI.GDeleteList
		
		TableExpList = New Microsoft.VisualBasic.Collection

		DeleteList = New GUI.GDeleteList

		TableExp = New GTableExp

		IsDeleteValid = True
		' The same TableExp instance is refilled on each hit, so its code and label are copied
		' into the text line straight away rather than stored as the object.
		Found = GGlobal.MTableExp.FindFirstTableExpUsingLimit(Limit, TableExp)
		Do While Found
			TableExpList.Add(GGlobal.MMessage.FindMessage(GDeclaration.EMessage.EObjectMsg, 2) & " " & TableExp.Code.Value & " " & TableExp.Label.Value)
			Found = GGlobal.MTableExp.FindNextTableExpUsingLimit(TableExp)
		Loop 
		
		If TableExpList.Count > 0 Then
			DeleteList.EnableDelete = True
			DeleteList.ObjectCode = Limit.Code.Value
			IsDeleteValid = (UpgradeSupport.GUIGUIGlobal_definst.GU.ShowDeleteList(DeleteList, TableExpList) = System.Windows.Forms.DialogResult.OK)
		End If
	End Function
	''' <summary>
	''' With GCommit False no transaction is opened, so the result is simply ExecuteQuery's. With
	''' True, a failed BeginTransaction skips the insert, and EndTransaction still receives False.
	''' </summary>
	Public Function AddNew(ByVal Limit As GLimit, ByVal GCommit As Boolean) As Boolean
		Dim Request As String
		
		AddNew = True
		
		If GCommit Then
			AddNew = GGlobal.MDB.BeginTransaction
		End If
		
		If AddNew Then
			' The closing parenthesis of the column list separates it from VALUES, so the missing
			' space still gives valid SQL.
			Request = "INSERT INTO Limit (CompanyCode,Code,Label,Comment)"
			Request = Request & "VALUES (" & Limit.CompanyCode.VBtoSQL
			Request = Request & "," & Limit.Code.VBtoSQL
			Request = Request & "," & Limit.Label.VBtoSQL
			Request = Request & "," & Limit.Comment.VBtoSQL
			Request = Request & ")"

			AddNew = GGlobal.MDB.ExecuteQuery(Request)
		End If
		
		If GCommit Then
			GGlobal.MDB.EndTransaction(AddNew)
		End If
	End Function
	
	''' <summary>
	''' Order matters: criteria rows go first, then table-expression links, then the Limit row.
	''' Removing the row first would leave LimitCriteria rows keyed to a code that no longer exists.
	''' The sub-steps pass False so they join this transaction, and the first failure skips every
	''' later step.
	''' </summary>
	Public Function Delete(ByVal Limit As GLimit, ByVal GCommit As Boolean) As Boolean
		Dim Request As String

		Delete = True

		If GCommit Then
			Delete = GGlobal.MDB.BeginTransaction
		End If
		
		If Delete Then
			Delete = GGlobal.MLimitCriteria.DeleteAllCriteriaFromLimit(Limit, False)
		End If
		
		If Delete Then
			Delete = GGlobal.MTableExp.UnlinkAllTableExpFromLimit(Limit, False)
		End If
		
		If Delete Then
			' VBtoSQLEgal supplies the comparison and value that follow each column name; Code and
			' CompanyCode together identify the row.
			Request = "DELETE FROM Limit WHERE Code" & Limit.Code.VBtoSQLEgal
			Request = Request & " AND CompanyCode" & Limit.CompanyCode.VBtoSQLEgal
			Delete = GGlobal.MDB.ExecuteQuery(Request)
		End If
		
		If GCommit Then
			GGlobal.MDB.EndTransaction(Delete)
		End If
	End Function
	
	''' <summary>
	''' Only Label and Comment are rewritten; the key columns Code and CompanyCode select the row
	''' and are never changed here.
	''' </summary>
	Public Function Update(ByVal Limit As GLimit, ByVal GCommit As Boolean) As Boolean
		Dim Request As String
		
		Update = True
		If GCommit Then
			Update = GGlobal.MDB.BeginTransaction
		End If
		
		If Update Then
			Request = "UPDATE Limit SET Label=" & Limit.Label.VBtoSQL
			Request = Request & ", Comment=" & Limit.Comment.VBtoSQL
			Request = Request & " WHERE Code" & Limit.Code.VBtoSQLEgal
			Request = Request & " AND CompanyCode" & Limit.CompanyCode.VBtoSQLEgal
			Update = GGlobal.MDB.ExecuteQuery(Request)
		End If
		
		If GCommit Then
			GGlobal.MDB.EndTransaction(Update)
		End If
	End Function
	
	''' <summary>
	''' Succeeds only when the query runs and returns exactly one row. Limit is filled in place, so
	''' the caller must pass an existing GLimit whose fields are already created.
	''' </summary>
	Public Function Find(ByVal CompanyCode As GBasic.GBString, ByVal Code As GBasic.GBString, ByRef Limit As GLimit) As Boolean
		
		Dim Result As GBasic.GMDBResultSet = Nothing
		Dim Request As String
		Dim nbr As Integer
		
		Request = "SELECT CompanyCode, Code, Label, Comment"
		
		Request = Request & " FROM Limit WHERE CompanyCode" & CompanyCode.VBtoSQLEgal
		Request = Request & " AND Code" & Code.VBtoSQLEgal
		
		Find = GGlobal.MDB.ExecuteQueryWithResult(Request, Result, nbr)
		
		' Example: the query succeeds but nbr is 0 or 2, so Find becomes False. Limit is left
		' untouched and a fatal-level error is recorded with the looked-up code.
		Find = Find And (nbr = 1)
		
		If Find Then
			
			InitWithResult(Result, Limit)
			
		Else
			
			GGlobal.GGEXPI.Error.Init(GGlobal.MMessage, GDeclaration.EGGEXPDomain.EGGEXPDGMLimit, EGMLimit.ELimitNotFound, GBasic.GDeclaration.EErrorLevel.EFatal, "GMLimit", "Find", Code.Value, "", 0, "")
			
		End If
		' Runs on both outcomes, so the result set is released whether or not the row was
		' accepted.
		If Not Result Is Nothing Then Result.Close()
	End Function
	
	''' <summary>
	''' Reads the current row by column name; each field converts its own raw column value through
	''' SQLToVB.
	''' </summary>
	Private Sub InitWithResult(ByVal result As GBasic.GMDBResultSet, ByRef Limit As GLimit)
		
		Limit.CompanyCode.SQLToVB(result.rdoColumns("CompanyCode").Value)
		Limit.Code.SQLToVB(result.rdoColumns("Code").Value)
		Limit.Label.SQLToVB(result.rdoColumns("Label").Value)
		Limit.Comment.SQLToVB(result.rdoColumns("Comment").Value)
	End Sub
	
	''' <summary>
	''' Writes a two-space-indented header with message 5, the code and the label. It then reloads
	''' the criteria and lets each criterion write its own line. If loading fails, only the header
	''' is written.
	''' </summary>
	Public Sub Describe(ByVal Limit As GLimit)
		Dim OK As Boolean

		With GGlobal.SummaryFile
			.WriteLine_Renamed("  " & GGlobal.MMessage.FindMessage(GDeclaration.EMessage.EObjectMsg, 5) & " " & Limit.Code.Value & " " & Limit.Label.Value)

			OK = Limit.GetAllCriteria
			
			If OK Then
				Dim I As Short
				For I = 1 To Limit.CriteriaList.Count
					Limit.CriteriaList.Item(I).Describe()
				Next I
			End If
		End With
	End Sub
	
	''' <summary>
	''' Linear scan that stops at the first criterion of the requested kind. CriteriaList is read
	''' with no Nothing check, so it must be loaded beforehand.
	''' </summary>
	Public Function UseCriteria(ByVal Limit As GLimit, ByVal Criteria As GDeclaration.ERefCriteria) As Boolean
		Dim I As Short

		UseCriteria = False

		For I = 1 To Limit.CriteriaList.Count
			If Limit.CriteriaList.Item(I).Criteria = Criteria Then
				UseCriteria = True
				Exit For
			End If
		Next I
	End Function
	
	''' <summary>
	''' Joins column, operator and value with no quoting, because the value was already formatted by
	''' MakeQuerySystem. Example: ECGreaterEgal, "Amount", "10" gives "Amount&gt;=10". A comparison
	''' not listed yields an empty string.
	''' </summary>
	Private Function CreateSQLLimitationNumeric(ByRef Comparison As GDeclaration.EComparison, ByRef Criteria As String, ByRef Value As String, Optional ByRef NumValue As Boolean = False) As String
		Dim Str As String = ""

		If Comparison = GDeclaration.EComparison.ECEgal Then
			Str = Criteria & "=" & Value
		Else
			Select Case Comparison
				Case GDeclaration.EComparison.ECDiff
					Str = Str & Criteria & "<>" & Value
				Case GDeclaration.EComparison.ECGreater
					Str = Str & Criteria & ">" & Value
				Case GDeclaration.EComparison.ECLower
					Str = Str & Criteria & "<" & Value
				Case GDeclaration.EComparison.ECGreaterEgal
					Str = Str & Criteria & ">=" & Value
				Case GDeclaration.EComparison.ECLowerEgal
					Str = Str & Criteria & "<=" & Value
			End Select
		End If
		CreateSQLLimitationNumeric = Str
	End Function

	''' <summary>
	''' The placeholders SYS_LIMIT1 and SYS_LIMIT2 become the batch start and end dates in the
	''' driver's date syntax. Text that parses as an invariant-culture decimal is kept unquoted
	''' after trimming; anything else becomes a string literal. Example: " 12.5" gives "12.5", while
	''' "12,5" fails the parse because thousands separators are not allowed and is quoted.
	''' </summary>
	Private Function MakeQuerySystem(ByRef Val_Renamed As String, ByRef BaseType As GBasic.GDeclaration.EDBDriverType) As String
		Dim Str As String

		Str = Val_Renamed
		If Str = "SYS_LIMIT" & CStr(1) Then
			MakeQuerySystem = GGlobal.MBatch.StartDate.DateTimeVBtoSQL(BaseType)
		ElseIf Str = "SYS_LIMIT" & CStr(2) Then
			MakeQuerySystem = GGlobal.MBatch.EndDate.DateTimeVBtoSQL(BaseType)
		Else
			Dim Number As Decimal
			If Decimal.TryParse(Str, System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, Number) Then
				MakeQuerySystem = Str.Trim()
			Else
				Dim Literal As GBasic.GBString = New GBasic.GBString
				Literal.Value = Str
				MakeQuerySystem = Literal.VBtoSQL
			End If
		End If
	End Function
	
	''' <summary>
	''' Equality entries are joined with OR inside one group opened by " AND ("; any other
	''' comparison closes an open group and is ANDed. Example with Field "Qty" and entries =5, =7,
	''' &gt;1 in that order: " AND (Qty=5 OR Qty=7)  AND Qty&gt;1".
	''' </summary>
	Public Function MakeQueryLimitNumeric(ByVal Limit As GLimit, ByVal Criteria As GDeclaration.ERefCriteria, ByVal Field As String, ByVal BaseType As GBasic.GDeclaration.EDBDriverType) As String
		Dim Str As String = ""
		Dim I As Short
		Dim Val_Renamed As GBasic.GBString
		Dim LimitOk As Boolean
		Dim NbrCriteria As Short
		Dim Found As Boolean
		
		Val_Renamed = New GBasic.GBString

		Dim RefCriteria As GRefCriteria = New GRefCriteria
		Found = RefCriteria.Find(Criteria)

		If Not Limit.CriteriaList Is Nothing Then
			For I = 1 To Limit.CriteriaList.Count
				If Limit.CriteriaList.Item(I).Criteria = Criteria Then
					NbrCriteria += 1
					' Every matching value passes through MakeQuerySystem, so date placeholders
					' and numbers arrive already in SQL form.
					Val_Renamed.Value = MakeQuerySystem(Limit.CriteriaList.Item(I).Val.Value, BaseType)
					If Limit.CriteriaList.Item(I).Comparison = GDeclaration.EComparison.ECEgal Then
						LimitOk = True
						' Only the first matching entry opens the parenthesis; later equalities
						' add " OR ".
						If NbrCriteria = 1 Then
							Str = Str & " AND ("
						Else
							Str = Str & " OR "
						End If
					Else
						If LimitOk Then
							LimitOk = False
							Str = Str & ") "
						End If
						Str = Str & " AND "
					End If
					Str = Str & CreateSQLLimitationNumeric(Limit.CriteriaList.Item(I).Comparison, Field, Val_Renamed.Value)
				End If
			Next I
			' Closes the group when the list ends while equalities are still being collected.
			If LimitOk Then
				LimitOk = False
				Str = Str & ") "
			End If
		End If
		MakeQueryLimitNumeric = Str
	End Function
	
	''' <summary>
	''' Uses the same grouping as MakeQueryLimitNumeric, but the text of each term comes from
	''' GB.CreateSQLLimitation, with True for equality and False for any other comparison.
	''' </summary>
	Public Function MakeQueryLimit(ByVal Limit As GLimit, ByVal Criteria As GDeclaration.ERefCriteria, ByVal Field As String) As String
		Dim Str As String = ""
		Dim I As Short
		Dim Val_Renamed As GBasic.GBString
		Dim LimitOk As Boolean
		Dim NbrCriteria As Short
		Dim Found As Boolean
		
		Val_Renamed = New GBasic.GBString

		Dim RefCriteria As GRefCriteria = New GRefCriteria
		' The reference definition is looked up so that its DataType can decide below whether
		' wildcard translation applies.
		Found = RefCriteria.Find(Criteria)

		If Not Limit.CriteriaList Is Nothing Then
			For I = 1 To Limit.CriteriaList.Count
				If Limit.CriteriaList.Item(I).Criteria = Criteria Then
					NbrCriteria = NbrCriteria + 1
					Val_Renamed.Value = Limit.CriteriaList.Item(I).Val.Value
					' Comma-separated lists and numeric criteria keep their raw value; only single
					' non-numeric values go through TranslateLikeCriteria.
					If InStr(Val_Renamed.Value, ",") = 0 And RefCriteria.DataType <> GDeclaration.EDataType.EDTNum Then
						Val_Renamed.Value = Val_Renamed.TranslateLikeCriteria(False)
					End If
					If Limit.CriteriaList.Item(I).Comparison = GDeclaration.EComparison.ECEgal Then
						LimitOk = True
						If NbrCriteria = 1 Then
							Str = Str & " AND ("
						Else
							Str = Str & " OR "
						End If
					Else
						If LimitOk Then
							LimitOk = False
							Str = Str & ") "
						End If
						Str = Str & " AND "
					End If
                    Str = Str & UpgradeSupport.GBasicGBGlobal_definst.GB.CreateSQLLimitation(Limit.CriteriaList.Item(I).Comparison = GDeclaration.EComparison.ECEgal, Field, Val_Renamed.Value, False)
                End If
			Next I
			If LimitOk Then
				LimitOk = False
				Str = Str & ") "
			End If

		End If
		MakeQueryLimit = Str
	End Function

	''' <summary>
	''' Like MakeQueryLimit, but with no data-type check. An equality value of NULL, matched after
	''' trimming and upper-casing, becomes "Field IS NULL". Example with Field "Site" and entries =
	''' "null" then = "A": " AND ( Site IS NULL  OR " followed by the limitation for A and " ) ".
	''' </summary>
	Public Function MakeQueryLimitWithNull(ByVal Limit As GLimit, ByVal Criteria As GDeclaration.ERefCriteria, ByVal Field As String) As String
		Dim I As Short
		Dim Val_Renamed As GBasic.GBString
		Dim LimitOk As Boolean
		Dim Str As String = ""
		Dim NbrCriteria As Short
		
		Val_Renamed = New GBasic.GBString

		If Not Limit.CriteriaList Is Nothing Then
			For I = 1 To Limit.CriteriaList.Count
				If Limit.CriteriaList.Item(I).Criteria = Criteria Then
					NbrCriteria = NbrCriteria + 1
					Val_Renamed.Value = Limit.CriteriaList.Item(I).Val.Value
					If InStr(Val_Renamed.Value, ",") = 0 Then
						Val_Renamed.Value = Val_Renamed.TranslateLikeCriteria(False)
					End If
					If Limit.CriteriaList.Item(I).Comparison = GDeclaration.EComparison.ECEgal Then
						LimitOk = True
						If NbrCriteria > 1 Then
							Str = Str & " OR "
						Else
							Str = Str & " AND ( "
						End If
						' Tests the original stored value, not the translated one, so wildcard
						' translation cannot hide the NULL keyword; the NULL case applies to
						' equality only.
						If Trim(UCase(Limit.CriteriaList.Item(I).Val.Value)) = "NULL" Then
							Str = Str & Field & " IS NULL "
						Else
                            Str = Str & UpgradeSupport.GBasicGBGlobal_definst.GB.CreateSQLLimitation(True, Field, Val_Renamed.Value, False)
                        End If
					Else
						If LimitOk Then
							LimitOk = False
							Str = Str & " )"
						End If
						Str = Str & " AND "
                        Str = Str & UpgradeSupport.GBasicGBGlobal_definst.GB.CreateSQLLimitation(False, Field, Val_Renamed.Value, False)
                    End If
				End If
			Next I
			If LimitOk Then
				Str = Str & " ) "
			End If
		End If
		MakeQueryLimitWithNull = Str
	End Function

	''' <summary>
	''' Each matching entry replaces Str, so only the last one counts. The flag is True only when
	''' the value converts to True and the comparison is equality; for example "&lt;&gt;" with True
	''' renders Field equal to False. The value must be text that CType can turn into a Boolean,
	''' such as True, False or a number.
	''' </summary>
	Public Function MakeQueryLimitBoolean(ByVal Limit As GLimit, ByVal Criteria As GDeclaration.ERefCriteria, ByVal Field As String, ByVal BaseType As GBasic.GDeclaration.EDBDriverType) As String
		Dim I As Short
		Dim Val_Renamed As GBasic.GBBoolean
		Dim Str As String = ""
		
		Val_Renamed = New GBasic.GBBoolean

		If Not Limit.CriteriaList Is Nothing Then
			For I = 1 To Limit.CriteriaList.Count
				If Limit.CriteriaList.Item(I).Criteria = Criteria Then
					Val_Renamed.Value = CType(Limit.CriteriaList.Item(I).Val.Value, Boolean) And Limit.CriteriaList.Item(I).Comparison = GDeclaration.EComparison.ECEgal
					Str = " AND " & Field & "=" & Val_Renamed.VBtoSQL(BaseType)
				End If
			Next I
		End If
		MakeQueryLimitBoolean = Str
	End Function
	
	''' <summary>
	''' Considers only ticket criteria and filters on the Code column. Only equality entries add
	''' terms, joined with OR. A comma list becomes "Code IN (...)". A single value keeps only the
	''' code part from GTicketCodeUsage before wildcard translation.
	''' </summary>
	Public Function MakeQueryTs(ByVal Limit As GLimit) As String
		Dim Str As String = ""
		Dim I As Short
		Dim LimitOk As Boolean
		Dim Val_Renamed As GBasic.GBString
		Dim NbrCriteria As Short
		
		Val_Renamed = New GBasic.GBString

		If Not Limit.CriteriaList Is Nothing Then
			For I = 1 To Limit.CriteriaList.Count
				If Limit.CriteriaList.Item(I).Criteria = GDeclaration.ERefCriteria.ERCTicket Then
					NbrCriteria = NbrCriteria + 1

					' The parenthesis opens on the first ticket criterion whatever its comparison.
					' When no equality term follows, LimitOk stays False and the function returns
					' an empty string instead of " AND ()".
					If NbrCriteria = 1 Then
						Str = Str & " AND ("
					End If
					If Limit.CriteriaList.Item(I).Comparison = GDeclaration.EComparison.ECEgal Then
						If LimitOk Then
							Str = Str & " OR "
						End If
						Val_Renamed.Value = Limit.CriteriaList.Item(I).Val.Value
						If InStr(Val_Renamed.Value, ",") Then
                            Str = Str & " Code IN ( " & UpgradeSupport.GBasicGBGlobal_definst.GB.PrepareTicketEnumCriteria(Val_Renamed.Value) & ")"
                        Else
							Dim l_objTSHelper As GBasic.GTicketCodeUsage = New GBasic.GTicketCodeUsage(String.Empty, Val_Renamed.Value)
							Val_Renamed.Value = l_objTSHelper.Code
							l_objTSHelper = Nothing
							Val_Renamed.Value = Val_Renamed.TranslateLikeCriteria(False)
							Str = Str & UpgradeSupport.GBasicGBGlobal_definst.GB.CreateSQLLimitation(True, " Code ", Val_Renamed.Value, False)
						End If
						LimitOk = True
					End If
				End If
			Next I
			If NbrCriteria > 0 Then
				Str = Str & ")"
			End If
		End If
		If LimitOk Then
			MakeQueryTs = Str
		Else
			MakeQueryTs = ""
		End If
	End Function	
    
	''' <summary>
	''' Builds ticket filters over the SO alias. Each ticket criterion is checked for the ? and *
	''' masks. A single unmasked value is split by GTicketCodeUsage into a code and a usage.
	''' Equalities are ORed in one group, and other comparisons are ANDed as negated forms.
	''' </summary>
	Public Function MakeQueryTicketLimit(ByVal Limit As GLimit, ByVal BaseType As GBasic.GDeclaration.EDBDriverType) As String
		Dim I As Short
		Dim LimitOk As Boolean
		Dim Str As String = ""
        Dim Criteria As String

		Dim Val_Renamed As GBasic.GBString = New GBasic.GBString
		Dim _Usage As GBasic.GBString = New GBasic.GBString
		Dim NbrCriteria As Short

        Dim bWithMask As Boolean

		If Not Limit.CriteriaList Is Nothing Then
			For I = 1 To Limit.CriteriaList.Count
                If Limit.CriteriaList.Item(I).Criteria = GDeclaration.ERefCriteria.ERCTicket Then
                    NbrCriteria = NbrCriteria + 1
                    Val_Renamed.Value = Limit.CriteriaList.Item(I).Val.Value
                    If InStr(Val_Renamed.Value, "?") <> 0 Or InStr(Val_Renamed.Value, "*") <> 0 Then
                        bWithMask = True
                    Else
                        bWithMask = False
                    End If

                    If InStr(Val_Renamed.Value, ",") = 0 Then
                        If Not bWithMask Then
                            Dim l_objTSHelper As GBasic.GTicketCodeUsage = New GBasic.GTicketCodeUsage(String.Empty, Val_Renamed.Value)
                            ' When the helper yields no code, the usage text is matched against
                            ' TicketCode and _Usage is left empty, so the plain code-only branch
                            ' is used below.
                            If Not String.IsNullOrEmpty(l_objTSHelper.Code) Then
                                _Usage.Value = l_objTSHelper.Usage.ToString()
                                Val_Renamed.Value = l_objTSHelper.Code
                            Else
                                _Usage.Value = l_objTSHelper.Code
                                Val_Renamed.Value = l_objTSHelper.Usage.ToString()
                            End If
                            l_objTSHelper = Nothing
                        End If
                        Val_Renamed.Value = Val_Renamed.TranslateLikeCriteria(False)
                    End If

                    If Limit.CriteriaList.Item(I).Comparison = GDeclaration.EComparison.ECEgal Then
                        LimitOk = True
                        If NbrCriteria > 1 Then
                            Str = Str & " OR "
                        Else
                            Str = Str & " AND ( "
                        End If

                        If InStr(Val_Renamed.Value, ",") = 0 Then
                            If bWithMask Then
                                ' Masks are matched against the trimmed ticket code followed by a
                                ' two-digit usage. Example: code "AB" with usage 3 gives "AB" +
                                ' Right("03",2) = "AB03", and usage 12 gives Right("012",2) =
                                ' "12".
                                Criteria = " (RTRIM(SO.TicketCode)+Right('0'+" & UpgradeSupport.GBasicGBGlobal_definst.GB.SQLConverter.GCStr(BaseType, "RTRIM(SO.TicketUsage)") & ",2))"

                                Str = Str & UpgradeSupport.GBasicGBGlobal_definst.GB.CreateSQLLimitation(True, Criteria, Val_Renamed.Value, False)
                            Else
                                ' A numeric usage adds an exact SO.TicketUsage match beside the
                                ' code. CShort requires it to fit in a Short.
                                If Trim(_Usage.Value) <> String.Empty And IsNumeric(Trim(_Usage.Value)) Then
                                    Str = Str & " ( "
                                    Str = Str & UpgradeSupport.GBasicGBGlobal_definst.GB.CreateSQLLimitation(True, "SO.TicketCode", Val_Renamed.Value, False)
                                    Str = Str & " AND SO.TicketUsage =" & CStr(CShort(_Usage.Value)) & " ) "
                                Else
                                    Str = Str & UpgradeSupport.GBasicGBGlobal_definst.GB.CreateSQLLimitation(True, "SO.TicketCode", Val_Renamed.Value, False)
                                End If
                            End If
                        Else
                            ' A comma list is compared as a whole against the same code-plus-usage
                            ' expression with IN.
                            Criteria = " (RTRIM(SO.TicketCode)+Right('0'+" & UpgradeSupport.GBasicGBGlobal_definst.GB.SQLConverter.GCStr(BaseType, "RTRIM(SO.TicketUsage)") & ",2))"
                            Str = Str & Criteria & " IN ( " & UpgradeSupport.GBasicGBGlobal_definst.GB.PrepareEnumCriteria(Val_Renamed.Value) & ")"
                        End If
                    Else
                        If LimitOk Then
                            Str = Str & " ) "
                            LimitOk = False
                        End If
                        If InStr(Val_Renamed.Value, ",") = 0 Then
                            If bWithMask Then
                                Criteria = " (RTRIM(SO.TicketCode)+Right('0'+" & UpgradeSupport.GBasicGBGlobal_definst.GB.SQLConverter.GCStr(BaseType, "RTRIM(SO.TicketUsage)") & ",2))"
                                Str = Str & " AND "
                                Str = Str & UpgradeSupport.GBasicGBGlobal_definst.GB.CreateSQLLimitation(False, Criteria, Val_Renamed.Value, False)
                            Else
                                If Trim(_Usage.Value) <> String.Empty And IsNumeric(Trim(_Usage.Value)) Then
                                    ' The negated form excludes only rows where both the code and
                                    ' the usage match, so the same code with another usage still
                                    ' passes.
                                    Str = Str & " AND ( NOT ( "
                                    Str = Str & UpgradeSupport.GBasicGBGlobal_definst.GB.CreateSQLLimitation(True, "SO.TicketCode", Val_Renamed.Value, False)
                                    Str = Str & " AND SO.TicketUsage =" & CStr(CShort(_Usage.Value)) & " ) ) "
                                Else
                                    Str = Str & " AND " & UpgradeSupport.GBasicGBGlobal_definst.GB.CreateSQLLimitation(False, "SO.TicketCode", Val_Renamed.Value, False)
                                End If
                            End If
                        Else
                            ' Unlike the equality branch, this expression carries its own leading
                            ' " AND ".
                            Criteria = " AND (RTRIM(SO.TicketCode)+Right('0'+" & UpgradeSupport.GBasicGBGlobal_definst.GB.SQLConverter.GCStr(BaseType, "RTRIM(SO.TicketUsage)") & ",2))"
                            Str = Str & Criteria & " NOT IN ( " & UpgradeSupport.GBasicGBGlobal_definst.GB.PrepareEnumCriteria(Val_Renamed.Value) & ")"
                        End If

                    End If
				End If
			Next I
			' Closes the OR group when the last ticket criterion was an equality.
			If LimitOk Then
				Str = Str & " ) "
			End If
		End If
		MakeQueryTicketLimit = Str
	End Function
End Class
