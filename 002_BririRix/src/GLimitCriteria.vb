' Holds one criterion of a limit: the company and limit code it belongs to, the reference
' criterion it tests, the comparison, and the value to compare against. Describe and Show pass the
' object to the shared MLimitCriteria manager and to its edit form.
Imports GBasic.GDeclaration.EDBDriverType
Imports GData.GCountry
Imports GBasic


Class GLimitCriteria

    Private mvarCompanyCode As New GBasic.GBString
    Private mvarLimit_Code As New GBasic.GBString
    ''' <summary>
    ''' The criterion and comparison enums are stored in Short and Byte fields. A comparison value
    ''' above 255, or a criterion value outside the Short range, raises an overflow exception on
    ''' assignment.
    ''' </summary>
    Private mvarCriteria As Short
    Private mvarComparison As Byte
    Private mvarVal As New GBasic.GBString
    Public Modified As Boolean
    Public RefCriteria As GRefCriteria

    Public Property CompanyCode() As GBasic.GBString
        Get
            CompanyCode = mvarCompanyCode
        End Get
        Set(ByVal vNewValue As GBasic.GBString)
            ' Keeps the caller's object, not a copy.
            mvarCompanyCode = vNewValue
        End Set
    End Property
    Public Property Limit_Code() As GBasic.GBString
        Get
            Limit_Code = mvarLimit_Code
        End Get
        Set(ByVal vNewValue As GBasic.GBString)
            mvarLimit_Code = vNewValue
        End Set
    End Property
    Public Property Criteria() As GDeclaration.ERefCriteria
        Get
            Criteria = mvarCriteria
        End Get
        Set(ByVal vNewValue As GDeclaration.ERefCriteria)
            mvarCriteria = vNewValue
        End Set
    End Property
    Public Property Comparison() As GDeclaration.EComparison
        Get
            Comparison = mvarComparison
        End Get
        Set(ByVal vNewValue As GDeclaration.EComparison)
            mvarComparison = vNewValue
        End Set
    End Property
    Public Property Val() As GBasic.GBString
        Get
            Val = mvarVal
        End Get
        Set(ByVal vNewValue As GBasic.GBString)
            mvarVal = vNewValue
        End Set
    End Property


    Private Sub Class_Initialize_Renamed()
        ' New criteria compare for equality until a comparison is set.
        mvarComparison = GDeclaration.EComparison.EC_Equal
    End Sub


    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub


    Private Sub Class_Terminate_Renamed()
        mvarCompanyCode = Nothing
        mvarLimit_Code = Nothing
        mvarVal = Nothing
        RefCriteria = Nothing

    End Sub




    Public Sub Describe()
        MLimitCriteria.Describe(Me)
    End Sub
    Public Sub Show()

        Dim frmLimitCriteria As New frmLimitCriteria
        frmLimitCriteria.LimitCriteria = Me
        frmLimitCriteria.ShowDialog()

    End Sub

End Class
