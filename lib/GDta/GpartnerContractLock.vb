''' <summary>
''' The lock a catalogue publication holds on a contract (table PartnerContractLock).
''' </summary>
Public Class GpartnerContractLock
    Public Function IsPublicationRunning(ByVal partnerCompanyCode As GBString, ByVal partnerCode As GBString, ByVal contractCompanyCode As GBString, ByVal contractCode As GBString, ByVal mdb As GMDB) As Boolean
        Return FirstRow(mdb.Query("SELECT 1 FROM PartnerContractLock WHERE Partner_CompanyCode = ? AND Partner_Code = ? AND Contract_CompanyCode = ? AND Contract_Code = ?", _
                                  New Object() {partnerCompanyCode.Value, partnerCode.Value, contractCompanyCode.Value, contractCode.Value})) IsNot Nothing
    End Function
End Class
