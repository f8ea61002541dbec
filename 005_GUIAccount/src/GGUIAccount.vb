''' <summary>
''' Holds the account GUI's application-wide settings and loads them in Init. Init first starts the
''' shared global modules in a fixed chain, then reads GUIAccount.ini through Config. Each step runs
''' only while every earlier step succeeded, so the first failure skips the rest and Init returns
''' False. The constructor must create Config, MMessage, MDB and MHelp before Init runs, because
''' Init uses all four. Save later writes the reporting dates back to the same ini.
''' </summary>
Friend Class GGUIAccount
    Public company As New GData.GCompany
    Public Cashier As New GData.GCashier
    Public MDataBaseName As String
    Public DSN As String
    Public PictureName As String
    Public StartDate As New GBasic.GBDate
    Public EndDate As New GBasic.GBDate
    Public UserAdmin As Boolean
    Public ReportNameFromModel As Boolean
    Public ConnectGDString As String

#Region "Property"
    ''' <summary>
    ''' Returns the driver type of the MDB connection, or the enum's zero value while MDB has not
    ''' been created.
    ''' </summary>
    Public ReadOnly Property BaseType() As GBasic.GDeclaration.EDBDriverType
        Get
            If Not MDB Is Nothing Then
                BaseType = MDB.BaseType
            Else
                BaseType = Nothing
            End If
        End Get
    End Property
#End Region

#Region "Methods"
    Public Function Init(Optional ByVal WithSplash As Boolean = True) As Boolean
        Dim dsn As New GBasic.GDsn
        Dim OK As Boolean = True
        Dim StartDate_Renamed As GBasic.GBDate
        Dim EndDate_Renamed As GBasic.GBDate
        Dim ValueSh As Short

        OK = UpgradeSupport.GGPLApplication_definst.Init()
        If OK Then
            OK = UpgradeSupport.GUIGUIGlobal_definst.GU.Init()
            ' The splash is shown whenever WithSplash is set, even if GU.Init fails; it is
            ' unloaded at the end on every path.
            If WithSplash Then UpgradeSupport.GUIGUIGlobal_definst.GU.ShowSplash(GPLApplication.ApplicationEnum.EApplicationAccount)
        End If
        If OK Then OK = UpgradeSupport.GUIGeskiGUIGlobal_definst.GUG.Init()
        If OK Then OK = UpgradeSupport.GDataGDGlobal_definst.GD.Init()
        If OK Then OK = UpgradeSupport.GSaleGSLGlobal_definst.GSL.Init()

        If OK Then Config.Init(UpgradeSupport.GBasicGBGlobal_definst.GB.GPath & "\ini\GUIAccount.ini")

        If OK Then
            ' The message database path is built from G7Path even when the key is missing, but
            ' MMessage.Init is then skipped.
            OK = Config.ReadString("Database", "Message", String.Empty, Me.MDataBaseName, False)
            Me.MDataBaseName = UpgradeSupport.GBasicGBGlobal_definst.GB.G7Path & "\" & Me.MDataBaseName

            If OK Then OK = MMessage.Init(Me.MDataBaseName)
        End If

        If OK Then
            ' The ReadInteger result is ignored; ValueSh starts at zero, so only a stored 1 turns
            ' ReportNameFromModel on.
            Config.ReadInteger("Report", "ReportName", 0, ValueSh)
            If ValueSh = 1 Then
                Me.ReportNameFromModel = True
            Else
                Me.ReportNameFromModel = False
            End If
        End If

        If OK Then
            OK = Config.ReadString("Database", "GUIAccount", String.Empty, Me.DSN, False)

            If OK Then OK = MDB.Init(Me.DSN)
        End If

        If OK Then
            ' The period defaults to GD's configured range. The saved ini pair replaces it only
            ' when both dates read, lie inside that range and are in order; for example, a saved
            ' start earlier than the configured start discards both saved dates.
            Me.StartDate.Value = UpgradeSupport.GDataGDGlobal_definst.GD.GDConfig.StartDate.Value
            Me.EndDate.Value = UpgradeSupport.GDataGDGlobal_definst.GD.GDConfig.EndDate.Value
            StartDate_Renamed = New GBasic.GBDate
            EndDate_Renamed = New GBasic.GBDate

            If Config.ReadDate("Parameters", "StartDate", StartDate_Renamed.Value) Then
                If Config.ReadDate("Parameters", "EndDate", EndDate_Renamed.Value) Then
                    If StartDate_Renamed.IsSupOrEgalTo(Me.StartDate) AndAlso EndDate_Renamed.IsInfOrEgalTo(
                        Me.EndDate) AndAlso StartDate_Renamed.IsInfOrEgalTo(EndDate_Renamed) Then
                        Me.StartDate.Value = StartDate_Renamed.Value
                        Me.EndDate.Value = EndDate_Renamed.Value
                    End If
                End If
            End If
        End If
        If OK Then
            ' A missing Picture key is tolerated: the name becomes empty and OK is restored.
            OK = Config.ReadString("Parameters", "Picture", String.Empty, Me.PictureName, False)
            If Not OK Then
                Me.PictureName = String.Empty
                OK = True
            End If
        End If

        Dim HelpFile As String = String.Empty
        If OK Then
            ' Unlike Picture, a missing HelpFile key makes Init fail, though MHelp.FileName is
            ' still set to the help folder plus the empty name.
            OK = Config.ReadString("Help", "HelpFile", String.Empty, HelpFile, False)
            MHelp.FileName = UpgradeSupport.GBasicGBGlobal_definst.GB.GHelpPath & "\" & HelpFile
        End If

        ' Built on every call, even after a failure, from GD's DSN and the user name and password
        ' held in GB.
        Me.ConnectGDString = "DSN=" & UpgradeSupport.GDataGDGlobal_definst.GD.DSN & ";UID=" & UpgradeSupport.GBasicGBGlobal_definst.GB.UserName & ";PWD=" & UpgradeSupport.GBasicGBGlobal_definst.GB.Password & ";"

        If WithSplash Then UpgradeSupport.GUIGUIGlobal_definst.GU.UnloadSplash()

        Init = OK
    End Function

    Public Sub Save()
        ' Writes the dates held by UI, not this instance's StartDate and EndDate.
        Config.WriteDate("Parameters", "StartDate", UI.StartDate.Value)
        Config.WriteDate("Parameters", "EndDate", UI.EndDate.Value)
    End Sub
#End Region

    Private Sub Class_Initialize_Renamed()

        Config = New GBasic.GConfig
        MMessage = New GBasic.GMMessage
        MDB = New GBasic.GMDB
        MHelp = New GBasic.GMHelp
    End Sub

    Public Sub New()

        Class_Initialize_Renamed()
    End Sub
End Class
