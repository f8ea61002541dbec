''' <summary>
''' Holds one NumCounter row in memory (company, code, label, current, end and step values,
''' comment). It passes itself to GGlobal.MNumCounter for finding, storing, deleting, advancing and
''' reading the value as text. New starts the counter at 1 with step 1 and no end value. IsExceeded
''' consults MNumCounter only when an end value is set, and Show hands this same object to a modal
''' frmNumCounter.
''' </summary>
Friend Class GNumCounter
	' *********************************************************************************
	' class GNumCounter
	' créée le 2 oct. 2002
	'
	' Management of NumCounter table
	' *********************************************************************************

	' *** model declaration
	Private mvarCompanyCode As New GBasic.GBString
	Private mvarCode As New GBasic.GBString
	Private mvarLabel As New GBasic.GBString
	Private mvarCurrentValue As New GBasic.GBDouble
	Private mvarEndValue As New GBasic.GBDouble
	Private mvarStepValue As New GBasic.GBDouble
	Private mvarComment As New GBasic.GBString

	''' <summary>
	''' This setter, like those of the three values and Comment, stores the caller's object itself,
	''' so both references then share it. Code and Label copy only the text.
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

	Public Property CurrentValue() As GBasic.GBDouble
		Get
			CurrentValue = mvarCurrentValue
		End Get
		Set(ByVal Value As GBasic.GBDouble)
			mvarCurrentValue = Value
		End Set
	End Property

	Public Property EndValue() As GBasic.GBDouble
		Get
			EndValue = mvarEndValue
		End Get
		Set(ByVal Value As GBasic.GBDouble)
			mvarEndValue = Value
		End Set
	End Property

	Public Property StepValue() As GBasic.GBDouble
		Get
			StepValue = mvarStepValue
		End Get
		Set(ByVal Value As GBasic.GBDouble)
			mvarStepValue = Value
		End Set
	End Property

	Public Property Comment() As GBasic.GBString
		Get
			Comment = mvarComment
		End Get
		Set(ByVal Value As GBasic.GBString)
			mvarComment = Value
		End Set
	End Property

	''' <summary>
	''' RunningMode is given to the form before it opens. The dialog is modal, so Show returns only
	''' after it closes.
	''' </summary>
	Public Sub Show(Optional ByRef RunningMode As Boolean = False)
		' *********************************************************************
		' Show
		' créée le 2 octobre 2002
		'
		' *********************************************************************

		Dim NumCounterForm As frmNumCounter

		NumCounterForm = New frmNumCounter
		NumCounterForm.RunningMode = RunningMode
		NumCounterForm.NumCounter = Me
		NumCounterForm.ShowDialog()

	End Sub

	''' <summary>
	''' Defaults for a new counter: CurrentValue 1, StepValue 1, and a null EndValue, which
	''' IsExceeded treats as no limit.
	''' </summary>
	Private Sub Class_Initialize_Renamed()

		mvarCurrentValue.Value = 1
		mvarEndValue.SetNull()
		mvarStepValue.Value = 1

	End Sub
	Public Sub New()
		MyBase.New()
		Class_Initialize_Renamed()
	End Sub

	Private Sub Class_Terminate_Renamed()

		mvarCompanyCode = Nothing
		mvarCode = Nothing
		mvarLabel = Nothing
		mvarCurrentValue = Nothing
		mvarEndValue = Nothing
		mvarStepValue = Nothing
		mvarComment = Nothing

	End Sub
	''' <summary>
	''' Clears the field references when the object is collected.
	''' </summary>
	Protected Overrides Sub Finalize()
		Class_Terminate_Renamed()
		MyBase.Finalize()
	End Sub

	Public Function AddNew(ByRef GCommit As Boolean) As Boolean
		' *********************************************************************
		' AddNew
		' créée le : 2 oct. 2002
		'
		' Objective : Add a record into NumCounter
		'
		' *********************************************************************

		AddNew = GGlobal.MNumCounter.AddNew(Me, GCommit)

	End Function

	Public Function Update(ByRef GCommit As Boolean) As Boolean
		' *********************************************************************
		' Update
		' créée le : 26 mars 2002
		'
		' Objective : Update a NumCounter
		'
		' *********************************************************************

		Update = GGlobal.MNumCounter.Update(Me, GCommit)

	End Function

	Public Function Find(ByVal CompanyCode As GBasic.GBString, ByVal Code As GBasic.GBString) As Boolean
		' *********************************************************************
		' Find
		' créée le : 26 mars 2002
		'
		' Objective : Get the informations of a numCounter
		'
		' *********************************************************************

		Find = GGlobal.MNumCounter.Find(CompanyCode, Code, Me)

	End Function

	Public Function Delete(ByRef GCommit As Boolean) As Boolean
		' *********************************************************************
		' Delete
		' créée le : 2 oct. 2002
		'
		' Objective : Delete a record from NumCounter table
		'
		' *********************************************************************

		Delete = GGlobal.MNumCounter.Delete(Me, GCommit)

	End Function

	Public Function SetNextValue() As Boolean
		' *********************************************************************
		' SetNextValue
		' created : 2 oct. 2002
		'
		' *********************************************************************

		SetNextValue = GGlobal.MNumCounter.SetNextValue(Me)

	End Function

	Public Function GetCurrentValue(ByRef CurrentValue As String) As Boolean
		' *********************************************************************
		' GetCurrentValue
		' created : 2 oct. 2002
		'
		' *********************************************************************

		GetCurrentValue = GGlobal.MNumCounter.GetCurrentValue(Me, CurrentValue)

	End Function

	''' <summary>
	''' Returns False when EndValue is null, since the result is then never assigned. Otherwise,
	''' MNumCounter decides from the current, end and step values.
	''' </summary>
	Public Function IsExceeded() As Boolean
		' *********************************************************************
		' IsExceeded
		' created : 2 oct. 2002
		'
		' *********************************************************************

		If Not mvarEndValue.DoubleIsNull Then
			IsExceeded = GGlobal.MNumCounter.IsCurrentValueExceeded(mvarCurrentValue.Value, mvarEndValue.Value, mvarStepValue.Value)
		End If

	End Function
End Class
