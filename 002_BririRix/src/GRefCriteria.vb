''' <summary>
''' Holds one RefCriteria entry: a code, its data type and two flag values. These are filled either
''' by the four-argument constructor or by Find, which asks GGlobal.MRefCriteria to load the entry
''' into this object.
''' </summary>
Friend Class GRefCriteria
	' *********************************************************************************
	' class GRefCriteria
	' created : 31 mars 2002
	'
	' Management of RefCriteria table
	' *********************************************************************************

	Public Code As Short
	Public DataType As GDeclaration.EDataType
	Public Flag As Short
	Public ComparisonFlag As Short

	Public Sub New()

	End Sub

	Public Sub New(ByVal Code As Short, ByVal DataType As GDeclaration.EDataType, ByVal Flag As Short, ByVal ComparisonFlag As Short)

		Me.Code = Code
		Me.DataType = DataType
		Me.Flag = Flag
		Me.ComparisonFlag = ComparisonFlag

	End Sub

	''' <summary>
	''' Passes the ERefCriteria code and this object to MRefCriteria.Find to be filled.
	''' </summary>
	Public Function Find(ByRef Code As GDeclaration.ERefCriteria) As Boolean
		' *********************************************************************
		' Find
		' created : 31 mars 2002
		'
		' Objective : find a RefCriteria
		'
		' *********************************************************************

		Find = GGlobal.MRefCriteria.Find(Code, Me)

	End Function

End Class
