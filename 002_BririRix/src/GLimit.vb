' Holds one limit, identified by company code and code, with a label, a comment and its list of
' criteria. Every lookup, save and query-building method hands the object itself to the shared
' MLimit or MLimitCriteria manager, which does the database work and builds the SQL. Those
' managers must therefore have been created by the GBririRix constructor first. Show opens the
' limit's edit form modally.
Imports GBasic.GDeclaration.EDBDriverType
Imports GData.GCountry
Imports GBasic.GError
Imports GBasic


Class GLimit

    Private mvarCompanyCode As New GBasic.GBString
    Private mvarCode As New GBasic.GBString
    Private mvarLabel As New GBasic.GBString
    Private mvarComment As New GBasic.GBString

    Public CriteriaList As New GCollectionGLimitCriteria

    Public Property CompanyCode() As GBasic.GBString
        Get
            CompanyCode = mvarCompanyCode
        End Get
        Set(ByVal vNewValue As GBasic.GBString)
            ' Stores the caller's object itself, so later changes to that object show here. Code
            ' and Label copy only the text into their own object.
            mvarCompanyCode = vNewValue
        End Set
    End Property
    Public Property Code() As GBasic.GBString
        Get
            Code = mvarCode
        End Get
        Set(ByVal vNewValue As GBasic.GBString)
            ' Copies the text into the existing object rather than keeping the caller's instance.
            mvarCode.Value = vNewValue.Value
        End Set
    End Property
    Public Property Label() As GBasic.GBString
        Get
            Label = mvarLabel
        End Get
        Set(ByVal vNewValue As GBasic.GBString)
            mvarLabel.Value = vNewValue.Value
        End Set
    End Property
    Public Property Comment() As GBasic.GBString
        Get
            Comment = mvarComment
        End Get
        Set(ByVal value As GBasic.GBString)
            mvarComment = value
        End Set
    End Property
    ''' <summary>
    ''' Passes Me so MLimit can fill this object from the row it finds.
    ''' </summary>
    Public Function Find(ByVal CompanyCode As GBasic.GBString, _
                            ByVal Code As GBasic.GBString) As Boolean

        Find = MLimit.Find(CompanyCode, Code, Me)

    End Function

    Public Function GetAllCriteria() As Boolean
        GetAllCriteria = MLimitCriteria.GetAllCriteriaFromLimit(Me)

    End Function

    Public Function AddNew(ByRef GCommit As Boolean) As Boolean
        AddNew = MLimit.AddNew(Me, GCommit)
    End Function

    Public Function Update(ByRef GCommit As Boolean) As Boolean
        Update = MLimit.Update(Me, GCommit)
    End Function

    Public Function Delete(ByRef GCommit As Boolean) As Boolean
        Delete = MLimit.Delete(Me, GCommit)
    End Function

    Public Sub Show()
        Dim frmLimit As New frmLimit
        frmLimit.Limit = Me
        frmLimit.ShowDialog()
    End Sub
    ''' <summary>
    ''' Moves the main form far off screen while the modal dialog is open and puts it back at its
    ''' old Top afterwards, so it is hidden only while the dialog is shown.
    ''' </summary>
    Public Sub Show(ByVal frmMain As System.Windows.Forms.Form)
        Dim top As Integer

        top = frmMain.Top
        frmMain.Top = -500000

        Show()

        frmMain.Top = top
    End Sub
    ''' <summary>
    ''' The query builders return SQL text from MLimit for the given criteria and field. The numeric
    ''' and boolean forms also take the driver type of the database the text will run on.
    ''' </summary>
    Public Function MakeQueryLimitNumeric(ByRef Criteria As GDeclaration.ERefCriteria, ByRef Field As String, ByRef BaseType As GBasic.GDeclaration.EDBDriverType) As String
        MakeQueryLimitNumeric = MLimit.MakeQueryLimitNumeric(Me, Criteria, Field, BaseType)
    End Function
    Public Function MakeQueryLimit(ByRef Criteria As GDeclaration.ERefCriteria, ByRef Field As String) As String
        MakeQueryLimit = MLimit.MakeQueryLimit(Me, Criteria, Field)
    End Function
    Public Function MakeQueryLimitBoolean(ByRef Criteria As GDeclaration.ERefCriteria, ByRef Field As String, ByRef BaseType As GBasic.GDeclaration.EDBDriverType) As String
        MakeQueryLimitBoolean = MLimit.MakeQueryLimitBoolean(Me, Criteria, Field, BaseType)
    End Function
    Public Function MakeQueryLimitWithNull(ByRef Criteria As GDeclaration.ERefCriteria, ByRef Field As String) As String
        MakeQueryLimitWithNull = MLimit.MakeQueryLimitWithNull(Me, Criteria, Field)
    End Function
    Public Function MakeQueryTicketLimit(ByVal baseType As GBasic.GDeclaration.EDBDriverType) As String
        MakeQueryTicketLimit = MLimit.MakeQueryTicketLimit(Me, baseType)
    End Function
    Public Function MakeQueryTs() As String
        MakeQueryTs = MLimit.MakeQueryTs(Me)
    End Function

    Public Function UseCriteria(ByRef Criteria As GDeclaration.ERefCriteria) As Boolean
        UseCriteria = MLimit.UseCriteria(Me, Criteria)
    End Function
End Class
