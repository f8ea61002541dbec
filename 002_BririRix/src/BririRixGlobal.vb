#Region "BririRix"
Public Class BririRixGlobal


    Public ReadOnly Property GGEXP() As GBririRix
        Get
            Return GGlobal.GGEXPI
        End Get
    End Property

    ''' <summary>
    ''' Creates the shared GBririRix and clears InitOK only on the first construction. Later
    ''' instances reuse it and leave InitOK untouched.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()
        If GGlobal.GGEXPI Is Nothing Then
            GGlobal.GGEXPI = New GBririRix

            GGlobal.InitOK = False
        End If
    End Sub

    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub
End Class
#End Region
