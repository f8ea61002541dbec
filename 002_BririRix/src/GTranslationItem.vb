''' <summary>
''' Holds one TranslationItem row: the company and translation it belongs to, the source value Val
''' and its translation ValTrans. GMTranslationItem fills it from the database, and GTranslation
''' keeps the items in ItemList keyed by Val.
''' </summary>
Friend Class GTranslationItem
	' *********************************************************************************
	' class GTranslationItem
	' created : 6 déc. 2001
	'
	' Management of TranslationItem table
	' *********************************************************************************

	' *** model declarations
	Private mvarCompanyCode As GBasic.GBString
	Private mvarTranslation_Code As GBasic.GBString
	Private mvarVal As GBasic.GBString
	Private mvarValTrans As GBasic.GBString

	''' <summary>
	''' All four GBStrings are created here, so each property returns a usable object from the
	''' start.
	''' </summary>
	Public Sub New()
        mvarCompanyCode = New GBasic.GBString
        mvarTranslation_Code = New GBasic.GBString
        mvarVal = New GBasic.GBString
        mvarValTrans = New GBasic.GBString
    End Sub

	''' <summary>
	''' This setter stores the caller's object, while Translation_Code, Val and ValTrans copy only
	''' the text into this item's own GBString.
	''' </summary>
	Public Property CompanyCode() As GBasic.GBString
		' *********************************************************************
		' CompanyCode
		' created : 05 déc 2001
		' *********************************************************************
		Get
			CompanyCode = mvarCompanyCode
		End Get
		Set(ByVal Value As GBasic.GBString)
			mvarCompanyCode = Value
		End Set
	End Property

	Public Property Translation_Code() As GBasic.GBString
		' *********************************************************************
		' Translation_Code
		' created : 05 déc 2001
		' *********************************************************************
		Get
			Translation_Code = mvarTranslation_Code
		End Get
		Set(ByVal Value As GBasic.GBString)
			mvarTranslation_Code.Value = Value.Value
		End Set
	End Property

	Public Property Val() As GBasic.GBString
		' *********************************************************************
		' Val
		' created : 6 déc 2001
		' *********************************************************************
		Get
			Val = mvarVal
		End Get
		Set(ByVal Value As GBasic.GBString)
			mvarVal.Value = Value.Value
		End Set
	End Property

	Public Property ValTrans() As GBasic.GBString
		' *********************************************************************
		' ValTrans
		' created : 6 déc 2001
		' *********************************************************************
		Get
			ValTrans = mvarValTrans
		End Get
		Set(ByVal Value As GBasic.GBString)
			mvarValTrans.Value = Value.Value
		End Set
	End Property

	Private Sub Class_Terminate_Renamed()
		' *********************************************************************
		' Class_Terminate
		' created : 6 déc 2001
		'
        ' *********************************************************************

        mvarCompanyCode = Nothing
        mvarTranslation_Code = Nothing
        mvarVal = Nothing
        mvarValTrans = Nothing

    End Sub

	''' <summary>
	''' Clears the field references when the object is collected.
	''' </summary>
	Protected Overrides Sub Finalize()
        Class_Terminate_Renamed()
        MyBase.Finalize()
    End Sub
End Class
