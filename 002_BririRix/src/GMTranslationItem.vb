''' <summary>
''' Stores and loads the TranslationItem rows belonging to one translation, selected by company code
''' and translation code. GetAllItemFromTranslation fills the list that GTranslation.FindAllItem
''' keeps and Translate searches, and DeleteAllItemFromTranslation is called by GMTranslation.Delete
''' inside its transaction.
''' </summary>
Friend Class GMTranslationItem
	' *********************************************************************************
	' class GMTranslationItem
	' created : 6 déc. 2001
	'
	' Management of TranslationItem table
	' *********************************************************************************

	Public Function DeleteAllItemFromTranslation(ByVal Translation As GTranslation, ByVal GCommit As Boolean) As Boolean
		' **************************************************************************************************
		' Objective  : deleting from the table TranslationItem all the line coming from one translation
		' Date       : 6 déc. 2001
		' **************************************************************************************************

		Dim SQLQuery As String
		Dim RC As Boolean

		RC = True
		' With GCommit True, this runs in its own transaction and EndTransaction receives RC.
		' GMTranslation.Delete passes False so that the delete joins its transaction.
		If GCommit Then
			RC = GGlobal.MDB.BeginTransaction
		End If
		If RC Then
			SQLQuery = "DELETE FROM TranslationItem WHERE CompanyCode" & Translation.CompanyCode.VBtoSQLEgal
			SQLQuery = SQLQuery & " AND Translation_Code" & Translation.Code.VBtoSQLEgal

			RC = GGlobal.MDB.ExecuteQuery(SQLQuery)
		End If
		If GCommit Then
			GGlobal.MDB.EndTransaction(RC)
		End If

		DeleteAllItemFromTranslation = RC
	End Function

	''' <summary>
	''' ValTrans is written through GGlobal.VBToSQLWithPipe and read back through
	''' GGlobal.SQLToVBWithoutTrim, not the GBString conversions used for the other columns, so the
	''' two paths must stay matched.
	''' </summary>
	Public Function AddNew(ByVal TranslationItem As GTranslationItem, ByVal GCommit As Boolean) As Boolean
		' **************************************************************************************************
		' Objective  : inserting a TranslationItem
		' Date       : 6 déc. 2001
		' **************************************************************************************************

		Dim SQLQuery As String
		Dim RC As Boolean

		RC = True
		If GCommit Then
			RC = GGlobal.MDB.BeginTransaction
		End If

		If RC Then
			SQLQuery = "INSERT INTO TranslationItem (CompanyCode,Translation_Code,Val,ValTrans)"
			SQLQuery = SQLQuery & "VALUES (" & TranslationItem.CompanyCode.VBtoSQL
			SQLQuery = SQLQuery & "," & TranslationItem.Translation_Code.VBtoSQL
			SQLQuery = SQLQuery & "," & TranslationItem.Val.VBtoSQL
			SQLQuery = SQLQuery & "," & GGlobal.VBToSQLWithPipe((TranslationItem.ValTrans))
			SQLQuery = SQLQuery & ")"
			RC = GGlobal.MDB.ExecuteQuery(SQLQuery)
		End If
		If GCommit Then
			GGlobal.MDB.EndTransaction(RC)
		End If

		AddNew = RC
	End Function

	''' <summary>
	''' Appends every item of the translation to List, keyed by Val, without clearing it first; List
	''' must already exist, which FindAllItem ensures. The query has no ORDER BY, so rows come in
	''' the order the database returns them. A failed query leaves List as it was.
	''' </summary>
	Public Function GetAllItemFromTranslation(ByVal Translation As GTranslation, ByRef List As GCollectionGTranslationItem) As Boolean
		' **************************************************************************************************
		' Objective  : gets all the TranslationItems from a translation
		' Date       : 6 déc. 2001
		' **************************************************************************************************

		Dim TranslationItem As GTranslationItem
		Dim Result As GBasic.GMDBResultSet
		Dim SQLQuery As String
		Dim RC As Boolean

		Result = Nothing

		SQLQuery = "SELECT CompanyCode, Translation_Code, Val, ValTrans"
		SQLQuery = SQLQuery & " FROM TranslationItem"
		SQLQuery = SQLQuery & " WHERE CompanyCode" & Translation.CompanyCode.VBtoSQLEgal
		SQLQuery = SQLQuery & " AND Translation_Code" & Translation.Code.VBtoSQLEgal

		RC = GGlobal.MDB.ExecuteQueryWithResultNoNbr(SQLQuery, Result)
		If RC Then
			' A new GTranslationItem is created for each row because the list keeps a reference to
			' each object.
			Do While Not Result.EOF
				TranslationItem = New GTranslationItem
				InitWithResult(Result, TranslationItem)
				List.Add(TranslationItem, TranslationItem.Val.Value)
				Result.MoveNext()
			Loop
			Result.Close()
		End If

		GetAllItemFromTranslation = RC
	End Function

	Private Sub InitWithResult(ByVal result As GBasic.GMDBResultSet, ByRef TranslationItem As GTranslationItem)
		' **********************************************************************************************
		' InitWithResult
		' **********************************************************************************************

		TranslationItem.CompanyCode.SQLToVB(result.rdoColumns("CompanyCode").Value)
		TranslationItem.Translation_Code.SQLToVB(result.rdoColumns("Translation_Code").Value)
		TranslationItem.Val.SQLToVB(result.rdoColumns("Val").Value)
		TranslationItem.ValTrans.Value = GGlobal.SQLToVBWithoutTrim(result.rdoColumns("ValTrans").Value)

	End Sub

End Class
