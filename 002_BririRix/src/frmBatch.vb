' Edits one batch record in a tabbed dialog: label, output folder or path line, trace and archive
' settings, default running dates, culture, encoding, the ordered list of exports it runs, and
' per-cashier mail alerts. frmBatch_Load copies the Batch object into the controls, and a blank
' code means a new batch. After most edits, UpdateContext recomputes which controls are valid and
' enabled, while Modify records unsaved changes for the close prompt. Exports live in XTab, bound
' to the List grid, and mail settings live in XMail, bound to TDBGrid1. cmdOK_Click copies the
' controls back through FillBatch and, inside one database transaction, saves the batch, rebuilds
' its export links in grid order and saves the mail rows.
Option Strict Off
Option Explicit On

Imports GBasic
Imports GUI

Friend Class frmBatch
	Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' Message identifiers passed to FindMessage in the frmBatch domain; the numbers are message
	''' keys, not positions, so values 1 and 2 are simply unused here.
	''' </summary>
	Private Enum EfrmBatch
		ETitle = 0
		EfraIdentification = 3
		ElblCode = 4
		ElblLabel = 5
		ElblMove = 6
		EcmdAdd = 7
		EcmdDelete = 8
		Etab0 = 9
		Etab1 = 10
		Etab3 = 11
		ECCode = 12
		ECLabel = 13
		EcmdOK = 14
		EcmdCancel = 15
		EcmdRun = 16
		Etab2 = 17
		ElblTraceLevel = 18
		EoptBatchPathFixed = 19
		EoptFileAppend = 20
		EoptFileReplace = 21
		EchkAllowAutomatic = 22
		ElblTraceLevel0 = 23
		ElblTraceLevel1 = 24
		ElblTraceLevel2 = 25
		ElblTraceLevel3 = 26
		ElblTraceLevel4 = 27
		ElblArchivePath = 28
		ElblHistory = 29
		ElblFiles = 30
		EcmdView = 31
		ENew = 32
		ElblEncodingMode = 33
		EcmdClear = 34
		EClearTitle = 35
		EClearMsg1 = 36
		EClearMsg2 = 37
		EoptBatchPathLine = 38
		ElblAppendFile = 39
        ElblDefaultStartDate = 40
        ElblDefaultEndDate = 41
        EfraDefaultRunnigDates = 42
        ElblShellCmd = 43
		ElblCulture = 44
		ElblBatchPath = 45
		ElblBatchPathLine = 46
		EchkMailAlert = 47
		''' <summary>
		''' ElblNever through ElbAll must stay consecutive, because LoadList reaches them as
		''' ElblNever plus an offset of 0 to 3.
		''' </summary>
		ElblNever = 48
		ElblError = 49
		ElblOK = 50
		ElbAll = 51
		EColName = 52
		EColMail = 53
		Etab4 = 54
		EColResult = 55
	End Enum
	
	''' <summary>
	''' Set by the caller before the form loads; an empty Code.Value makes the form work in creation
	''' mode, otherwise it edits this existing batch.
	''' </summary>
	Public Batch As GBatch
	
	''' <summary>
	''' Exports linked to the batch, one row per export with code and label columns; row order is
	''' the run order written by cmdOK_Click.
	''' </summary>
	Private XTab As GUI.GXArray = New GUI.GXArray
	''' <summary>
	''' Number of rows in XTab; the array is redimensioned to 0..nbList-1, so zero rows gives the
	''' bounds 0 to -1.
	''' </summary>
	Private nbList As Short
	Private Const CCODE As Short = 0
	Private Const CLABEL As Short = 1
	Private Const NBCOL As Short = 2
	
	''' <summary>
	''' One row per cashier for the mail tab, holding code, name, the mail kind and the result kind
	''' as integers of EMailAdvertType.
	''' </summary>
	Private XMail As GUI.GXArray = New GUI.GXArray
	Private Const CMCODE As Short = 0
	Private Const CMNAME As Short = 1
	Private Const CMAIL As Short = 2
	Private Const CMRESULT As Short = 3
	
	Private oldTraceLevel As Byte
	''' <summary>
	''' True when the batch had no code at load time; it decides AddNew versus Update on OK and
	''' hides the history features.
	''' </summary>
	Private GCreate As Boolean
	''' <summary>
	''' Set by nearly every edit handler and cleared at the end of load and after a successful save;
	''' frmBatch_Closing asks for confirmation while it is True.
	''' </summary>
	Private Modify As Boolean
	''' <summary>
	''' True once an export is added or deleted in this session; UpdateContext keeps cmdRun disabled
	''' until the form is reopened, so a run never uses an unsaved export list.
	''' </summary>
	Private modifyExports As Boolean
	Private BatchFileMessage As String
	Private TraceFileMessage As String
	Private SummaryFileMessage As String
	
	''' <summary>
	''' Full paths of the archived files shown in lstFiles; FileTypes holds the matching file type
	''' at the same position, and both are rebuilt for each selected history run.
	''' </summary>
	Private Files As GCollectionString
	Private FileTypes As GCollectionInteger
	
	''' <summary>
	''' Whether the current cashier holds the SEUpdate right; it gates OK, every editing control and
	''' the close prompt.
	''' </summary>
	Private AllowUpd As Boolean
	''' <summary>
	''' False while frmBatch_Load fills the controls, so the change events it triggers skip
	''' UpdateContext and the history reload.
	''' </summary>
	Private formLoaded As Boolean
	''' <summary>
	''' Result of the last SaveMailSetting call, read by cmdOK_Click right after it.
	''' </summary>
	Private mailSaveOK As Boolean
	
	'*******************************************************************************
	' Name:      Private Sub LoadMessage
	' Purpose:   Display the selected items in each object
	'*******************************************************************************
	Private Sub LoadMessage()
		
		'title
		Me.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmBatch, EfrmBatch.ETitle) & " - " & IIf(Batch.Code.Value = "", GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmBatch, EfrmBatch.ENew), Batch.Code.Value)
		
		'batch file messages
		BatchFileMessage = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDFileType, GDeclaration.EFileType.EFTBatch)
		TraceFileMessage = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDFileType, GDeclaration.EFileType.EFTTrace)
		SummaryFileMessage = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDFileType, GDeclaration.EFileType.EFTSummary)
		
		'************************** Tabs : Tab0 *************
		
		fraIdentification.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmBatch, EfrmBatch.EfraIdentification)
		'Identification
		lblCode.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmBatch, EfrmBatch.ElblCode)
		lblLabel.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmBatch, EfrmBatch.ElblLabel)
		
		lblMove.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmBatch, EfrmBatch.ElblMove)
		
		cmdAdd.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmBatch, EfrmBatch.EcmdAdd)
		cmdDelete.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmBatch, EfrmBatch.EcmdDelete)
		
		TabPage0.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmBatch, EfrmBatch.Etab0)
		TabPage1.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmBatch, EfrmBatch.Etab1)
		TabPage2.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmBatch, EfrmBatch.Etab2)
		TabPage3.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmBatch, EfrmBatch.Etab3)
		TabPage4.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmBatch, EfrmBatch.Etab4)
		
        'init grid columns
        List.Columns(CCODE).Caption = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmBatch, EfrmBatch.ECCode)
        List.Columns(CLABEL).Caption = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmBatch, EfrmBatch.ECLabel)

        'cmdOK
        cmdOK.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmBatch, EfrmBatch.EcmdOK)
        cmdCancel.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmBatch, EfrmBatch.EcmdCancel)
        cmdRun.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmBatch, EfrmBatch.EcmdRun)

        'Fichiers traces
        lblTraceLevel.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmBatch, EfrmBatch.ElblTraceLevel)
        lblAppendFile.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmBatch, EfrmBatch.ElblAppendFile) '"lblAppendFile :"

        'Ligne
        lblBatchPath.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmBatch, EfrmBatch.ElblBatchPath)


		'************************** Tabs : Tab1 *************
		'Default running Dates
		fraDefaultRunnigDates.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmBatch, EfrmBatch.EfraDefaultRunnigDates)
		lblDefaultStartDate.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmBatch, EfrmBatch.ElblDefaultStartDate)
		lblDefaultEndDate.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmBatch, EfrmBatch.ElblDefaultEndDate)
		
		'************************** Tabs : Tab3 *************
		lblCulture.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmBatch, EfrmBatch.ElblCulture)
        lblEncodingMode.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmBatch, EfrmBatch.ElblEncodingMode) 'Encoding
        'Configuration execution
        cmbBatchPath.Items.Add(UpgradeSupport.GUIGUIGlobal_definst.GU.Translator.GetCleanMessage(GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmBatch, EfrmBatch.EoptBatchPathFixed)))
        cmbBatchPath.Items.Add(UpgradeSupport.GUIGUIGlobal_definst.GU.Translator.GetCleanMessage(GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmBatch, EfrmBatch.EoptBatchPathLine)))

        'Archivage
        cmbAppenFile.Items.Add(UpgradeSupport.GUIGUIGlobal_definst.GU.Translator.GetCleanMessage(GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmBatch, EfrmBatch.EoptFileAppend)))
        cmbAppenFile.Items.Add(UpgradeSupport.GUIGUIGlobal_definst.GU.Translator.GetCleanMessage(GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmBatch, EfrmBatch.EoptFileReplace)))


		chkAllowAutomatic.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmBatch, EfrmBatch.EchkAllowAutomatic)
		chkMailAlert.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmBatch, EfrmBatch.EchkMailAlert)
        lblShellCmd.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmBatch, EfrmBatch.ElblShellCmd)

        '************************** Tabs : Archive *************
        lblArchivePath.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmBatch, EfrmBatch.ElblArchivePath)
        lblHistory.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmBatch, EfrmBatch.ElblHistory)
        lblFiles.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmBatch, EfrmBatch.ElblFiles)
        cmdView.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmBatch, EfrmBatch.EcmdView)
        cmdClear.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmBatch, EfrmBatch.EcmdClear)

        '************************** Tabs : E-Mail advert *************
        lblBatchPathLine.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmBatch, EfrmBatch.ElblBatchPathLine)
		lblBatchLine.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDObjectNames, GDeclaration.EObjectName.EONLine) & " :"

        ' The code column of the mail grid takes its caption from the GUI global line message, not
        ' from this form's domain.
        TDBGrid1.Columns(CMCODE).Caption = UpgradeSupport.GUIGUIGlobal_definst.GU.Translator.GetGlobalMessage(GUI.GDeclaration.EGGUIDglobalMessages.EGGUILLine)
        TDBGrid1.Columns(CMNAME).Caption = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmBatch, EfrmBatch.EColName)
        TDBGrid1.Columns(CMAIL).Caption = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmBatch, EfrmBatch.EColMail)
		TDBGrid1.Columns(CMRESULT).Caption = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmBatch, EfrmBatch.EColResult)

	End Sub
	
	'*******************************************************************************
	' Name:     Private Sub cmdClear_Click
	' Purpose:  Called when the user clicks the cmdClear button. Ask for archive
	'           cancel. If yes, delete all files with that name.
	'*******************************************************************************
	Private Sub cmdClear_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClear.Click
		' Asks for confirmation with No as the default button; only Yes clears the archive.
		Dim ReturnValue As MsgBoxResult
		
		ReturnValue = MsgBox(GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmBatch, EfrmBatch.EClearMsg1) & vbCrLf & GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmBatch, EfrmBatch.EClearMsg2), MsgBoxStyle.YesNo + MsgBoxStyle.Question + MsgBoxStyle.DefaultButton2, GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmBatch, EfrmBatch.EClearTitle))
		
		If ReturnValue = MsgBoxResult.Yes Then
			Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
			' The archive path typed on the form is put on Batch only for the ClearHistory call,
			' then the previous value is restored, so clearing does not also change the batch's
			' saved path.
			Dim Location As String = Batch.ArchivePath.Value
			
			Batch.ArchivePath.Value = txtArchivePath.Text
			GGlobal.MBatch.ClearHistory(Batch)
			Batch.ArchivePath.Value = Location
			
			' Reloading the history empties the file list, and UpdateContext then disables Clear
			' and View when no run folders remain.
			LoadlstHistory()
			UpdateContext()
			
			Me.Cursor = System.Windows.Forms.Cursors.Default
		End If
	End Sub
	
	'*******************************************************************************
	' Name:     Private Sub cmdExploreArchive_Click
	' Purpose:  Called when the user clicks the cmdExploreArchive button.
	'           Explore either a local disk or a BATCH PATH.
	'*******************************************************************************
	Private Sub cmdExploreArchive_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdExploreArchive.Click
		Dim Path As String
		
		' An empty result means the folder dialog was cancelled, and nothing changes.
		Path = GUI.GGUI.ShowFolders("", Nothing)
		
		If Path <> "" Then
			' One trailing backslash is removed, so D:\Arch\ becomes D:\Arch; LoadlstHistory and
			' LoadHistoryFiles add their own separator when building paths.
			If Microsoft.VisualBasic.Right(Path, 1) = "\" Then
				Path = Microsoft.VisualBasic.Left(Path, Len(Path) - 1)
			End If
			' Setting the text also fires txtArchivePath_TextChanged, which reloads the run
			' history for an existing batch.
			txtArchivePath.Text = Path
			
			Modify = True
			UpdateContext()
			
			'Set the defaultArchpath for the next batch
			GGlobal.Config.WriteString("DefaultArchivePath", "Path", Path)
		End If
	End Sub
	
	'*******************************************************************************
	' Name:      Private Sub cmdExploreBatchPath_Click
	' Purpose:   Called when the user clicks the cmdExploreBatchPath button.
	'*******************************************************************************
	Private Sub cmdExploreBatchPath_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdExploreBatchPath.Click
		Dim sPath As String
		
		sPath = GUI.GGUI.ShowFolders("", Nothing)
		
		If sPath <> "" Then
			' One trailing backslash is removed, as for the archive folder.
			If Microsoft.VisualBasic.Right(sPath, 1) = "\" Then
				sPath = Microsoft.VisualBasic.Left(sPath, Len(sPath) - 1)
			End If
			txtBatchPath.Text = sPath
		End If
	End Sub
	
	'*******************************************************************************
	' Name:      Private Sub cmdView_Click
	' Purpose:   Call the Shell Execution
	'*******************************************************************************
	Private Sub cmdView_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdView.Click
		Dim FileExp As New GFileExp
		' Files and FileTypes are read at SelectedIndex + 1 because the list box counts from 0
		' while these collections are read one position higher; the selected list entry and the
		' collection items were added in the same order by LoadHistoryFiles.
		FileExp.Init(Files.Item(lstFiles.SelectedIndex + 1), FileTypes.Item(lstFiles.SelectedIndex + 1), Batch.EncodingMode, GDeclaration.ETraceLevel.ETLNone)
        ' The viewer title comes from the selected history entry, turned back into its folder date
        ' form by DateToDir.
        FileExp.Show(GGlobal.MBatch.GetArchiveTitle(Batch, GGlobal.MBatch.DateToDir(lstHistory.Items(lstHistory.SelectedIndex))))
    End Sub
	
	'*******************************************************************************
	' Name:     Private Sub cmdCancel_Click
	' Purpose:  Release the form and return.
	'*******************************************************************************
	Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
		Me.Close()
	End Sub
	
	Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
		Dim bRes As Boolean
		Dim i As Short
		Dim ExportCode As GBString = New GBString
		
		'expensive test to manage the save of the partial BatchExport even if an error occurs in the BatchLine
		bRes = GGlobal.MDB.BeginTransaction
		
		'add or update the batch
		If bRes Then
			FillBatch()
			' Only a new batch takes its code from mskCode and the current company; for an
			' existing batch the code stays as loaded.
			If GCreate Then
				Batch.Code.Value = mskCode.Text
				Batch.CompanyCode.Value = GGlobal.GGEXPI.Company.Code.Value
                bRes = Batch.AddNew(False)
            Else
                bRes = Batch.Update(False)
            End If
        End If
		
		'results of delete behaviors are linked to the batch_pk : Delete all batch lines for cancelling the link
		If bRes Then bRes = GGlobal.MBatch.UnlinkAllExportFromBatch(Batch, False)
		
		If bRes Then
			' Exports are linked in grid order with positions starting at 1; for example, the
			' third grid row gets position 3. The loop stops at the first failed link.
			For i = 0 To nbList - 1
				ExportCode.Value = XTab.Value(i, CCODE)
				bRes = GGlobal.MBatch.LinkExportToBatch(Batch, ExportCode, i + 1, False)
				If Not bRes Then Exit For
			Next 
		End If
		
		'Mail section
		SaveMailSetting()
		bRes = bRes And mailSaveOK
		
		GGlobal.MDB.EndTransaction(bRes)
		
		If bRes Then
			' Modify is cleared before closing so frmBatch_Closing does not ask again.
			Modify = False
			Me.Close()
		Else
			GUI.GErrorMessage.Display(GGlobal.GGEXPI.Error, True, "", "", Nothing)
		End If
	End Sub
	
	''' <summary>
	''' Copies every control value onto the Batch object without saving it; both cmdOK_Click and
	''' cmdRun_Click rely on this.
	''' </summary>
	Private Sub FillBatch()
		Batch.Label.Value = txtLabel.Text
		' Folder and path line are exclusive: with index 0 the folder is kept and BatchPathLine is
		' emptied, and with index 1 the reverse.
		Batch.BatchPath.Value = IIf(cmbBatchPath.SelectedIndex = 0, txtBatchPath.Text, "")
        Batch.BatchPathLine.Value = IIf(cmbBatchPath.SelectedIndex = 1, GSelPathLine.Code, "")
        Batch.AllowAutomatic.Value = (chkAllowAutomatic.CheckState = System.Windows.Forms.CheckState.Checked)
		Batch.TraceLevel = CShort(GcmbTraceLevel.BoundText)
        Batch.ArchivePath.Value = txtArchivePath.Text
        Batch.AppendFile.Value = cmbAppenFile.SelectedIndex = 0
        Batch.DefaultStartDate = CShort(GcmbDefaultStartDate.BoundText)
		Batch.DefaultEndDate = CShort(GcmbDefaultEndDate.BoundText)
		' An offset is stored only when its spin box is shown for the chosen date kind; otherwise
		' it is forced to 0.
		Batch.DefaultStartDateOffset = IIf(DefaultStartDateOffsetVisible(), updDefaultStartDateOffset.Value, 0)
		Batch.DefaultEndDateOffset = IIf(DefaultEndDateOffsetVisible(), updDefaultEndDateOffset.Value, 0)
        Batch.ShellCmd.Value = txtShellCmd.Text
        ' The combo holds the enum member names filled by LoadCmbEncodingMode, so the text parses
        ' back to the same EEncodingMode value.
        Batch.EncodingMode = [Enum].Parse(GetType(GDeclaration.EEncodingMode), cmbEncodingMode.Text)
		Batch.MailAlert.Value = chkMailAlert.Checked
		
		If cmbCulture.Text <> "" Then
			' Items of cmbCulture are CultureInfo objects, and the late-bound name property gives
			' the culture name to store.
			Batch.CultureName.Value = cmbCulture.SelectedItem.name
		Else
			Batch.CultureName.Value = ""
		End If
	End Sub
	
	'*******************************************************************************
	' Name:      Private Sub cmdRun_Click
	' Purpose:   Activate the batch run
	'*******************************************************************************
	Private Sub cmdRun_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdRun.Click
		Dim bRes As Boolean
		
		'Fill the batch values as for OK, but without saving them
		FillBatch()
		
		bRes = GGlobal.MBatch.RunNotAutomatic(Batch)
		' A successful run adds a new archive folder, so the history list is rebuilt to show it.
		If bRes Then LoadlstHistory()
	End Sub
	
	Private Sub GSelPathLine_DblClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles GSelPathLine.DblClick
		Dim bRes As Boolean
		Dim Line As New GLine
		Dim Code As New GBString
		
		' Opens the selected path line's own record, if one is chosen and it is found for the
		' current company.
		If GSelPathLine.Code <> "" Then
			Code.Value = GSelPathLine.Code
			bRes = Line.Find(GGlobal.GGEXPI.Company.Code, Code)
			If bRes Then Line.Show(Me)
		End If
	End Sub
	
	Private Sub lstFiles_DoubleClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lstFiles.DoubleClick
		' Double-clicking a file does nothing while View is disabled, which is the case when the
		' history is empty.
		If cmdView.Enabled Then cmdView_Click(cmdView, New System.EventArgs())
	End Sub
	
	Private Sub lstHistory_DoubleClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lstHistory.DoubleClick
		' Double-clicking a history run opens its first file through the same path as
		' double-clicking lstFiles.
		lstFiles_DoubleClick(lstFiles, New System.EventArgs())
	End Sub
	
	Private Sub lstHistory_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lstHistory.SelectedIndexChanged
		' Each change of selected run rebuilds lstFiles and the parallel Files and FileTypes
		' collections.
		LoadHistoryFiles()
	End Sub
	
	Private Sub GcmbDefaultStartDate_Change(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles GcmbDefaultStartDate.Change
		' UpdateContext runs so the offset spin box appears or hides for the chosen start-date
		' kind.
		UpdateContext()
		Modify = True
	End Sub
	
	Private Sub GcmbDefaultEndDate_Change(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles GcmbDefaultEndDate.Change
		UpdateContext()
		Modify = True
	End Sub
	
	Private Sub GSelPathLine_Change(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles GSelPathLine.Change
		Modify = True
	End Sub
	
	Private Sub chkAllowAutomatic_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkAllowAutomatic.CheckStateChanged
		Modify = True
	End Sub
	
	Private Sub txtArchivePath_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtArchivePath.TextChanged
		' History is reloaded only for an existing batch and only after load, since frmBatch_Load
		' sets this text itself.
		If Not GCreate And formLoaded Then
			Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
			LoadlstHistory()
			Me.Cursor = System.Windows.Forms.Cursors.Default
		End If
	End Sub
	
	Private Sub txtBatchPath_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtBatchPath.TextChanged
		UpdateContext()
		Modify = True
		
		' Long paths over 40 characters are shown in full as a tooltip; shorter ones clear the
		' tooltip.
		ToolTip1.SetToolTip(txtBatchPath, IIf(Len(txtBatchPath.Text) > 40, txtBatchPath.Text, ""))
	End Sub
	
	Private Sub mskCode_Change(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mskCode.Change
		UpdateContext()
		Modify = True
	End Sub
	
	Private Sub txtLabel_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtLabel.TextChanged
		UpdateContext()
		Modify = True
	End Sub
	
	Private Sub txtShellCmd_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtShellCmd.TextChanged
		Modify = True
	End Sub
	
	Private Sub GcmbTraceLevel_Change(ByVal Sender As Object, ByVal e As System.EventArgs) Handles GcmbTraceLevel.Change
		Modify = True
	End Sub
	
	Private Sub frmBatch_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		Dim sLocalArchivePath As String = ""
		
		' Kept False until all controls are filled, so the change events fired below neither
		' validate nor reload history.
		formLoaded = False
		GUI.GTDBGrid.SetFlatStyle(TDBGrid1)
		GUI.GTDBGrid.SetFlatStyle(List)
		
		LoadGcmbDefaultRunningDates()
		LoadGSelPathLine()
		' LoadMessage must come before the combo selections below, because it adds the items of
		' cmbBatchPath and cmbAppenFile that those selections index.
		LoadMessage()
		LoadCmbCulture()
		LoadCmbEncodingMode()
		
		oldTraceLevel = 0
		
		modifyExports = False
		nbList = 0
		
		GCreate = Batch.Code.Value = ""
		AllowUpd = GGlobal.GGEXPI.Cashier.Allow("SEUpdate")
		
		' With nbList 0 this sizes XTab to rows 0 to -1, an empty grid, before LoadGrid or cmdAdd
		' adds rows.
		Call XTab.Redim(0, nbList - 1, CCODE, NBCOL - 1)
		
		GcmbDefaultStartDate.BoundText = CStr(Batch.DefaultStartDate)
		GcmbDefaultEndDate.BoundText = CStr(Batch.DefaultEndDate)
		cmbAppenFile.SelectedIndex = IIf(Batch.AppendFile.Value, 0, 1)
		' A batch with no path line opens on the fixed-folder option, index 0.
		cmbBatchPath.SelectedIndex = IIf(Batch.BatchPathLine.Value = "", 0, 1)
		
		GcmbTraceLevel.BoundText = CStr(CShort(Batch.TraceLevel))
		
		updDefaultStartDateOffset.Value = CDec(Batch.DefaultStartDateOffset)
		updDefaultEndDateOffset.Value = CDec(Batch.DefaultEndDateOffset)
		
		If GCreate Then 'Creation
			lblCodeValue.Visible = False
			' A new batch takes the last folder chosen through cmdExploreArchive, or the local
			' path followed by \log\Export when no such setting exists.
			GGlobal.Config.ReadString("DefaultArchivePath", "Path", UpgradeSupport.GBasicGBGlobal_definst.GB.GLocalPath & "\log\Export", sLocalArchivePath, False)
			txtArchivePath.Text = sLocalArchivePath
		Else 'Modification
			LoadGrid()
			
			mskCode.Visible = False
			chkAllowAutomatic.CheckState = IIf(Batch.AllowAutomatic.Value, System.Windows.Forms.CheckState.Checked, System.Windows.Forms.CheckState.Unchecked)
			
			GSelPathLine.Code = Batch.BatchPathLine.Value
			lblCodeValue.Text = Batch.Code.Value
			txtLabel.Text = Batch.Label.Value
			txtBatchPath.Text = Batch.BatchPath.Value
			txtArchivePath.Text = Batch.ArchivePath.Value
			
			txtShellCmd.Text = Batch.ShellCmd.Value
			
			If Batch.CultureName.Value <> "" Then
				' IndexOf finds the installed culture that equals a CultureInfo built from the
				' stored name; if none matches, the result is -1 and no culture is selected.
				cmbCulture.SelectedIndex = cmbCulture.Items.IndexOf(New System.Globalization.CultureInfo(Batch.CultureName.Value))
			End If
			
			chkMailAlert.Checked = Batch.MailAlert.Value
			
		End If
		cmbEncodingMode.Text = Batch.EncodingMode.ToString
		
		
		'Mail advertising
		InitGrid()
		LoadList()
		
		formLoaded = True
		' The first real validation runs only now, once every control holds its loaded value.
		UpdateContext()
		
		' The loaded size becomes the smallest size the user can shrink the form to.
		Me.MinimumSize = Me.Size
		' Filling the controls above fired change handlers that set Modify, so it is reset to make
		' an unedited form close without a prompt.
		Modify = False
	End Sub
	
	''' <summary>
	''' Recomputes validity and the enabled and visible state of the controls from the current form
	''' state; it does nothing before load finishes.
	''' </summary>
	Private Sub UpdateContext()
		Dim bRes As Boolean
		
		bRes = True
		
		If formLoaded = False Then Exit Sub
		
		With UpgradeSupport.GUIGUIGlobal_definst.GU
			' Code is required only when creating, label and archive path always; IsFieldValid is
			' given each label control along with its condition.
			bRes = bRes And .IsFieldValid(Not (GCreate And mskCode.Text = ""), Me.lblCode)
			bRes = bRes And .IsFieldValid(txtLabel.Text <> "", Me.lblLabel)
			bRes = bRes And .IsFieldValid(txtArchivePath.Text <> "", Me.lblArchivePath)
		End With
		
		cmdOK.Enabled = bRes And AllowUpd
		
		' Run needs a saved batch, a label, an archive path, at least one export, and no export
		' added or removed since the form opened.
		cmdRun.Enabled = ((Not GCreate) Or (mskCode.Text <> "")) And (txtLabel.Text <> "") And (txtArchivePath.Text <> "") And (Not GCreate) And (nbList > 0) And (modifyExports = False)
		cmdDelete.Enabled = (nbList > 0) And AllowUpd
		cmdClear.Enabled = (lstHistory.Items.Count > 0) And AllowUpd
        cmdView.Enabled = lstHistory.Items.Count > 0

        ' The grid bookmark can be DBNull when no row is current; in that case Up and Down keep
        ' their previous state.
        If Not IsDBNull(List.Bookmark) Then
            ' Up needs a row above the current one and Down a row below, so with 3 rows bookmark 0
            ' allows only Down and bookmark 2 only Up.
            cmdUp.Enabled = (List.Bookmark > 0) And AllowUpd
            cmdDown.Enabled = (List.Bookmark < nbList - 1) And AllowUpd
        End If
		
		updDefaultStartDateOffset.Visible = DefaultStartDateOffsetVisible()
		lblDefaultStartDateOffset.Visible = DefaultStartDateOffsetVisible()
		' When the offset spin box shows, the combo shrinks by its width, its label width and 10
		' more, so the three fit in the width of txtShellCmd.
		GcmbDefaultStartDate.Width = IIf(DefaultStartDateOffsetVisible(), txtShellCmd.Width - updDefaultStartDateOffset.Width - lblDefaultStartDateOffset.Width - 10, txtShellCmd.Width)
		
		updDefaultEndDateOffset.Visible = DefaultEndDateOffsetVisible()
		lblDefaultEndDateOffset.Visible = DefaultEndDateOffsetVisible()
		GcmbDefaultEndDate.Width = IIf(DefaultEndDateOffsetVisible(), txtShellCmd.Width - updDefaultEndDateOffset.Width - lblDefaultEndDateOffset.Width - 10, txtShellCmd.Width)
		
		cmdAdd.Enabled = AllowUpd
		txtLabel.Enabled = AllowUpd
		GcmbTraceLevel.Enabled = AllowUpd
		cmdExploreArchive.Enabled = AllowUpd
		chkAllowAutomatic.Enabled = AllowUpd
		' Mail alert can only be switched on when at least one cashier row exists in the mail
		' grid.
		chkMailAlert.Enabled = AllowUpd And TDBGrid1.RowCount > 0
		cmbAppenFile.Enabled = AllowUpd
		txtBatchPath.Enabled = AllowUpd
		txtBatchPath.Visible = cmbBatchPath.SelectedIndex = 0
		cmdExploreBatchPath.Enabled = AllowUpd
		cmdExploreBatchPath.Visible = cmbBatchPath.SelectedIndex = 0
		lblBatchPathLine.Visible = cmbBatchPath.SelectedIndex = 0
		GSelPathLine.Enabled = AllowUpd
		GSelPathLine.Visible = cmbBatchPath.SelectedIndex = 1
		lblBatchLine.Visible = cmbBatchPath.SelectedIndex = 1
		cmbCulture.Enabled = AllowUpd
		cmbEncodingMode.Enabled = AllowUpd
		
		TDBGrid1.Enabled = AllowUpd And chkMailAlert.Checked
	End Sub
	
	''' <summary>
	''' The start offset applies to the tomorrow, last end of month and last N days kinds.
	''' </summary>
	Private Function DefaultStartDateOffsetVisible() As Boolean
		Select Case GcmbDefaultStartDate.BoundText
			Case CStr(GData.EDefaultRunningDate.EDRDTomorow) _
			, CStr(GData.EDefaultRunningDate.EDRDLastEndOfMonth)
				Return True
			Case CStr(GData.EDefaultRunningDate.EDRDLastDaysN)
				Return True
			Case Else
				Return False
		End Select
	End Function
	
	''' <summary>
	''' The end offset applies to last end of month and last N days; tomorrow cannot be chosen as an
	''' end date at all (see LoadGcmbDefaultRunningDates).
	''' </summary>
	Private Function DefaultEndDateOffsetVisible() As Boolean
		Select Case GcmbDefaultEndDate.BoundText
			Case CStr(GData.EDefaultRunningDate.EDRDLastEndOfMonth), CStr(GData.EDefaultRunningDate.EDRDLastDaysN)
				Return True
			Case Else
				Return False
		End Select
	End Function
	
	''' <summary>
	''' Appends one XTab row per export the batch finds, growing the array by one row each time;
	''' afterwards nbList equals the number of exports.
	''' </summary>
	Private Sub LoadGrid()
		Dim bRes As Boolean
		Dim Export As New GExport
		
		bRes = Batch.FindFirstExport(Export)
		Do While bRes
			Call XTab.Redim(0, nbList, CCODE, NBCOL - 1)
			Call FillRow(nbList, Export)
			nbList = nbList + 1
			bRes = Batch.FindNextExport(Export)
		Loop 
	End Sub
	
	''' <summary>
	''' Writes an export's code and label into row i of XTab; the grid shows the change after its
	''' next refresh.
	''' </summary>
	Private Sub FillRow(ByRef i As Short, ByRef Export As GExport)
		XTab.Value(i, CCODE) = Export.Code.Value
		XTab.Value(i, CLABEL) = Export.Label.Value
	End Sub
	
	Private Sub InitGrid()
		' Binding makes List display XTab, so row indexes and grid bookmarks refer to the same
		' rows.
		Call XTab.BindToGrid(List)
		List.Splits(0).DisplayColumns(CLABEL).AllowSizing = False
	End Sub
	
	''' <summary>
	''' Fills the mail tab: one row per cashier of the company who takes export mails, with this
	''' batch's MailConfig settings for them (never, until saved). The mail and result columns show
	''' the alert kinds by name.
	''' </summary>
	Private Sub LoadList()
		' Keyed by cashier code, so a cashier returned for both alert kinds appears only once, and
		' rows come out sorted by code.
		Dim Cashiers As New SortedList(Of String, GData.GCashier)
		Dim AlertType As GData.GCashier.EMailAdvertType
		Dim Mail As GMail
		Dim Row As Integer
		Dim Col As Short
		Dim Item As C1.Win.C1TrueDBGrid.ValueItem
		
		For Each AlertType In New GData.GCashier.EMailAdvertType() {GData.GCashier.EMailAdvertType.TEmail_Export_Success, GData.GCashier.EMailAdvertType.TEmail_Export_Error}
			For Each Cashier As GData.GCashier In UpgradeSupport.GDataGDGlobal_definst.GD.GetCashiersWithExportMailAlert(GGlobal.GGEXPI.Company.Code, AlertType)
				If Not Cashiers.ContainsKey(Cashier.Code.Value) Then Cashiers.Add(Cashier.Code.Value, Cashier)
			Next
		Next
		
		' Sized to the number of cashiers; with none the mail grid is empty and SaveMailSetting
		' saves nothing.
		Call XMail.Redim(0, Cashiers.Count - 1, CMCODE, CMRESULT)
		For Each Cashier As GData.GCashier In Cashiers.Values
			Mail = New GMail
			XMail.Value(Row, CMCODE) = Cashier.Code.Value
			XMail.Value(Row, CMNAME) = Cashier.Name.Value
			XMail.Value(Row, CMAIL) = CInt(GData.GCashier.EMailAdvertType.ENone)
			XMail.Value(Row, CMRESULT) = CInt(GData.GCashier.EMailAdvertType.ENone)
			' Saved settings are looked up only for a batch that already has a code; otherwise the
			' row keeps the none kind.
			If Batch.Code.Value <> "" AndAlso Mail.Find(GGlobal.GGEXPI.Company.Code, Batch.Code, Cashier.Code) Then
				XMail.Value(Row, CMAIL) = CInt(Mail.MailUsage)
				XMail.Value(Row, CMRESULT) = CInt(Mail.MailResult)
			End If
			Row = Row + 1
		Next
		
		For Col = CMAIL To CMRESULT
			With TDBGrid1.Columns(Col).ValueItems
				.Values.Clear()
				.Translate = True
				.Presentation = C1.Win.C1TrueDBGrid.PresentationEnum.ComboBox
				For Each AlertType In New GData.GCashier.EMailAdvertType() {GData.GCashier.EMailAdvertType.ENone, GData.GCashier.EMailAdvertType.TEmail_Export_Error, GData.GCashier.EMailAdvertType.TEmail_Export_Success, GData.GCashier.EMailAdvertType.EBoth}
					' Never, Error, OK and All follow each other in the messages, as the kinds above.
					Item = New C1.Win.C1TrueDBGrid.ValueItem
					Item.Value = CInt(AlertType)
					' The offset is the number of items added so far, so the third kind,
					' TEmail_Export_Success, gets ElblNever + 2, which is ElblOK.
					Item.DisplayValue = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmBatch, EfrmBatch.ElblNever + .Values.Count)
					.Values.Add(Item)
				Next
			End With
		Next Col
		Call XMail.BindToGrid(TDBGrid1)
	End Sub
	
	'*******************************************************************************
	' Name:     Sub cmdAdd_Click
	' Purpose:  Called when the user clicks the cmdAdd button.
	'           Start the filtered List.
	'*******************************************************************************
	Private Sub cmdAdd_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAdd.Click
		Dim bRes As Boolean
		Dim Export As New GExport
		Dim Code As New GBString
		Dim List As New frmExportList
		
		' The list dialog writes the chosen export code into this same GBString object; an empty
		' value afterwards means nothing was chosen.
		List.CodeSelected = Code
		List.GSelect = True
		List.ShowDialog()
		
		If Code.Value <> "" Then
			bRes = Export.Find(GGlobal.GGEXPI.Company.Code, Code)
			If bRes Then
				' An empty label is filled with the first added export's label.
				If txtLabel.Text = "" Then txtLabel.Text = Export.Label.Value
				
				nbList = nbList + 1
				If nbList <> 1 Then
					' Update commits any pending grid edit before XTab is resized; the new row is
					' inserted at index nbList - 1, the end of the list.
					Me.List.Update()
					XTab.Insert(1, nbList - 1)
				Else
					' The first row comes from a redimension instead, because the array holds no
					' rows to insert after.
					Call XTab.Redim(0, nbList - 1, CCODE, NBCOL - 1)
				End If
				
				FillRow(nbList - 1, Export)
				
				' The new row becomes current; with two existing rows, nbList becomes 3 and the
				' bookmark moves to row 2.
				Me.List.Bookmark = nbList - 1
				Me.List.Refresh()
				UpdateContext()
				
				Modify = True
				modifyExports = True
			End If
		End If
	End Sub
	
	'*******************************************************************************
	' Name:     Sub CmdDelete_Click
	' Purpose:  Called when the user clicks the cmdDelete button.
	'*******************************************************************************
	Private Sub CmdDelete_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDelete.Click
		' Removes the current grid row from XTab and moves the selection to the row above it.
		Dim LastBookmark As Integer
		
		On Error GoTo Failed
		
		LastBookmark = List.Bookmark
		nbList = nbList - 1
		If nbList <> 0 Then Me.List.Update()
		XTab.Delete(1, LastBookmark)
		
		If nbList > 0 Then
			' Deleting row 2 of 3 selects row 1, and deleting row 0 keeps row 0 selected.
			If LastBookmark > 0 Then
				List.Bookmark = LastBookmark - 1
			Else
				List.Bookmark = 0
			End If
		End If
		List.Refresh()
		
		UpdateContext()
		
		Modify = True
		modifyExports = True
		Exit Sub
		
' Any runtime error in the handler jumps here and leaves it without updating the context or the
' modify flags.
Failed: 
	End Sub
	
	Private Sub List_RowColChange(ByVal eventSender As System.Object, ByVal eventArgs As C1.Win.C1TrueDBGrid.RowColChangeEventArgs) Handles List.RowColChange
		UpdateContext()
	End Sub
	
	Private Sub List_DblClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles List.DoubleClick
		Dim Export As New GExport
		Dim bRes As Boolean
		Dim Code As New GBString
		
		If nbList > 0 Then
			Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
			
			' Opens the current export's record and then rewrites the row from the Export object,
			' so a changed label shows in the grid.
			Code.Value = XTab.Value(List.Bookmark, CCODE)
			bRes = Export.Find(GGlobal.GGEXPI.Company.Code, Code)
			If bRes Then
				Export.Show((Me))
				FillRow(List.Bookmark, Export)
			End If
			
			Me.Cursor = System.Windows.Forms.Cursors.Default
			
			' An error is shown only when the export is not found.
			If Not bRes Then GUI.GErrorMessage.Display(GGlobal.GGEXPI.Error, True, "", "", Nothing)
		End If
	End Sub
	
	''' <summary>
	''' Swaps the current row with the one below and keeps the same export selected; UpdateContext
	''' disables this button on the last row.
	''' </summary>
	Private Sub cmdDown_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDown.Click
		Dim lineA As Short
		Dim lineB As Short
		
		lineA = List.Bookmark
		lineB = lineA + 1
		
		Call Permut(lineA, lineB)
		List.Bookmark = lineA + 1
		List.Refresh()
		
		Modify = True
	End Sub
	
	''' <summary>
	''' Swaps the current row with the one above; this button is disabled on row 0.
	''' </summary>
	Private Sub cmdUp_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdUp.Click
		Dim lineA As Short
		Dim lineB As Short
		
		lineA = List.Bookmark
		lineB = lineA - 1
		
		Call Permut(lineB, lineA)
		List.Bookmark = lineA - 1
		List.Refresh()
		
		Modify = True
	End Sub
	
	''' <summary>
	''' Exchanges the code and the label of two XTab rows.
	''' </summary>
	Private Sub Permut(ByRef lineA As Short, ByRef lineB As Short)
		Dim inter As String
		
		inter = XTab.Value(lineA, CCODE)
		XTab.Value(lineA, CCODE) = XTab.Value(lineB, CCODE)
		XTab.Value(lineB, CCODE) = inter
		
		inter = XTab.Value(lineA, CLABEL)
		XTab.Value(lineA, CLABEL) = XTab.Value(lineB, CLABEL)
		XTab.Value(lineB, CLABEL) = inter
	End Sub
	
	Private Sub LoadGcmbDefaultRunningDates()
		GcmbDefaultStartDate.DatabaseName = GGlobal.GGEXPI.MMessage.Source
		GcmbDefaultStartDate.Language = UpgradeSupport.GBasicGBGlobal_definst.GB.Language
		GcmbDefaultStartDate.Domain = CStr(GData.EMessageDomain.EMDStartDate)
		
		' The end-date combo reads the same message domain as the start date but excludes the
		' tomorrow kind through this SQL filter fragment.
		GcmbDefaultEndDate.CodeLimit = "Code NOT IN (" & CStr(GData.EDefaultRunningDate.EDRDTomorow) & ")"
		GcmbDefaultEndDate.DatabaseName = GGlobal.GGEXPI.MMessage.Source
		GcmbDefaultEndDate.Language = UpgradeSupport.GBasicGBGlobal_definst.GB.Language
		GcmbDefaultEndDate.Domain = CStr(GData.EMessageDomain.EMDStartDate)
		
		GcmbTraceLevel.DatabaseName = GGlobal.GGEXPI.MMessage.Source
		GcmbTraceLevel.Language = UpgradeSupport.GBasicGBGlobal_definst.GB.Language
		GcmbTraceLevel.Domain = CStr(GData.EMessageDomain.EMDTraceLevel)
	End Sub
	
	''' <summary>
	''' Lists past runs of this batch from subfolders of the archive path named with the batch code,
	''' a dash and 14 digits.
	''' </summary>
	Private Sub LoadlstHistory()
		lstFiles.Items.Clear()
		lstHistory.Items.Clear()
		
		Dim runList As New System.Collections.Generic.List(Of String)
		
		If System.IO.Directory.Exists(txtArchivePath.Text) Then
			' The wildcard also matches other names that start with the code and a dash, so the
			' regular expression below keeps only folders whose suffix is exactly 14 digits.
			Dim directories As String() = System.IO.Directory.GetDirectories(txtArchivePath.Text, Batch.Code.Value & "-*")
			For Each directory As String In directories
				Dim directoryInfo As New System.IO.DirectoryInfo(directory)
				
				Dim regex As New System.Text.RegularExpressions.Regex("^" & Batch.Code.Value & "-([0-9]{14})$")
				If (regex.IsMatch(directoryInfo.Name)) Then
					' Only the digits are kept; for code ABC, the folder ABC- followed by 14
					' digits yields those 14 digits.
					runList.Add(directoryInfo.Name.Substring(Batch.Code.Value.Length + 1))
				End If
			Next 
			
			' Entries are shown in the reverse of the order the folders were returned.
			runList.Reverse()
			
			For Each run As String In runList
				lstHistory.Items.Add(GGlobal.MBatch.DirToDate(run, Space(3)))
			Next 
			
			If lstHistory.Items.Count > 0 Then
				' Selecting the first entry fires lstHistory_SelectedIndexChanged, which fills
				' lstFiles for that run.
				lstHistory.SetSelected(0, True)
			End If
		End If
	End Sub
	
	Private Sub LoadHistoryFiles()
		Dim Dir As String
		
		lstFiles.Items.Clear()
		Files = New GCollectionString
		FileTypes = New GCollectionInteger
		
		' The displayed entry is turned back into the digit folder suffix, from which the run
		' folder path is rebuilt.
		Dir = GGlobal.MBatch.DateToDir(Microsoft.VisualBasic.Compatibility.VB6.GetItemString(lstHistory, lstHistory.SelectedIndex))
		
		' Each of the three files is listed only if it exists, always in the order Batch, Trace,
		' Summary, and Files and FileTypes get the same order.
		If FileSystem.Dir(txtArchivePath.Text & "\" & Batch.Code.Value & "-" & Dir & "\Batch.txt", FileAttribute.Normal) <> "" Then
			FileTypes.Add(GDeclaration.EFileType.EFTBatch)
			Files.Add(txtArchivePath.Text & "\" & Batch.Code.Value & "-" & Dir & "\Batch.txt")
			lstFiles.Items.Add(BatchFileMessage)
		End If
		
		If FileSystem.Dir(txtArchivePath.Text & "\" & Batch.Code.Value & "-" & Dir & "\Trace.txt", FileAttribute.Normal) <> "" Then
			FileTypes.Add(GDeclaration.EFileType.EFTTrace)
			Files.Add(txtArchivePath.Text & "\" & Batch.Code.Value & "-" & Dir & "\Trace.txt")
			lstFiles.Items.Add(TraceFileMessage)
		End If
		
		If FileSystem.Dir(txtArchivePath.Text & "\" & Batch.Code.Value & "-" & Dir & "\Summary.txt", FileAttribute.Normal) <> "" Then
			FileTypes.Add(GDeclaration.EFileType.EFTSummary)
			Files.Add(txtArchivePath.Text & "\" & Batch.Code.Value & "-" & Dir & "\Summary.txt")
			lstFiles.Items.Add(SummaryFileMessage)
		End If
		
		If lstFiles.Items.Count > 0 Then
			lstFiles.SetSelected(0, True)
		End If
		
		' View and Clear follow the files of the selected run, not only the number of runs.
		cmdView.Enabled = (lstFiles.Items.Count > 0)
		cmdClear.Enabled = (lstFiles.Items.Count > 0) And AllowUpd
	End Sub
	
	Private Sub SSTab_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles SSTab.SelectedIndexChanged
        ' Static, so the history is loaded only on the first visit to the archive tab; later
        ' refreshes come from path changes, Clear and Run.
        Static Archive As Boolean
        If Not Archive Then
            If SSTab.SelectedTab Is TabPage3 Then
                LoadlstHistory()
                Archive = True
            End If
        End If
    End Sub
	
	Private Sub GSelPathLine_ButtonClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles GSelPathLine.ButtonClick
		Dim Code As New GBString
		Dim List As New frmLineList
		
		' The dialog writes the chosen line code into this GBString and is filtered to file-path
		' lines only.
		List.CodeSelected = Code
		List.TypeExpFilter = GDeclaration.EExportType.EETFilePath
		List.GSelect = True
		List.ShowDialog()
		
		' The selector query is set again after the dialog, so lines changed there appear in
		' GSelPathLine.
		LoadGSelPathLine()
		
		If Code.Value <> "" Then
			GSelPathLine.Code = Trim(Code.Value)
			Modify = True
		End If
	End Sub
	
	Private Sub LoadGSelPathLine()
		Dim S As String
		
		' Code and label are trimmed, and the label column joins code and label with a space.
		S = "SELECT ltrim(rtrim(Code)) as SCode, " _
		 & "ltrim(rtrim(Code)) + ' ' + ltrim(rtrim(Label)) as SLabel"
		' Only file-path lines of the current company are offered.
		S = S & " FROM Line WHERE CompanyCode" & GGlobal.GGEXPI.Company.Code.VBtoSQLEgal
		S = S & " AND TypeExp=" & CStr(GDeclaration.EExportType.EETFilePath)
		
		GSelPathLine.DSN = GGlobal.GGEXPI.DSN
		GSelPathLine.SQL = S
		GSelPathLine.CodeField = "SCode"
		GSelPathLine.LabelField = "SLabel"
	End Sub
	
	Private Sub frmBatch_Closing(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
		' Users without update rights, or with no changes, close without a prompt; answering No to
		' the prompt cancels the close.
		If Modify And AllowUpd Then
			If GUI.GMessageBox.Display(GUI.GDeclaration.ETypeMessageBox.EAllowCancel) = MsgBoxResult.No Then
				e.Cancel = True
				Exit Sub
			End If
		End If
		
		' These connections are closed only when the close goes ahead.
		GSelPathLine.GConnectClose()
		GcmbDefaultStartDate.GConnectClose()
		GcmbDefaultEndDate.GConnectClose()
		GcmbTraceLevel.GConnectClose()
		
		cmbCulture.Dispose()
	End Sub
	
	Private Sub CmbCulture_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbCulture.SelectedIndexChanged
		Modify = True
	End Sub
	
	Private Sub LoadCmbCulture()
		' Each item is a CultureInfo object, so the combo shows its default text, and FillBatch
		' reads its name.
		Dim cultures() As System.Globalization.CultureInfo = System.Globalization.CultureInfo.GetCultures(System.Globalization.CultureTypes.InstalledWin32Cultures)
		Dim ci As System.Globalization.CultureInfo
		For Each ci In cultures
			cmbCulture.Items.Add(ci)
		Next 
	End Sub
	
	Private Sub LoadCmbEncodingMode()
		cmbEncodingMode.Items.Clear()
		' The combo lists the enum member names, which FillBatch parses back with [Enum].Parse.
		For Each name As String In [Enum].GetNames(GetType(GDeclaration.EEncodingMode))
			cmbEncodingMode.Items.Add(name)
		Next
	End Sub
	
	Private Sub cmbBatchPath_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbBatchPath.SelectedIndexChanged
		Modify = True
		UpdateContext()
	End Sub
	
	Private Sub cmbAppenFile_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbAppenFile.SelectedIndexChanged
		Modify = True
		UpdateContext()
	End Sub
	
	Private Sub updDefaultStartDateOffset_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles updDefaultStartDateOffset.ValueChanged, updDefaultEndDateOffset.ValueChanged
		Modify = True
	End Sub
	
	Private Sub cmdEncodingMode_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbEncodingMode.SelectedIndexChanged
		Modify = True
	End Sub
	
	Private Sub chkAllowAutomatic_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkAllowAutomatic.CheckedChanged
		' Turning off automatic runs also turns off mail alerts.
		If Not chkAllowAutomatic.Checked Then
			If chkMailAlert.Checked Then chkMailAlert.Checked = False
		End If
		Modify = True
		UpdateContext()
	End Sub
	
	Private Sub chkMailAlert_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkMailAlert.CheckedChanged
		Modify = True
		UpdateContext()
	End Sub
	
	Private Sub TDBGrid1_AfterColUpdate(ByVal sender As System.Object, ByVal e As C1.Win.C1TrueDBGrid.ColEventArgs) Handles TDBGrid1.AfterColUpdate
		' The grid is bound to XMail, so the bookmark is the XMail row of the edited cell.
		Dim bkmk As Integer = TDBGrid1.Bookmark
		
		' Only the mail and result columns are copied back to XMail. The code and name columns are
		' never written back.
		If e.ColIndex = CMAIL Then
			XMail.Value(bkmk, e.ColIndex) = TDBGrid1.Columns(e.ColIndex).Value
		End If
		
		If e.ColIndex = CMRESULT Then
			XMail.Value(bkmk, e.ColIndex) = TDBGrid1.Columns(e.ColIndex).Value
		End If
		
		Modify = True
	End Sub
	
	''' <summary>
	''' Writes one GMail record per XMail row for this batch and stops at the first failed save,
	''' setting mailSaveOK to False.
	''' </summary>
	Private Sub SaveMailSetting()
		Dim iIndex As Integer
		mailSaveOK = True
		' An empty XMail, bounds 0 to -1, runs no iteration and leaves mailSaveOK True.
		For iIndex = XMail.LowerBound(1) To XMail.UpperBound(1)
			
			Dim Mail As New GMail
			
			Mail.CompanyCode.Value = GGlobal.GGEXPI.Company.Code.Value
			' Uses the batch code, which cmdOK_Click sets from mskCode before calling this when a
			' batch is being created.
			Mail.ExportCode.Value = Batch.Code.Value
			Mail.UserCode.Value = XMail.Value(iIndex, CMCODE)
			Mail.MailUsage = XMail.Value(iIndex, CMAIL)
			Mail.MailResult = XMail.Value(iIndex, CMRESULT)
			
			If Not Mail.Save(False) Then
				mailSaveOK = False
				Exit For
			End If
		Next 
	End Sub
End Class
