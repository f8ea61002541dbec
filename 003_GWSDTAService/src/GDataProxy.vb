''' <summary>
''' The contractors' configs the application started with; one it doesn't hold yet is read from
''' the database it was given, and kept.
''' </summary>
Public Class GDataProxy

  Private Shared ReadOnly _configs As New Dictionary(Of String, GDta.GConfig)
  Private Shared _mdb As GMDB

  Public Shared Sub Init(ByVal configs As List(Of GDta.GConfig), ByVal mdb As GMDB)
    SyncLock _configs
      _configs.Clear()
      For Each config As GDta.GConfig In configs
        _configs(config.CompanyCode.Value) = config
      Next
      _mdb = mdb
    End SyncLock
  End Sub

  ''' <summary>
  ''' Nothing when the company has no config.
  ''' </summary>
  Public Shared Function GetConfig(ByVal companyCode As String) As GDta.GConfig
    SyncLock _configs
      Dim config As GDta.GConfig = Nothing
      If Not _configs.TryGetValue(companyCode, config) AndAlso _mdb IsNot Nothing Then
        config = GDta.GGDta.GetConfig(New GBString(companyCode), _mdb)
        If config IsNot Nothing Then _configs(companyCode) = config
      End If
      Return config
    End SyncLock
  End Function

End Class
