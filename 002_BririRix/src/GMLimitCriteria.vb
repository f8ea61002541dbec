' Stores and loads the criteria rows in the LimitCriteria table, keyed by CompanyCode and
' Limit_Code. The writers follow the GCommit pattern: they use their own transaction only when it
' is True and chain on the Boolean result. GetAllCriteriaFromLimit rebuilds Limit.CriteriaList
' sorted by criterion and then by comparison descending. That sets the order in which GMLimit's
' builders meet equality and other comparisons. Describe writes one line per criterion to the
' summary file.
Option Strict Off
Option Explicit On
Friend Class GMLimitCriteria
	
	'UPGRADE_NOTE: Enum ne peut pas avoir de valeurs d'instance, Enum a été mis à niveau vers membre statique EGMLimitCriteria. Cliquez ici pour en savoir plus : 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="DFCDE711-9694-47D7-9C50-45A99CD8E91E"'
	Private Enum EGMLimitCriteria
		Efile
	End Enum
	
	
	''' <summary>
	''' Removes every criterion row for the limit's company and code. GMLimit.Delete calls it with
	''' False so that it runs inside its transaction; GCommit is only read.
	''' </summary>
	Public Function DeleteAllCriteriaFromLimit(ByRef Limit As GLimit, ByRef GCommit As Boolean) As Boolean
		Dim Request As String
		
		DeleteAllCriteriaFromLimit = True
		
		If GCommit Then
			DeleteAllCriteriaFromLimit = GGlobal.MDB.BeginTransaction
		End If
		
		If DeleteAllCriteriaFromLimit Then
			Request = "DELETE *"
			Request = Request & " FROM LimitCriteria"
			Request = Request & " WHERE CompanyCode" & Limit.CompanyCode.VBtoSQLEgal
			Request = Request & " AND Limit_Code" & Limit.Code.VBtoSQLEgal
			DeleteAllCriteriaFromLimit = GGlobal.MDB.ExecuteQuery(Request)
		End If
		
		If GCommit Then
			GGlobal.MDB.EndTransaction(DeleteAllCriteriaFromLimit)
		End If
	End Function
	
	''' <summary>
	''' Criteria and Comparison are stored as the enums' integer values and cast back in
	''' InitWithResult. Their numeric values must therefore stay stable for stored rows to load
	''' correctly.
	''' </summary>
	Public Function AddNew(ByRef LimitCriteria As GLimitCriteria, ByRef GCommit As Boolean) As Boolean
		Dim Request As String
		
		AddNew = True
		
		If GCommit Then
			AddNew = GGlobal.MDB.BeginTransaction
		End If
		
		If AddNew Then
			
			Request = "INSERT INTO LimitCriteria (CompanyCode,Limit_Code,Criteria,Comparison,Val)"
			Request = Request & "VALUES (" & LimitCriteria.CompanyCode.VBtoSQL
			Request = Request & "," & LimitCriteria.Limit_Code.VBtoSQL
			Request = Request & "," & CStr(LimitCriteria.Criteria)
			Request = Request & "," & CStr(LimitCriteria.Comparison)
			Request = Request & "," & LimitCriteria.Val.VBtoSQL
			Request = Request & ")"
			
			AddNew = GGlobal.MDB.ExecuteQuery(Request)
		End If
		
		If GCommit Then
			GGlobal.MDB.EndTransaction(AddNew)
		End If
	End Function
	
	''' <summary>
	''' The list is replaced only when the query succeeds; on failure the previous CriteriaList
	''' stays as it was. Each item gets its own GRefCriteria, filled by Find from the criterion
	''' kind.
	''' </summary>
	Public Function GetAllCriteriaFromLimit(ByRef Limit As GLimit) As Boolean
		Dim Request As String
		Dim Result As GBasic.GMDBResultSet = Nothing
		Dim LimitCriteria As GLimitCriteria
		Dim RefCriteria As GRefCriteria
		
		Request = "SELECT LC.CompanyCode,LC.Limit_Code,LC.Criteria,LC.Comparison,LC.Val"
		Request = Request & " FROM LimitCriteria as LC"
		Request = Request & " WHERE LC.CompanyCode" & Limit.CompanyCode.VBtoSQLEgal
		Request = Request & " AND LC.Limit_Code" & Limit.Code.VBtoSQLEgal
		Request = Request & " ORDER BY LC.Criteria, LC.Comparison DESC"
		
		GetAllCriteriaFromLimit = GGlobal.MDB.ExecuteQueryWithResultNoNbr(Request, Result)
		
		If GetAllCriteriaFromLimit Then
			Limit.CriteriaList = New GCollectionGLimitCriteria
			
			Do While Not Result.EOF
				
				LimitCriteria = New GLimitCriteria
				RefCriteria = New GRefCriteria
				LimitCriteria.RefCriteria = RefCriteria
				
				InitWithResult(Result, LimitCriteria)
				
				RefCriteria.Find(LimitCriteria.Criteria)
				
				Limit.CriteriaList.Add(LimitCriteria)
				
				Result.MoveNext()
			Loop 
			Result.Close()
		End If
	End Function
	
	''' <summary>
	''' CompanyCode, Limit_Code and Val go through SQLToVB, while the two enum columns are cast
	''' directly from their stored integers.
	''' </summary>
	Private Sub InitWithResult(ByRef result As GBasic.GMDBResultSet, ByRef LimitCriteria As GLimitCriteria)
		
		LimitCriteria.CompanyCode.SQLToVB(result.rdoColumns("CompanyCode").Value)
		LimitCriteria.Limit_Code.SQLToVB(result.rdoColumns("Limit_Code").Value)
		LimitCriteria.Criteria = CType(result.rdoColumns("Criteria").Value, GDeclaration.ERefCriteria)
		LimitCriteria.Comparison = CType(result.rdoColumns("Comparison").Value, GDeclaration.EComparison)
		LimitCriteria.Val.SQLToVB(result.rdoColumns("Val"))
	End Sub
	
	''' <summary>
	''' The criterion and comparison labels come from the message tables and are passed to GB.Tabul
	''' with 33 and 15 before the raw value. The five-space indent nests them under
	''' GMLimit.Describe's two-space header.
	''' </summary>
	Public Sub Describe(ByRef LimitCriteria As GLimitCriteria)
		With GGlobal.SummaryFile
			.WriteLine_Renamed("     " & UpgradeSupport.GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(GDeclaration.EMessage.ERefCriteriaMsg, LimitCriteria.Criteria), 33) & UpgradeSupport.GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(GDeclaration.EMessage.EComparisonMsg, LimitCriteria.Comparison), 15) & LimitCriteria.Val.Value)
		End With
	End Sub
End Class
