''' <summary>
''' Plain record for a RefInfo row. Find fills it through GGlobal.MRefInfo.
''' </summary>
Friend Class GRefInfo
	' *********************************************************************************
	' class GRefInfo
	' created : 22 mars 2002
	'
	' Management of RefInfo table
	' *********************************************************************************

	Public Code As Short
	''' <summary>
	''' Stored as a Byte, although the constructor takes EDataType. Clone casts it back to the enum.
	''' </summary>
	Public DataType As Byte
	Public Flag As Short
	Public Translatable As Boolean
	Public Label As String

	Public Sub New()

	End Sub

	Public Sub New(ByVal Code As GDeclaration.ERefInfoCode, ByVal DataType As GDeclaration.EDataType, ByVal Flag As Short, ByVal Translatable As Boolean, ByVal Label As String)

		Me.Code = Code
		Me.DataType = DataType
		Me.Flag = Flag
		Me.Translatable = Translatable
		Me.Label = Label

	End Sub

	''' <summary>
	''' Every field is a value type or a String, so the copy shares no mutable state with the
	''' original.
	''' </summary>
	Public Function Clone() As GRefInfo
		' *********************************************************************
		' Clone
		' created : 29 mars 2002
		'
		' Objective : Duplicate RefInfo
		'
		' *********************************************************************

		Clone = New GRefInfo(CType(Code, GDeclaration.ERefInfoCode), CType(DataType, GDeclaration.EDataType), Flag, Translatable, Label)

	End Function

	Public Function Find(ByRef Code As GDeclaration.ERefInfoCode) As Boolean
		' *********************************************************************
		' Find
		' created : 31 mars 2002
		'
		' Objective : find a RefInfo
		'
		' *********************************************************************

		Find = GGlobal.MRefInfo.Find(Code, Me)

	End Function

	''' <summary>
	''' Numbers and amounts count as numeric, dates do not: only ITInteger and ITDate return True.
	''' </summary>
	Public Function IsNumeric() As Boolean
		' *********************************************************************
		' IsNumeric
		'
		' Objective :  TRUE if the RefInfo_Code reffers to a Numeric Value
		'
		' *********************************************************************

		IsNumeric = (DataType = GDeclaration.EDataType.ITDate) Or (DataType = GDeclaration.EDataType.ITInteger)

	End Function
End Class
