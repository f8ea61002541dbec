''' <summary>
''' Represents one report definition: its key (company code, type, code), label, flags, cumulation
''' types and calendar code. Add and update first check that the key strings and label are filled,
''' then pass the object to GGlobal.MGUIAccount, which writes the SQL; the load and delete methods
''' delegate the same way. AddLinkCriteria splits a comma-separated criteria value into rows of at
''' most 255 characters before storing each one. Delete defaults to its own transaction, while the
''' other writes default to running inside the caller's.
''' </summary>
Friend Class GUIReport

#Region "Local Variables"
    Private mvarCompanyCode As New GBasic.GBString
    Private mvarCode As New GBasic.GBString
    Private mvarLabel As New GBasic.GBString
    Private mvarDetail As New GBasic.GBBoolean
    Private mvarCheck As New GBasic.GBBoolean
    Private mvarCheck2 As New GBasic.GBBoolean
    ''' <summary>
    ''' Byte fields, so each cumulation type lies between 0 and 255 and is written to SQL as a plain
    ''' number.
    ''' </summary>
    Private mvarCumulType As Byte
    Private mvarCumulType2 As Byte
    Private mvarCumulType3 As Byte
    Private mvarRType As GDeclaration.EReportType
    Private mvarCalendarCode As New GBasic.GBString
#End Region

#Region "Methods"
    ''' <summary>
    ''' Mandatory fields are checked before anything reaches the database; with the default GCommit
    ''' of False, the insert joins the caller's transaction.
    ''' </summary>
    Friend Function AddNew(Optional ByRef GCommit As Boolean = False) As Boolean
        Dim OK As Boolean

        OK = True

        OK = ValidateAddNew()
        If OK Then OK = GGlobal.MGUIAccount.AddNewReport(Me, GCommit)

        AddNew = OK

    End Function

    ''' <summary>
    ''' CVALUE.Value is overwritten with each chunk, so after the call the caller's object holds the
    ''' last chunk written, not the original list.
    ''' </summary>
    Friend Function AddLinkCriteria(ByRef CType_Renamed As GDeclaration.EReportCriteria, ByRef CVALUE As GReport.GCriteria, ByRef CriteriaType As GDeclaration.ECriteriaType, Optional ByRef GCommit As Boolean = False) As Boolean
        Dim strValue As New GBasic.GBString
        Dim strA As String = String.Empty
        Dim strB As String = String.Empty
        Dim strC As String = String.Empty
        Dim OK As Boolean

        OK = ValidateAddNew()
        If OK Then

            ' Working copy of the full list; each pass takes the next item into strA and leaves
            ' the rest in strB.
            strValue.Value = CVALUE.Value.Value
            Do
                strValue.Separate(",", strA, strB, CompareMethod.Binary)
                ' Items are rejoined with commas, and the first item in a chunk gets no leading
                ' comma.
                strC = strC & IIf(strC = "", "", ",") & strA

                ' An item that would push the chunk past 255 characters is not consumed: strValue
                ' is not advanced, and the item starts the next chunk. For example, a
                ' 250-character chunk followed by a 10-character item (261 characters) stores the
                ' 250 characters, and the 10-character item begins the second row. An item that is
                ' longer than 255 characters on its own is stored cut to 255.
                If Len(strC) <= 255 Or strC = strA Then
                    CVALUE.Value.Value = Left(strC, 255)
                    strValue.Value = strB
                End If
                ' A row is written when the list is used up or the chunk has overflowed. For
                ' example, with "A,B", the first pass builds "A" and writes nothing; the second
                ' pass builds "A,B", finds nothing left and writes one row.
                If strB = "" Or Len(strC) > 255 Then
                    strC = ""
                    ' With GCommit True, each chunk gets its own transaction, so a failure on a
                    ' later chunk leaves the earlier rows stored.
                    OK = GGlobal.MGUIAccount.AddLinkCriteria(Me, CType_Renamed, CVALUE, CriteriaType, GCommit)
                    ' After an overflow the loop continues with an empty chunk and picks up the
                    ' item that was not consumed; a failed insert stops the loop at once.
                    If strB = "" Or Not OK Then Exit Do
                End If

            Loop
        End If

        AddLinkCriteria = OK
    End Function

    ''' <summary>
    ''' Loads without any validation, and results are appended to CValues.
    ''' </summary>
    Friend Function LoadCriteria(ByRef CType_Renamed As GDeclaration.EReportCriteria, ByRef CValues As GReport.GCollectionGCriteria) As Boolean
        Dim OK As Boolean

        OK = True

        If OK Then OK = GGlobal.MGUIAccount.LoadCriteria(Me, CType_Renamed, CValues)

        LoadCriteria = OK

    End Function

    Friend Function LoadStatCode(ByRef CValues As GReport.GCollectionGCriteria) As Boolean
        Dim OK As Boolean

        OK = True

        If OK Then OK = GGlobal.MGUIAccount.LoadStatCode(Me, CValues)

        LoadStatCode = OK

    End Function

    ''' <summary>
    ''' Delete defaults GCommit to True, unlike the other writes, and makes no mandatory check,
    ''' since ValidateDelete always returns True.
    ''' </summary>
    Friend Function Delete(Optional ByRef GCommit As Boolean = True) As Boolean
        Dim OK As Boolean

        OK = True

        OK = ValidateDelete()
        If OK Then OK = GGlobal.MGUIAccount.DeleteReport(Me, GCommit)

        Delete = OK

    End Function

    ''' <summary>
    ''' No validation runs before the criteria rows are removed.
    ''' </summary>
    Friend Function DeleteAllCriteria(Optional ByRef GCommit As Boolean = False) As Boolean
        Dim OK As Boolean

        OK = True

        If OK Then OK = GGlobal.MGUIAccount.DeleteAllCriteria(Me, GCommit)

        DeleteAllCriteria = OK

    End Function

    ''' <summary>
    ''' Update applies the same mandatory check as AddNew and joins the caller's transaction by
    ''' default.
    ''' </summary>
    Public Function Update(Optional ByRef GCommit As Boolean = False) As Boolean
        Dim OK As Boolean

        OK = True

        OK = ValidateUpdate()
        If OK Then OK = GGlobal.MGUIAccount.UpdateReport(Me, GCommit)

        Update = OK

    End Function

    Public Property RType() As GDeclaration.EReportType
        Get
            RType = mvarRType
        End Get
        Set(ByVal Value As GDeclaration.EReportType)
            mvarRType = Value
        End Set
    End Property

    Public Property CumulType() As Byte
        Get
            CumulType = mvarCumulType
        End Get
        Set(ByVal Value As Byte)
            mvarCumulType = Value
        End Set
    End Property

    Public Property CumulType2() As Byte
        Get
            CumulType2 = mvarCumulType2
        End Get
        Set(ByVal Value As Byte)
            mvarCumulType2 = Value
        End Set
    End Property

    Public Property CumulType3() As Byte
        Get
            CumulType3 = mvarCumulType3
        End Get
        Set(ByVal Value As Byte)
            mvarCumulType3 = Value
        End Set
    End Property

    Public Property Label() As GBasic.GBString
        Get
            Label = mvarLabel
        End Get
        Set(ByVal Value As GBasic.GBString)
            mvarLabel = Value
        End Set
    End Property

    Public Property detail() As GBasic.GBBoolean
        Get
            detail = mvarDetail
        End Get
        Set(ByVal Value As GBasic.GBBoolean)
            mvarDetail = Value
        End Set
    End Property

    Public Property Check() As GBasic.GBBoolean
        Get
            Check = mvarCheck
        End Get
        Set(ByVal Value As GBasic.GBBoolean)
            mvarCheck = Value
        End Set
    End Property

    Public Property Check2() As GBasic.GBBoolean
        Get
            Check2 = mvarCheck2
        End Get
        Set(ByVal Value As GBasic.GBBoolean)
            mvarCheck2 = Value
        End Set
    End Property

    Public Property Code() As GBasic.GBString
        Get
            Code = mvarCode
        End Get
        Set(ByVal Value As GBasic.GBString)
            mvarCode = Value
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

    Public Property CalendarCode() As GBasic.GBString
        Get
            CalendarCode = mvarCalendarCode
        End Get
        Set(ByVal Value As GBasic.GBString)
            mvarCalendarCode = Value
        End Set
    End Property

#Region "private"
    Private Enum Error_Renamed
        EMandatoryCompanyCode
        EMandatoryLabel
        EMandatoryCode
    End Enum

    ''' <summary>
    ''' Fields are checked in the order company code, code, label, and checking stops at the first
    ''' empty one, so only one error is recorded. For example, with both code and label empty, only
    ''' EMandatoryCode is raised.
    ''' </summary>
    Private Function Mandatory() As Boolean
        Dim OK As Boolean
        OK = True
        If mvarCompanyCode.Value = "" Then
            UpgradeSupport.GDataGDGlobal_definst.GD.Error.Init(GGlobal.MMessage, EUIAccountDomain.EUIADGUIREport, Error_Renamed.EMandatoryCompanyCode, GBasic.GDeclaration.EErrorLevel.ELError, "GAccount", "Mandatory", "", "", 0, "")
            OK = False
        End If
        If OK And mvarCode.Value = "" Then
            UpgradeSupport.GDataGDGlobal_definst.GD.Error.Init(GGlobal.MMessage, EUIAccountDomain.EUIADGUIREport, Error_Renamed.EMandatoryCode, GBasic.GDeclaration.EErrorLevel.ELError, "GAccount", "Mandatory", "", "", 0, "")
            OK = False
        End If
        If OK And mvarLabel.Value = "" Then
            UpgradeSupport.GDataGDGlobal_definst.GD.Error.Init(GGlobal.MMessage, EUIAccountDomain.EUIADGUIREport, Error_Renamed.EMandatoryLabel, GBasic.GDeclaration.EErrorLevel.ELError, "GAccount", "Mandatory", "", "", 0, "")
            OK = False
        End If

        Mandatory = OK
    End Function

    Private Function ValidateDelete() As Boolean
        Dim OK As Boolean
        OK = True
        ValidateDelete = OK
    End Function

    Private Function ValidateUpdate() As Boolean
        Dim OK As Boolean
        OK = Mandatory()
        ValidateUpdate = OK
    End Function

    Private Function ValidateAddNew() As Boolean
        Dim OK As Boolean
        OK = Mandatory()
        ValidateAddNew = OK
    End Function
#End Region

    ''' <summary>
    ''' Among the flags, only Detail is set here; Check and Check2 keep whatever their own
    ''' constructors give, and the byte cumulation types stay at zero.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()
        mvarCompanyCode.Value = ""
        mvarLabel.Value = ""
        mvarCode.Value = ""
        mvarCalendarCode.Value = ""
        mvarDetail.Value = False
    End Sub

    Public Sub New()
        Class_Initialize_Renamed()
    End Sub
#End Region

End Class
