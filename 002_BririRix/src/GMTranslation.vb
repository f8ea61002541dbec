''' <summary>
''' Reads and writes rows of the Translation table through GGlobal.MDB, maps a source value to its
''' translated value, and prints a Translation report. The class-level Result set is shared by
''' FindFirstTranslationFromRefInfo and FindNextTranslationFromRefInfo. A scan therefore starts with
''' FindFirst and continues with FindNext until it returns False, or is ended early with
''' CloseResult. Find uses its own local result set, so it does not disturb a scan in progress.
''' AddNew, Update and Delete either open their own transaction or join the caller's, and Translate
''' loads the items on first use through GTranslation.FindAllItem.
''' </summary>
Friend Class GMTranslation
	' *********************************************************************************
	' class GMTranslation
	' created : 5 déc. 2002
	'
	' Management of Translation table
	' *********************************************************************************

	Dim Result As GBasic.GMDBResultSet

	'Declarations enumérations
	Private Enum EGMTranslation
		''' <summary>
		''' Message number that Translate reports as a warning when neither the value nor a
		''' &lt;DEFAULT&gt; item is found.
		''' </summary>
		EValTransNotFound = 0
	End Enum

	''' <summary>
	''' Members serve both as message numbers in the EGGEXPDReportTranslation domain and as slot
	''' indexes in Report.FFormulas.
	''' </summary>
	Private Enum EReportTranslation
		EFRHNow = 0
		EFRHValTrans
	End Enum

	' **************************************************************************************************
	Public Function IsDeleteValid(ByVal Translation As GTranslation) As Boolean
		' **************************************************************************************************
		' Objective  : determines if Translation is used in ColExp
		' Date       : 21/02/2003
		' **************************************************************************************************

		Dim RC As Boolean
		' Each entry describes one referencing ColExp as line name, line code, ColExp name and
		' NumOrder padded to two digits, e.g. NumOrder 3 gives "03".
		Dim ColExpList As Collection
		Dim DeleteList As GUI.GDeleteList
		Dim ColExp As GColExp
		Dim EOFColExp As Boolean

		ColExpList = New Collection
		DeleteList = New GUI.GDeleteList
		' FindNext refills this same instance, so each description is built before the next fetch
		' overwrites it.
		ColExp = New GColExp

		' With no referencing ColExp, the delete is allowed and no dialog is shown.
		RC = True

		EOFColExp = Not GGlobal.MColExp.FindFirstColExpUsingTranslation(Translation, ColExp)
		Do While Not EOFColExp
			ColExpList.Add(GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDObjectNames, GDeclaration.EObjectName.EONLine) & " " & ColExp.Line_Code.Value & " - " & GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDObjectNames, GDeclaration.EObjectName.EONColExp) & " " & ColExp.NumOrder.ToString("00"))
			EOFColExp = Not GGlobal.MColExp.FindNextColExpUsingTranslation(ColExp)
		Loop

		' When references exist, the user sees them and the delete goes ahead only if the dialog
		' returns OK; Delete itself then unlinks those ColExp rows.
		If ColExpList.Count > 0 Then
			DeleteList.EnableDelete = True
			DeleteList.ObjectCode = Translation.Code.Value
			RC = (UpgradeSupport.GUIGUIGlobal_definst.GU.ShowDeleteList(DeleteList, ColExpList) = System.Windows.Forms.DialogResult.OK)
		End If

		IsDeleteValid = RC
	End Function

	''' <summary>
	''' Ends a scan early by closing the shared Result; FindNext already closes it by itself at EOF.
	''' </summary>
	Public Sub CloseResult()
		Result.Close()
	End Sub

	''' <summary>
	''' On success, Translation holds the first row of the current company for this RefInfo code,
	''' ordered by Code, and Result stays open for FindNextTranslationFromRefInfo. With zero rows,
	''' the set is closed and False is returned.
	''' </summary>
	Public Function FindFirstTranslationFromRefInfo(ByVal RefInfo_Code As GDeclaration.ERefInfoCode, ByRef Translation As GTranslation) As Boolean
		' *********************************************************************
		' FindFirstTranslationFromRefInfo
		' created : 5 déc. 2001
		'
		' Objective :
		' What is done ? Get Translation from RefInfo_Code = RefInfo_Code
		' *********************************************************************

		Dim SQLQuery As String
		Dim RecordCount As Integer
		Dim RC As Boolean

		RC = True

		SQLQuery = "SELECT CompanyCode, Code, Label, RefInfo_Code"
		SQLQuery = SQLQuery & " FROM Translation WHERE CompanyCode" & GGlobal.GGEXPI.Company.Code.VBtoSQLEgal
		' The enum is written as its number, e.g. code 5 gives "RefInfo_Code=5".
		SQLQuery = SQLQuery & " AND RefInfo_Code=" & CStr(RefInfo_Code)
		SQLQuery = SQLQuery & " ORDER BY Code"

		RC = GGlobal.MDB.ExecuteQueryWithResult(SQLQuery, Result, RecordCount)
		If RC Then
			If RecordCount <> 0 Then                                '*** Translation table is not empty
				InitWithResult(Result, Translation)
			Else                                                    '*** Translation table is empty
				Result.Close()
				RC = False
			End If
		End If

		FindFirstTranslationFromRefInfo = RC
	End Function

	''' <summary>
	''' Call this only after FindFirstTranslationFromRefInfo returned True. At EOF it closes the set
	''' and returns False with Translation unchanged; otherwise it loads the next row into
	''' Translation.
	''' </summary>
	Public Function FindNextTranslationFromRefInfo(ByRef Translation As GTranslation) As Boolean
		' **********************************************
		' FindNextTranslation
		' created : 5 déc. 2001
		'
		' Objective :To Read a record from ResultSet
		' **********************************************

		Dim RC As Boolean

		RC = True

		Result.MoveNext()

		If Result.EOF Then
			Result.Close()
			RC = False
		End If

		If RC Then
			InitWithResult(Result, Translation)
		End If

		FindNextTranslationFromRefInfo = RC
	End Function

	''' <summary>
	''' The query must return exactly one row, so zero rows, several rows or a failed query all give
	''' False and leave Translation unchanged. It uses a local Result that shadows the class field,
	''' so an open scan is not moved or closed.
	''' </summary>
	Public Function Find(ByVal CompanyCode As GBasic.GBString, ByVal Code As GBasic.GBString, ByRef Translation As GTranslation) As Boolean
		' *********************************************************************
		' Find translation
		' created : 05 déc 2001
		'
		' Objective : Select a translation from Translation table
		'
		' *********************************************************************

		Dim Result As GBasic.GMDBResultSet = Nothing
		Dim SQLQuery As String
		Dim RecordCount As Integer
		Dim RC As Boolean

		SQLQuery = "SELECT CompanyCode, Code, Label, RefInfo_Code"
		SQLQuery = SQLQuery & " FROM Translation WHERE Code" & Code.VBtoSQLEgal
		SQLQuery = SQLQuery & " AND CompanyCode" & CompanyCode.VBtoSQLEgal

		RC = GGlobal.MDB.ExecuteQueryWithResult(SQLQuery, Result, RecordCount)
		RC = RC And (RecordCount = 1)
		If RC Then
			InitWithResult(Result, Translation)
		End If
		' The set is closed whenever the query produced one, even when the row count was not 1.
		If Not Result Is Nothing Then Result.Close()

		Find = RC
	End Function

	''' <summary>
	''' With GCommit True, the insert runs in its own transaction and EndTransaction receives RC.
	''' With False, it joins whatever transaction the caller has opened.
	''' </summary>
	Public Function AddNew(ByVal Translation As GTranslation, ByVal GCommit As Boolean) As Boolean
		' ****************************************************************
		' Add new Translation
		' created : 05 déc 2001
		'
		' Objective : Insert a new translation
		'
		' ****************************************************************

		Dim SQLQuery As String
		Dim RC As Boolean

		RC = True
		If GCommit Then
			RC = GGlobal.MDB.BeginTransaction
		End If
		If RC Then

			SQLQuery = "INSERT INTO Translation (CompanyCode,Code,Label,RefInfo_Code)"
			SQLQuery = SQLQuery & "VALUES (" & Translation.CompanyCode.VBtoSQL
			SQLQuery = SQLQuery & "," & Translation.Code.VBtoSQL
			SQLQuery = SQLQuery & "," & Translation.Label.VBtoSQL
			SQLQuery = SQLQuery & "," & CStr(Translation.RefInfo_Code)
			SQLQuery = SQLQuery & ")"

			RC = GGlobal.MDB.ExecuteQuery(SQLQuery)
		End If
		If GCommit Then
			GGlobal.MDB.EndTransaction(RC)
		End If

		AddNew = RC
	End Function

	''' <summary>
	''' CompanyCode and Code only select the row, so renaming a translation cannot go through here.
	''' </summary>
	Public Function Update(ByVal Translation As GTranslation, ByVal GCommit As Boolean) As Boolean
		' ****************************************************************
		' Can Update only the Label
		' created : 05 déc 2001
		'
		' Objective : Update the label for the selected translation
		'
		' ****************************************************************

		Dim SQLQuery As String
		Dim RC As Boolean

		RC = True
		If GCommit Then
			RC = GGlobal.MDB.BeginTransaction
		End If
		If RC Then

			SQLQuery = "UPDATE Translation SET Label=" & Translation.Label.VBtoSQL
			SQLQuery = SQLQuery & " WHERE Code" & Translation.Code.VBtoSQLEgal
			SQLQuery = SQLQuery & " AND CompanyCode" & Translation.CompanyCode.VBtoSQLEgal

			RC = GGlobal.MDB.ExecuteQuery(SQLQuery)
		End If
		If GCommit Then
			GGlobal.MDB.EndTransaction(RC)
		End If

		Update = RC
	End Function

	''' <summary>
	''' The steps run in order, each only if the previous one succeeded: unlink the ColExp rows,
	''' delete the items, then delete the Translation row. The helpers get False so they join this
	''' transaction, and any failure sends False to EndTransaction.
	''' </summary>
	Public Function Delete(ByVal Translation As GTranslation, ByVal GCommit As Boolean) As Boolean
		' **********************************************
		' Delete
		' created : 05 déc 2001
		'
		' Objective : Delete a record from translation
		'
		' **********************************************

		Dim SQLQuery As String
		Dim RC As Boolean

		RC = True
		If GCommit Then
			RC = GGlobal.MDB.BeginTransaction
		End If
		If RC Then
			RC = GGlobal.MColExp.UnlinkAllColExpFromTranslation(Translation, False)
		End If
		If RC Then
			RC = GGlobal.MTranslationItem.DeleteAllItemFromTranslation(Translation, False)
		End If
		If RC Then
			SQLQuery = "DELETE FROM Translation WHERE Code" & Translation.Code.VBtoSQLEgal
			SQLQuery = SQLQuery & " AND CompanyCode" & Translation.CompanyCode.VBtoSQLEgal

			RC = GGlobal.MDB.ExecuteQuery(SQLQuery)
		End If
		If GCommit Then
			GGlobal.MDB.EndTransaction(RC)
		End If

		Delete = RC
	End Function

	''' <summary>
	''' An empty Val returns True and leaves ValTrans untouched. Example: if Val "X" is absent,
	''' WithDefaultValue is True and a "&lt;DEFAULT&gt;" item exists, ValTrans receives the
	''' default's ValTrans and True is returned.
	''' </summary>
	Public Function Translate(ByVal Translation As GTranslation, ByVal Val As String, ByRef ValTrans As String, ByVal WithDefaultValue As Boolean) As Boolean
		' *********************************************************************
		' Translate
		' created : 16 oct 2002
		'
		' *********************************************************************

		Dim TranslationItem As GTranslationItem
		Dim RC As Boolean

		TranslationItem = Nothing
		RC = True
		If Val <> "" Then
			' Items are cached on the GTranslation object, so later calls reuse the list without
			' querying again.
			If Translation.ItemList Is Nothing Then
				RC = Translation.FindAllItem
			End If
			If RC Then
				TranslationItem = Translation.ItemList.FindItem(Val)
				If TranslationItem Is Nothing Then
					If WithDefaultValue Then
						TranslationItem = Translation.ItemList.FindItem("<DEFAULT>")
					End If
				End If
				RC = (TranslationItem IsNot Nothing)
				' With neither a match nor an allowed default, a warning with the translation code
				' and value is recorded, ValTrans is left unchanged and False is returned.
				If Not RC Then
					GGlobal.GGEXPI.Error.Init(GGlobal.MMessage, GDeclaration.EGGEXPDomain.EGGEXPDGMTranslation, EGMTranslation.EValTransNotFound, GBasic.GDeclaration.EErrorLevel.ECLWarning, "GMTranslation", "Translate", Translation.Code.Value & " " & Val & "->?")
				End If
			End If
			If RC Then
				ValTrans = TranslationItem.ValTrans.Value
			End If
		End If

		Translate = RC
	End Function

	''' <summary>
	''' Copies the current row into Translation, filling the existing GBStrings in place and casting
	''' the stored number to ERefInfoCode.
	''' </summary>
	Private Sub InitWithResult(ByVal Result As GBasic.GMDBResultSet, ByRef Translation As GTranslation)
		' ********************************************************************************************************
		' InitWithResult
		' ********************************************************************************************************

		Translation.CompanyCode.SQLToVB(Result.rdoColumns("CompanyCode").Value)
		Translation.Code.SQLToVB(Result.rdoColumns("Code").Value)
		Translation.Label.SQLToVB(Result.rdoColumns("Label").Value)
		Translation.RefInfo_Code = CType(Result.rdoColumns("RefInfo_Code").Value, GDeclaration.ERefInfoCode)

	End Sub

	''' <summary>
	''' Opens a maximized preview of one translation's report. The parameters select the current
	''' company and the translation code, and the formulas carry translated captions.
	''' </summary>
	Public Sub PrintReport(ByVal Translation As GTranslation)
		' ********************************************************************************************************
		' PrintReport
		' ********************************************************************************************************

		Dim ReportFile As String = ""
		Dim Company As GData.GCompany
		Dim Report As GUI.GReportDoc
		Dim RC As Boolean

		Company = New GData.GCompany

		Report = New GUI.GReportDoc
		' Each parameter is a single "name;value;TRUE" string.
		Report.ParameterFields(0) = "PCompanyCode;" & GGlobal.GGEXPI.Company.Code.Value & ";" & "TRUE"
		Report.ParameterFields(1) = "PTranslationCode;" & Translation.Code.Value & ";" & "TRUE"

		RC = UpgradeSupport.GDataGDGlobal_definst.GD.FindCompany(GGlobal.GGEXPI.Company.Code, Company)
		Report.FFormulas(EReportTranslation.EFRHNow) = "FRHNow='" & UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDReportTranslation, EReportTranslation.EFRHNow)) & " " & CStr(Now) & " - " & UpgradeSupport.GBasicGBGlobal_definst.GB.ActiveSeasonLabel & "'"
		' Slot 1 (EFRHValTrans) holds the company caption; the FRHValTrans label goes to slot 3.
		Report.FFormulas(EReportTranslation.EFRHValTrans) = "FRHEditComp='" & Company.Name.VBtoCR & " (" & Company.Code.VBtoCR & ")'"
		Report.ReportTitle = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDObjectNames, GDeclaration.EObjectName.EONTranslation) & " " & Translation.Code.Value & " - " & Translation.Label.Value
		Report.WindowTitle = Report.ReportTitle
		' Slots run past the enum: EFRHValTrans + 1 is slot 2 and + 7 is slot 8, so FFormulas must
		' hold at least nine entries.
		Report.FFormulas(EReportTranslation.EFRHValTrans + 1) = "FRHVal='" & UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDRefInfo, Translation.RefInfo_Code)) & "'"
		Report.FFormulas(EReportTranslation.EFRHValTrans + 2) = "FRHValTrans='" & UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDReportTranslation, EReportTranslation.EFRHValTrans)) & "'"
		Report.FFormulas(EReportTranslation.EFRHValTrans + 3) = "FSTCOMM='" & UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDSpecialTranslation, GDeclaration.EAccSystem.ESTComm)) & "'"
		Report.FFormulas(EReportTranslation.EFRHValTrans + 4) = "FSTBED='" & UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDSpecialTranslation, GDeclaration.EAccSystem.ESTBed)) & "'"
		Report.FFormulas(EReportTranslation.EFRHValTrans + 5) = "FSTSepVal='" & UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDSpecialTranslation, GDeclaration.EAccSystem.ESTSepVal)) & "'"
		Report.FFormulas(EReportTranslation.EFRHValTrans + 6) = "FSTSignP='" & UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDSpecialTranslation, GDeclaration.EAccSystem.ESTSignP)) & "'"
		Report.FFormulas(EReportTranslation.EFRHValTrans + 7) = "FSTSignN='" & UpgradeSupport.GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDSpecialTranslation, GDeclaration.EAccSystem.ESTSignN)) & "'"
		Report.WindowState = System.Windows.Forms.FormWindowState.Maximized
		Report.Destination = GUI.GReportViewer.DestinationEnum.RPTPreview
		' The file name is read from the Report section, Translation key, of the configuration and
		' joined to GB.G7Path with a backslash.
		RC = GGlobal.Config.ReadString("Report", "Translation", "", ReportFile)
		Report.ReportFileName = UpgradeSupport.GBasicGBGlobal_definst.GB.G7Path & "\" & ReportFile
		Report.Connect = "DSN=" & GGlobal.GGEXPI.DSN & ";" & "UID=" & UpgradeSupport.GBasicGBGlobal_definst.GB.UserName & ";" & "PWD=" & UpgradeSupport.GBasicGBGlobal_definst.GB.Password & ";"
		' Action is set only after every other report setting is in place.
		Report.Action = 1
	End Sub

End Class
