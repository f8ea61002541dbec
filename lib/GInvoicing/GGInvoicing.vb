''' <summary>
''' The invoicing library (GI): the invoicing database (DSN GInvoicing, one for all companies,
''' each row under its CompanyCode) with the contract customers' invoices, their details and
''' payments, and its texts (MMessage, DSN GMGInvoicing; domain 12 = kinds of invoice payment).
''' </summary>
Public Class GGInvoicing

    Public Const DSN As String = "GInvoicing"

    Private ReadOnly mDB As New GMDB
    Public MMessage As New GMMessage

    Public ReadOnly Property BaseType() As GBasic.GDeclaration.EDBDriverType
        Get
            Return mDB.BaseType
        End Get
    End Property

    ''' <summary>Opens the invoicing database and its texts for a company of the main database.</summary>
    Public Function Init(ByVal CompanyCode As GBString) As Boolean
        Dim Company As New GData.GCompany
        If Not GData.GDGlobal.GD.FindCompany(CompanyCode, Company) Then
            GBGlobal.GB.Error.InitWithString("Unknown company", GBasic.GDeclaration.EErrorLevel.ELError, "GGInvoicing", "Init", CompanyCode.Value)
            Return False
        End If
        MMessage.Init("GMGInvoicing")
        Return mDB.Init(DSN)
    End Function

    Public Function ExecuteQueryWithResultNoNbr(ByVal SQL As String, ByRef RS As GMDBResultSet) As Boolean
        Return mDB.ExecuteQueryWithResultNoNbr(SQL, RS)
    End Function

End Class
