' Declares the contract for export workers: Run processes one table export, and the Is…Allowed
' functions answer, for an export type, whether operations, late or early functions, balancing or
' limits apply.
Option Strict Off
Option Explicit On

Friend Interface GWTInterface
	Function Run(ByRef TableExp As GTableExp) As Boolean
	Function IsOperationAllowed(ByRef TypeExp As GDeclaration.EExportType) As Boolean
	Function IsLateFunctionAllowed(ByRef TypeExp As GDeclaration.EExportType) As Boolean
	Function IsEarlyFunctionAllowed(ByRef TypeExp As GDeclaration.EExportType) As Boolean
	Function IsBalancingAllowed(ByRef TypeExp As GDeclaration.EExportType) As Boolean
	
	Function IsLimitAllowed(ByRef TypeExp As GDeclaration.EExportType) As Boolean
	
End Interface
