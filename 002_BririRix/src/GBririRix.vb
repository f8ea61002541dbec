' Sets up the library and exposes its dialogs. The constructor builds every shared manager and
' file object in GGlobal and registers the instance as GGEXPI. Init must run after that: it starts
' the dependent libraries, loads the INI file and opens the message, main and work databases. Init
' stops at the first step that fails and reports database failures through ErrorInitMessage.
' ConnectDBUnderCompany then opens the account and invoicing libraries for the cashier's company,
' and the Show methods open modal list forms.
Imports GData.GCashier

Imports GBasic.GDeclaration.EDBDriverType
Imports GBasic.GError
Imports GBasic


Public Class GBririRix
    ''' <summary>
    ''' Points at the library-wide error object once Init has run, replacing the one the constructor
    ''' creates.
    ''' </summary>
    Public [Error] As GError
    Public Cashier As GData.GCashier
    Public Company As GData.GCompany
    Friend DSN As String
    Friend WDSN As String ' Work database name
    Public MMessage As GMMessage
    ''' <summary>
    ''' Gives the driver type of the main database, or the enum's default value while MDB has not
    ''' been created.
    ''' </summary>
    Public ReadOnly Property BaseType() As GBasic.GDeclaration.EDBDriverType
        Get
            If Not MDB Is Nothing Then BaseType = MDB.BaseType
        End Get
    End Property
    ''' <summary>
    ''' Each step runs only if every earlier one returned True, so the result turns False at the
    ''' first failure and later libraries and databases stay unopened. Automatic is copied into
    ''' GGlobal before anything starts.
    ''' </summary>
    Public Function Init(ByRef Automatic As Boolean) As Boolean

        Dim MessageDSN As String = ""
        Dim GDsn As New GDsn

        GGlobal.Automatic = Automatic

        ' initialize of the library
        Init = GGPLApplication_definst.Init
        If Init Then Init = GUIGUIGlobal_definst.GU.Init()
        If Init Then Init = GDataGDGlobal_definst.GD.Init
        If Init Then Init = GCardGCGlobal_definst.GC.Init
        If Init Then Init = GSDControlGSDGlobal_definst.GGSDC.Init()
        If Init Then Init = GUIGeskiGUIGlobal_definst.GUG.Init

        ' Take the configuration file
        If Init Then GGlobal.Config.Init(GBasicGBGlobal_definst.GB.GPath & "\INI\BririRix.ini")

        ' This assignment happens whether or not the libraries started, so Error is replaced even
        ' after a failure.
        [Error] = GBasicGBGlobal_definst.GB.Error

        ' take the message DSN and configure the GMessage object
        If Init Then
            Init = Config.ReadString("Database", "Message", "", MessageDSN, False)
            ' The name read from the INI file is taken as relative to the G7Path folder.
            MessageDSN = GBasicGBGlobal_definst.GB.G7Path & "\" & MessageDSN
            If Init Then Init = MMessage.Init(MessageDSN)
            If Not Init Then GBasicGBGlobal_definst.GB.ErrorInitMessage(MessageForInit(EInitMessages.EIM_Message) & " GExport", Me.GetType.Name, System.Reflection.MethodInfo.GetCurrentMethod.Name, "")
        End If


        If Init Then
            Init = Config.ReadString("Database", "BririRix", "", DSN, False)
            If Init Then
                Init = GGlobal.MDB.Init(DSN)
                If Not Init Then GBasicGBGlobal_definst.GB.ErrorInitMessage(MessageForInit(EInitMessages.EIM_DB) & " GExport.mdb", Me.GetType.Name, System.Reflection.MethodInfo.GetCurrentMethod.Name, "")
            End If
        End If

        If Init Then
            Init = Config.ReadString("WorkDatabase", "GReportExport", "", WDSN, False)
            If Init Then Init = GGlobal.WMDB.Init(WDSN)
            If Not Init Then GBasicGBGlobal_definst.GB.ErrorInitMessage(MessageForInit(EInitMessages.EIM_DB) & " " & WDSN, Me.GetType.Name, System.Reflection.MethodInfo.GetCurrentMethod.Name, "")

        End If

        ' Initiatisation de variable globale
        If Init Then
            GGlobal.MRefInfo.InitRefInfo()
            GGlobal.MRefCriteria.InitRefCriteria()
        End If

        ' End initiatisation de variable globale

    End Function
    ''' <summary>
    ''' Cashier.CompanyCode must be set first. Invoicing is started only if the account library
    ''' started.
    ''' </summary>
    Public Function ConnectDBUnderCompany() As Boolean

        '***********************
        '  Gaccount
        '***********************
        ConnectDBUnderCompany = GAccountGAGlobal_definst.GA.Init(Cashier.CompanyCode)

        '***********************
        '  GInvoicing
        '***********************
        If ConnectDBUnderCompany Then
            ConnectDBUnderCompany = GInvoicingGIGlobal_definst.GI.Init(Cashier.CompanyCode)
        End If

    End Function

    Public Sub ShowWizard()



    End Sub
    Public Sub ShowBatchList()
        Dim frmBatchList As New frmBatchList
        frmBatchList.ShowDialog()

    End Sub

    Public Sub ShowExportList()
        Dim frmExportList As New frmExportList
        frmExportList.ShowDialog()
    End Sub
    Public Sub ShowTableExpList()
        Dim frmTableExpList As New frmTableExpList
        frmTableExpList.ShowDialog()

    End Sub
    Public Sub ShowTranslationList()

        Dim frmTranslationList As New frmTranslationList
        frmTranslationList.ShowDialog()
    End Sub
    Public Sub ShowLimitList()

        Dim frmLimitList As New frmLimitList
        frmLimitList.ShowDialog()
    End Sub
    Public Sub ShowNumCounterList()

        Dim frmNumCounterList As New frmNumCounterList
        frmNumCounterList.ShowDialog()
    End Sub
    Public Sub ShowLineList()

        Dim frmLineList As New frmLineList
        frmLineList.ShowDialog()
    End Sub


    ''' <summary>
    ''' The Batch argument goes to MBatch, which fills fresh StartDate and EndDate objects. These
    ''' are then stretched so the range begins at the start of its first day and ends at the end of
    ''' its last one.
    ''' </summary>
    Public Sub SetDefaultRunningDates(ByRef Batch As GBatch)
        MBatch.StartDate = New GBasic.GBDate
        MBatch.EndDate = New GBasic.GBDate

        MBatch.SetDefaultRunningDates(Batch)
        MBatch.StartDate.Value = MBatch.StartDate.StartOfDay
        MBatch.EndDate.Value = MBatch.EndDate.EndOfDay
    End Sub

    ''' <summary>
    ''' Init depends on this running first, because Config, MMessage, MDB and WMDB must exist before
    ''' it reads the INI file and opens databases. Setting GGEXPI makes this instance the one whose
    ''' Error and Company the GGlobal functions use, so a second instance takes over the shared
    ''' state.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()
        [Error] = New GError

        GGlobal.Config = New GConfig
        GGlobal.MMessage = New GMMessage
        ' The class field and GGlobal.MMessage refer to the same object, so configuring one in
        ' Init configures both.
        MMessage = GGlobal.MMessage
        GGlobal.MDB = New GMDB
        GGlobal.WMDB = New GMDB
        GGlobal.GGEXPI = Me

        GGlobal.MBatch = New GMBatch

        GGlobal.MExport = New GMExport
        GGlobal.MTableExp = New GMTableExp
        GGlobal.MRefInfo = New GMRefInfo
        GGlobal.MRefCriteria = New GMRefCriteria
        GGlobal.MLine = New GMLine
        GGlobal.MColExp = New GMColExp
        GGlobal.MTranslation = New GMTranslation
        GGlobal.MTranslationItem = New GMTranslationItem
        GGlobal.MLimit = New GMLimit

        GGlobal.MLimitCriteria = New GMLimitCriteria
        GGlobal.MNumCounter = New GMNumCounter

        GGlobal.BatchFile = New GFileExp
        GGlobal.TraceFile = New GFileExp
        GGlobal.SummaryFile = New GFileExp
    End Sub

    Public Sub New()
        MyBase.New()
        ' Cashier and Company are created before the shared state, so they exist as soon as GGEXPI
        ' points here.
        Cashier = New GData.GCashier
        Company = New GData.GCompany
        Class_Initialize_Renamed()
    End Sub


End Class
