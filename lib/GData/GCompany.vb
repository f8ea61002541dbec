''' <summary>
''' A company (ski area operator) of the main database: its name, options (CompanyOption rows), the
''' licence-key requirement and the mail server its reports are sent through.
''' </summary>
Public Class GCompany
    Inherits GDataObject

    Public Code As New GBString
    Public Name As New GBString
    Public WithDongle As New GBBoolean
    Public AutomaticMoreInfoCancel As New GBBoolean
    Public FreeBookInfo1_Code As New GBString
    Public FreeBookInfo2_Code As New GBString
    Public Mail As New GBString
    Public MailServerName As New GBString
    Public MailServerPort As Integer
    Public MailServerLogin As New GBString
    Public MailServerPwd As New GBString
    Public MailSSL As New GBBoolean
    Public PriceGroup_CompanyCode As New GBString
    Public PriceGroup_Code As New GBString

    Public Sub New()
        MyBase.New("Company", "Code")
    End Sub

    ''' <summary>True when the company holds the option (a row of CompanyOption, e.g. "SIEI").</summary>
    Public Function Allow(ByVal OptionCode As String) As Boolean
        Return GDB.Scalar("SELECT COUNT(*) FROM CompanyOption WHERE CompanyCode=? AND lower(Code)=lower(?)", Code.Value, OptionCode) > 0
    End Function
End Class
