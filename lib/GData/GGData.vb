''' <summary>
''' The main database (DSN GData): the company's reference data that the sale, accounting,
''' export and import programs read. Init opens it and reads its configuration (GDConfig, main
''' and second currency); Connect checks a user's password; the Find members fill the data
''' objects. A failure is answered by False (or Nothing) and described in Error.
''' </summary>
Partial Public Class GGData
    Private Const MessageSource As String = "GMGData"

    Private ReadOnly mMDB As New GBasic.GMDB
    Private mDSN As String = "GData"

    ''' <summary>The last error of the library.</summary>
    Public [Error] As New GError
    ''' <summary>The company of the database when it holds only one (set by Init), else the connected one.</summary>
    Public CompanyCode As New GBString
    Public GDConfig As New GDConfig
    Public MainCurrency As GCurrency
    ''' <summary>The currency amounts are also shown in, Nothing when the configuration names none.</summary>
    Public SecondCurrency As GCurrency
    ''' <summary>GData's own texts (languages, contract types, ...).</summary>
    Public MMessage As New GMMessage
    ''' <summary>The cashier connected by Connect, Nothing after Disconnect.</summary>
    Public Cashier As GCashier

    Public ReadOnly Property DSN() As String
        Get
            Return mDSN
        End Get
    End Property

    Public ReadOnly Property BaseType() As GBasic.GDeclaration.EDBDriverType
        Get
            Return mMDB.BaseType
        End Get
    End Property

    ''' <summary>Code of the price group that holds reserved (pre-sold) tickets; no sale lists it.</summary>
    Public ReadOnly Property ReservedPriceGroup() As GBString
        Get
            Return GDConfig.ReservedPriceGroup_Code
        End Get
    End Property

    Public ReadOnly Property DefaultLanguage() As GDeclaration.EListLanguage
        Get
            Return GDConfig.DefaultLanguage
        End Get
    End Property

    ''' <summary>True when ticket codes are long product codes (the export lists them without unit suffix).</summary>
    Public ReadOnly Property IsLongProductCode() As Boolean
        Get
            Return GDConfig.LongProductCode
        End Get
    End Property

    ''' <summary>The folder the cash desks share (control photos, ...): the install folder.</summary>
    Public ReadOnly Property GSharedPath() As String
        Get
            Return GBGlobal.GB.GPath
        End Get
    End Property

    ''' <summary>Keeps a copy of the error GBasic recorded (a failed query).</summary>
    Private Sub TakeGBError()
        With GBGlobal.GB.Error
            [Error] = New GError
            [Error].InitWithString(.message.Message, .Level, .Class, .Method, .Info, .System, .ErrNumber, .Description)
        End With
    End Sub

    ''' <summary>Records the library's error, also as GBasic's error, which the callers log.</summary>
    Friend Sub SetError(ByVal ClassName As String, ByVal Method As String, ByVal Text As String)
        [Error].InitWithString(Text, GBasic.GDeclaration.EErrorLevel.ELError, ClassName, Method, "", "", 0, "")
        GBGlobal.GB.Error.InitWithString(Text, GBasic.GDeclaration.EErrorLevel.ELError, ClassName, Method, "", "", 0, "")
    End Sub

    ''' <summary>
    ''' Opens the main database and its texts, then reads the configuration: the period, the main
    ''' and second currency and, when the database holds one company, its code.
    ''' </summary>
    Public Function Init() As Boolean
        MMessage.Init(MessageSource)
        If Not ConnectDB() Then Return False
        Return ReadConfig()
    End Function

    ''' <summary>
    ''' Reads the configuration row, the currencies and the single company's code. An empty
    ''' database (no configuration yet, see InitSkibadgeDTA) keeps the season of GBasic's settings.
    ''' </summary>
    Private Function ReadConfig() As Boolean
        GDConfig = New GDConfig
        If Not GDConfig.LoadKey(1) Then
            If GDB.Rows("SELECT Id FROM Config") Is Nothing Then Return False
            GDConfig.StartDate.Value = GBGlobal.GB.SeasonStartDate
            GDConfig.EndDate.Value = GBGlobal.GB.SeasonEndDate
        End If
        MainCurrency = FindConfigCurrency(GDConfig.MainCurrency_CompanyCode, GDConfig.MainCurrency_Code)
        SecondCurrency = Nothing
        If GDConfig.SecondCurrency_Code.Value <> "" Then SecondCurrency = FindConfigCurrency(GDConfig.MainCurrency_CompanyCode, GDConfig.SecondCurrency_Code)
        If NumberOfCompany() = 1 Then CompanyCode.Value = CStr(GDB.Scalar("SELECT Code FROM Company")).Trim()
        Return True
    End Function

    Private Function FindConfigCurrency(ByVal CompanyCode As GBString, ByVal Code As GBString) As GCurrency
        Dim Currency As New GCurrency
        If Code.Value <> "" AndAlso Currency.LoadKey(CompanyCode.Value, Code.Value) Then Return Currency
        Return Nothing
    End Function

    ''' <summary>(Re)opens the connections to the main database.</summary>
    Public Function ConnectDB() As Boolean
        If Not mMDB.Init(mDSN) Then
            TakeGBError()
            Return False
        End If
        Try
            GDB.Close()
            GDB.Connection()
            Return True
        Catch Ex As Exception
            SetError("GGData", "ConnectDB", Ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>Closes the connections; the next ConnectDB opens them again.</summary>
    Public Sub DisconnectDB()
        mMDB.Dispose()
        GDB.Close()
    End Sub

    Public Function NumberOfCompany() As Integer
        Return CInt(If(GDB.Scalar("SELECT COUNT(*) FROM Company"), 0))
    End Function

    ''' <summary>
    ''' Opens a user's session: the company and the cashier must exist and the password must be
    ''' the cashier's. NoCashDesk: the session takes no cash desk (CashDesk is left as given).
    ''' </summary>
    Public Function Connect(ByVal Company As GBString, ByVal UserCode As GBString, ByVal Password As GBString, ByVal NoCashDesk As Boolean, ByRef Cashier As GCashier, ByRef CashDesk As GCashDesk) As Boolean
        Dim Found As New GCashier
        If Not Found.LoadKey(Company.Value, UserCode.Value) Then
            SetError("GGData", "Connect", "Unknown user " & UserCode.Value)
            Return False
        End If
        If Found.Password.Value <> Password.Value Then
            SetError("GGData", "Connect", "Wrong password for user " & UserCode.Value)
            Return False
        End If
        If Cashier Is Nothing Then Cashier = New GCashier
        Cashier.CopyFrom(Found)
        Me.Cashier = Cashier
        CompanyCode.Value = Company.Value
        GBGlobal.GB.UserName = UserCode.Value
        GBGlobal.GB.Password = Password.Value
        Return True
    End Function

    ''' <summary>Runs a query on the main database; each ? of SQL takes the next of Values.</summary>
    Public Function ExecuteQueryWithResult(ByVal SQL As String, ByRef RS As GMDBResultSet, ByRef Number As Integer, ByVal ParamArray Values() As Object) As Boolean
        If mMDB.ExecuteQueryWithResult(SQL, RS, Number, Values) Then Return True
        TakeGBError()
        Return False
    End Function

    Public Function ExecuteQueryWithResultNoNbr(ByVal SQL As String, ByRef RS As GMDBResultSet) As Boolean
        Dim Number As Integer
        Return ExecuteQueryWithResult(SQL, RS, Number)
    End Function

    ''' <summary>The code that TGroup.GroupType_Code holds for a kind of group.</summary>
    Public Function GetGroupTypeCode(ByVal GroupType As GDeclaration.EGroupTypeCode) As GBString
        Return New GBString(CStr(CInt(GroupType)))
    End Function

    ''' <summary>The info list of the connected company that has the given system type.</summary>
    Public Function GetSystemInfoList(ByVal ListType As GDeclaration.EInfoListType) As GInfoList
        Dim List As New GInfoList
        List.LoadWhere("CompanyCode=? AND Type=?", CompanyCode.Value, CInt(ListType))
        Return List
    End Function

    ''' <summary>Name of a language (GData's texts, domain EMDLanguage); empty when there is none.</summary>
    Public Function GetLanguageString(ByVal Language As GDeclaration.EListLanguage) As String
        Return MMessage.FindMessage(GDeclaration.EMessageDomain.EMDLanguage, CInt(Language))
    End Function

    ''' <summary>The company's cashiers with a mail address who asked for this accounting alert (or both).</summary>
    Public Function GetCashiersWithComptaMailAlert(ByVal Company As GBString, ByVal AlertType As GCashier.EMailAdvertType) As List(Of GCashier)
        Return GDataObject.ListOf(Of GCashier)("CompanyCode=? AND Mail<>'' AND (ComptaMailAlert=? OR ComptaMailAlert=?)", "Code",
                                              Company.Value, CInt(AlertType), CInt(GCashier.EMailAdvertType.EBoth))
    End Function

    ''' <summary>The company's cashiers with a mail address who asked for this export alert (or both).</summary>
    Public Function GetCashiersWithExportMailAlert(ByVal Company As GBString, ByVal AlertType As GCashier.EMailAdvertType) As List(Of GCashier)
        Return GDataObject.ListOf(Of GCashier)("CompanyCode=? AND Mail<>'' AND (ExportMailAlert=? OR ExportMailAlert=?)", "Code",
                                              Company.Value, CInt(AlertType), CInt(GCashier.EMailAdvertType.EBoth))
    End Function
End Class
