''' <summary>
''' A client of the CRM (table Client).
''' </summary>
Public Class GClient
    Public CompanyCode As New GBString
    Public Code As New GBString
    Public Name As New GBString
    Public SurName As New GBString
    Public Sex As New GBString
    Public MobilNumber As New GBString
    Public Mail As New GBString
    Public TelephonNumber As New GBString
    Public BirthDate As New GBDate

    ''' <summary>
    ''' BirthDate starts as null, so a client that was never read has no birth date. Code such as
    ''' UpdateClientInfoToEdit then shows it as "".
    ''' </summary>
    Public Sub New()
        BirthDate.SetDateNull()
    End Sub

    ''' <summary>
    ''' Loads all nine fields from a Client row, which must contain each column named here. Note
    ''' that the row's column is "Surname", not "SurName".
    ''' </summary>
    Friend Sub Read(ByVal Row As DataRow)
        CompanyCode.SQLToVB(Row("CompanyCode"))
        Code.SQLToVB(Row("Code"))
        Name.SQLToVB(Row("Name"))
        SurName.SQLToVB(Row("Surname"))
        Sex.SQLToVB(Row("Sex"))
        MobilNumber.SQLToVB(Row("MobilNumber"))
        Mail.SQLToVB(Row("Mail"))
        TelephonNumber.SQLToVB(Row("TelephonNumber"))
        BirthDate.SQLToVB(Row("BirthDate"))
    End Sub
End Class
