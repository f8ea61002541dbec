''' <summary>
''' Holds one batch definition as wrapped fields (company, code, paths, default date rules,
''' encoding, culture, alerts) and hands itself to shared managers in GGlobal for every persistence,
''' run and lookup operation, so it holds no database or run logic of its own. The constructor seeds
''' the date defaults before any caller sees the object. Exports belonging to the batch are walked
''' with FindFirstExport then FindNextExport, which NeedDates relies on to decide whether the run
''' must ask for dates. Show opens the edit form bound to this instance.
''' </summary>
Public Class GBatch
	
	' Properties
	
    Private mvarCompanyCode As New GBasic.GBString 'local copy
    Private mvarCode As New GBasic.GBString 'local copy
    Private mvarLabel As New GBasic.GBString 'local copy
    Private mvarBatchPath As New GBasic.GBString 'local copy
    Private mvarAppendFile As New GBasic.GBBoolean 'local copy
    Private mvarAllowAutomatic As New GBasic.GBBoolean 'local copy
    ''' <summary>
    ''' Held as a Byte while the property exposes ETraceLevel, so the enum value is narrowed on
    ''' store and widened on read.
    ''' </summary>
    Private mvarTraceLevel As Byte 'local copy
    Private mvarArchivePath As New GBasic.GBString 'local copy
    Private mvarLastEndDate As New GBasic.GBDate 'local copy
    Private mvarBatchPathLine As New GBasic.GBString 'local copy
    ''' <summary>
    ''' Start and end defaults are stored as Byte behind EDefaultRunningDate properties, the same
    ''' way as the trace level.
    ''' </summary>
    Private mvarDefaultStartDate As Byte 'local copy
    Private mvarDefaultEndDate As Byte 'local copy
    Private mvarDefaultStartDateOffset As Integer  'local copy
    Private mvarDefaultEndDateOffset As Integer  'local copy
    Private mvarShellCmd As New GBasic.GBString
    Private mvarCultureName As New GBasic.GBString
    ''' <summary>
    ''' Defaults to ANSI when a batch is created.
    ''' </summary>
    Private mvarEncodingMode As GDeclaration.EEncodingMode = GDeclaration.EEncodingMode.ANSI
    Private mvarMailAlert As New GBasic.GBBoolean

    Public Property MailAlert() As GBasic.GBBoolean
        Get
            MailAlert = mvarMailAlert
        End Get
        Set(ByVal Value As GBasic.GBBoolean)
            mvarMailAlert = Value
        End Set
    End Property
	
	Public Property DefaultStartDateOffset() As Integer
		Get
			DefaultStartDateOffset = mvarDefaultStartDateOffset
		End Get
		Set(ByVal Value As Integer)
			mvarDefaultStartDateOffset = Value
		End Set
	End Property
	
	Public Property DefaultEndDateOffset() As Integer
		Get
			DefaultEndDateOffset = mvarDefaultEndDateOffset
		End Get
		Set(ByVal Value As Integer)
			mvarDefaultEndDateOffset = Value
		End Set
	End Property
	
	Public Property DefaultStartDate() As GDeclaration.EDefaultRunningDate
		Get
			DefaultStartDate = mvarDefaultStartDate
		End Get
		Set(ByVal Value As GDeclaration.EDefaultRunningDate)
			mvarDefaultStartDate = Value
		End Set
	End Property
	
	Public Property DefaultEndDate() As GDeclaration.EDefaultRunningDate
		Get
			DefaultEndDate = mvarDefaultEndDate
		End Get
		Set(ByVal Value As GDeclaration.EDefaultRunningDate)
			mvarDefaultEndDate = Value
		End Set
	End Property
	
	Public Property BatchPathLine() As GBasic.GBString
		Get
			BatchPathLine = mvarBatchPathLine
		End Get
		Set(ByVal Value As GBasic.GBString)
			mvarBatchPathLine = Value
		End Set
	End Property
	
	
	Public Property CompanyCode() As GBasic.GBString
		Get
			CompanyCode = mvarCompanyCode
		End Get
		Set(ByVal Value As GBasic.GBString)
			mvarCompanyCode = Value
		End Set
    End Property
	
	Public Property Code() As GBasic.GBString
		Get
			Code = mvarCode
		End Get
		Set(ByVal Value As GBasic.GBString)
            ' Copies the text into the field's own GBString instead of replacing the reference,
            ' unlike most setters here, which store the caller's object itself so later edits to
            ' it show through this property.
            mvarCode.Value = Value.Value
		End Set
    End Property
	
	Public Property Label() As GBasic.GBString
		Get
			Label = mvarLabel
		End Get
		Set(ByVal Value As GBasic.GBString)
            ' Same copy-into-existing-object rule as Code.
            mvarLabel.Value = Value.Value
		End Set
    End Property
	
	Public Property BatchPath() As GBasic.GBString
		Get
			BatchPath = mvarBatchPath
		End Get
		Set(ByVal Value As GBasic.GBString)
			mvarBatchPath = Value
		End Set
    End Property
	
	Public Property AppendFile() As GBasic.GBBoolean
		Get
			AppendFile = mvarAppendFile
		End Get
		Set(ByVal Value As GBasic.GBBoolean)
			mvarAppendFile = Value
		End Set
    End Property
	
	Public Property AllowAutomatic() As GBasic.GBBoolean
		Get
			AllowAutomatic = mvarAllowAutomatic
		End Get
		Set(ByVal Value As GBasic.GBBoolean)
			mvarAllowAutomatic = Value
		End Set
	End Property
	
	Public Property TraceLevel() As GDeclaration.ETraceLevel
		Get
			TraceLevel = mvarTraceLevel
		End Get
		Set(ByVal Value As GDeclaration.ETraceLevel)
			mvarTraceLevel = Value
		End Set
	End Property
	
	Public Property ArchivePath() As GBasic.GBString
		Get
			ArchivePath = mvarArchivePath
		End Get
		Set(ByVal Value As GBasic.GBString)
			mvarArchivePath = Value
		End Set
    End Property
	
	Public Property LastEndDate() As GBasic.GBDate
		Get
			LastEndDate = mvarLastEndDate
		End Get
		Set(ByVal Value As GBasic.GBDate)
			mvarLastEndDate = Value
		End Set
	End Property
	
	Public Property ShellCmd() As GBasic.GBString
		Get
			ShellCmd = mvarShellCmd
		End Get
		Set(ByVal Value As GBasic.GBString)
			mvarShellCmd = Value
    End Set
    End Property
    Public Property EncodingMode() As GDeclaration.EEncodingMode
        Get
            EncodingMode = mvarEncodingMode
        End Get
        Set(ByVal Value As GDeclaration.EEncodingMode)
            mvarEncodingMode = Value
        End Set
    End Property
    Public Property CultureName() As GBasic.GBString
        Get
            CultureName = mvarCultureName
        End Get
        Set(ByVal Value As GBasic.GBString)
            mvarCultureName = Value
        End Set
    End Property
	
	
	''' <summary>
	''' Gives a new batch a null last end date, starts the default period at that last end date and
	''' ends it at the current date, and turns off file appending.
	''' </summary>
	Private Sub Class_Initialize_Renamed()
		mvarLastEndDate.SetDateNull()
		mvarDefaultStartDate = GDeclaration.EDefaultRunningDate.EDRDLastEndDate
		mvarDefaultEndDate = GDeclaration.EDefaultRunningDate.EDRDCurrentDate
		mvarAppendFile.Value = False
	End Sub
    Public Sub New()
        MyBase.New()
        ' Runs after the base constructor so every instance, however created, starts with these
        ' defaults.
        Class_Initialize_Renamed()
    End Sub


	
    Public Function Run() As Boolean
        ' Delegates the whole run to the shared batch manager, passing this instance; the Boolean
        ' result is what frmWorking uses to show success or failure.
        Run = GGlobal.MBatch.Run(Me)
	End Function
	
	''' <summary>
	''' GCommit is passed by reference, so the manager can both read and change the caller's commit
	''' flag; the same holds for Update and Delete.
	''' </summary>
	Public Function AddNew(ByRef GCommit As Boolean) As Boolean
		AddNew = GGlobal.MBatch.AddNew(Me, GCommit)
	End Function
	
	Public Function Update(ByRef GCommit As Boolean) As Boolean
		Update = GGlobal.MBatch.Update(Me, GCommit)
	End Function
	
	Public Function Delete(ByRef GCommit As Boolean) As Boolean
		Delete = GGlobal.MBatch.Delete(Me, GCommit)
    End Function
    ''' <summary>
    ''' Prefixes each line with the localized object name, the batch code and a dash, then writes it
    ''' at batch trace level; for code B1 and s "start" the line reads "&lt;object name&gt; B1 -
    ''' start".
    ''' </summary>
    Public Sub Trace(ByRef s As String)
        Call GGlobal.TraceFile.TraceLine(GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDObjectNames, GDeclaration.EObjectName.EONBatch) & " " & mvarCode.Value & " - " & s, GDeclaration.ETraceLevel.ETLBatch)
    End Sub
	
    ''' <summary>
    ''' Starts an export walk for this batch and fills Export with the first match; must precede
    ''' FindNextExport.
    ''' </summary>
    Public Function FindFirstExport(ByRef Export As GExport) As Boolean
        FindFirstExport = GGlobal.MExport.FindFirstExportFromBatch(Me, Export)
	End Function
	
    ''' <summary>
    ''' Only the export is passed, so the position of the walk is kept by MExport between calls.
    ''' </summary>
    Public Function FindNextExport(ByRef Export As GExport) As Boolean
        FindNextExport = GGlobal.MExport.FindNextExportFromBatch(Export)
	End Function
	
    ''' <summary>
    ''' Loads the matching batch into this instance rather than returning a new object.
    ''' </summary>
    Public Function Find(ByVal CompanyCode As GBasic.GBString, ByVal Code As GBasic.GBString) As Boolean
        Find = GGlobal.MBatch.Find(CompanyCode, Code, Me)
	End Function
	
    Public Sub Show()
        Dim frmBatch As frmBatch

        frmBatch = New frmBatch

        frmBatch.Batch = Me
        ' Modal: returns only after the edit form closes.
        frmBatch.ShowDialog()

    End Sub

    Public Sub Show(ByVal frmMain As System.Windows.Forms.Form)

        Dim myFrmMainTopPos As Integer
        myFrmMainTopPos = frmMain.Top
        ' Moves the main form far off screen while the modal edit form is open, then restores its
        ' saved Top afterwards.
        frmMain.Top = -500000
        Show()
        frmMain.Top = myFrmMainTopPos

    End Sub
	
    Public Function NeedDates() As Boolean
        Dim ExportTest As GExport
        ' A fresh GExport is used as the cursor object that the find calls refill on each step.
        ExportTest = New GExport
        ' Run the batch do not move on to next Export if dates are needed
        ' It is possible that the StartDate and EndDate are accepted at the Export level
        If FindFirstExport(ExportTest) Then
            ' Stops at the first export needing dates; if there are no exports or none need them,
            ' the result stays at its default False.
            Do
                If ExportTest.NeedDates() Then
                    ' Close all result file as this may be opened in MBatch.Run
                    GGlobal.MExport.CloseAllResults()
                    NeedDates = True
                    Exit Do
                End If
            Loop While FindNextExport(ExportTest)
        End If
    End Function
End Class
