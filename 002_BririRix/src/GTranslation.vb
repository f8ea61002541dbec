''' <summary>
''' Holds one Translation row in memory (company, code, label and the RefInfo code it applies to)
''' plus an optional list of its items. GGlobal.MTranslation performs persistence and translation
''' with this object, while FindAllItem fills ItemList through GGlobal.MTranslationItem. ItemList
''' stays Nothing until FindAllItem runs; Translate triggers that the first time it needs the items
''' and reuses the list afterwards.
''' </summary>
Friend Class GTranslation
	' *********************************************************************************
	' class GTranslation
	' created : 5 déc. 2002
	'
	' Management of Translation table
	' *********************************************************************************

	' *** model declaration
	Private mvarCompanyCode As GBasic.GBString
	''' <summary>
	''' The GBStrings are created in New, and the properties hand them out directly so callers can
	''' change them in place.
	''' </summary>
	Private mvarCode As GBasic.GBString
	Private mvarLabel As GBasic.GBString
	''' <summary>
	''' Kept as a Short, which RefInfo_Code casts to ERefInfoCode on read.
	''' </summary>
	Private mvarRefInfo_Code As Short
	Public ItemList As GCollectionGTranslationItem

	Public Sub New()
		mvarCompanyCode = New GBasic.GBString
		mvarCode = New GBasic.GBString
		mvarLabel = New GBasic.GBString
	End Sub

    ''' <summary>
    ''' This setter keeps the caller's object, whereas Code and Label copy only the text.
    ''' </summary>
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
            mvarCode.Value = Value.Value
        End Set
    End Property

    Public Property Label() As GBasic.GBString
        Get
            Label = mvarLabel
        End Get
        Set(ByVal Value As GBasic.GBString)
            mvarLabel.Value = Value.Value
        End Set
    End Property

    Public Property RefInfo_Code() As GDeclaration.ERefInfoCode
        Get
            RefInfo_Code = CType(mvarRefInfo_Code, GDeclaration.ERefInfoCode)

        End Get
        Set(ByVal Value As GDeclaration.ERefInfoCode)
            mvarRefInfo_Code = Value
        End Set
    End Property

    Public Function Find(ByVal CompanyCode As GBasic.GBString, ByVal Code As GBasic.GBString) As Boolean
        ' *********************************************************************
        ' Find translation
        ' created : 05 déc 2001
        '
        ' Objective : Select a translation from Translation table
        '
        ' *********************************************************************

        Find = GGlobal.MTranslation.Find(CompanyCode, Code, Me)

    End Function

    ''' <summary>
    ''' Val reaches GMTranslation.Translate by value and is never changed. ValTrans is set only when
    ''' a match or an allowed default is found.
    ''' </summary>
    Public Function Translate(ByRef Val As String, ByRef ValTrans As String, ByVal WithDefaultValue As Boolean) As Boolean
        ' *********************************************************************
        ' Translate
        ' created : 16 oct 2002
        '
        ' *********************************************************************

        Translate = GGlobal.MTranslation.Translate(Me, Val, ValTrans, WithDefaultValue)

    End Function

    ''' <summary>
    ''' Creates ItemList on the first call and reuses it afterwards; GetAllItemFromTranslation
    ''' appends this company's and code's items to it.
    ''' </summary>
    Public Function FindAllItem() As Boolean
        ' **************************************************************************************************
        ' Objective  : retrieving all the TranslationItem lines
        ' Date       : 6 déc. 2001
        ' **************************************************************************************************

        If ItemList Is Nothing Then
            ItemList = New GCollectionGTranslationItem
        End If
        FindAllItem = GGlobal.MTranslationItem.GetAllItemFromTranslation(Me, ItemList)

    End Function

    Public Function AddNew(ByRef GCommit As Boolean) As Boolean
        ' ****************************************************************
        ' Add new Translation
        ' created : 05 déc 2001
        '
        ' Objective : Insert a new translation
        '
        ' ****************************************************************

        AddNew = GGlobal.MTranslation.AddNew(Me, GCommit)

    End Function

    Public Function Update(ByRef GCommit As Boolean) As Boolean
        ' ****************************************************************
        ' Can Update only the Label
        ' created : 05 déc 2001
        '
        ' Objective : Update the label for the selected translation
        '
        ' ****************************************************************

        Update = GGlobal.MTranslation.Update(Me, GCommit)

    End Function

    ''' <summary>
    ''' Also unlinks the ColExp rows and removes the items, all in one transaction when GCommit is
    ''' True.
    ''' </summary>
    Public Function Delete(ByRef GCommit As Boolean) As Boolean
        ' **********************************************
        ' Delete
        ' created : 05 déc 2001
        '
        ' Objective : Delete a record from translation
        '
        ' **********************************************

        Delete = GGlobal.MTranslation.Delete(Me, GCommit)

    End Function

    ''' <summary>
    ''' The modal frmTranslation receives this object itself, not a copy of its values.
    ''' </summary>
    Public Sub Show()
        ' *********************************************************************
        ' Show
        ' created : 05 déc 2001
        '
        ' *********************************************************************

        Dim TranslationForm As frmTranslation

        TranslationForm = New frmTranslation
        TranslationForm.Translation = Me
        TranslationForm.ShowDialog()

    End Sub

    Private Sub Class_Terminate_Renamed()
        ' *********************************************************************
        ' Class_Terminate
        ' created : 26 mars 2002
        '
        ' *********************************************************************

        mvarCompanyCode = Nothing
        mvarCode = Nothing
        mvarLabel = Nothing
        ItemList = Nothing

    End Sub

    Protected Overrides Sub Finalize()
        Class_Terminate_Renamed()
        MyBase.Finalize()
    End Sub
End Class
