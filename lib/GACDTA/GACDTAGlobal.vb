''' <summary>
''' The DTA access-control library's shared state: its database (DSN "GACDTA") and its proxy
''' over the sale data.
''' </summary>
Public Module GACDTAGlobal

    Private mDB As GBasic.GMDB

    ''' <summary>
    ''' The GACDTA database, opened on first use.
    ''' </summary>
    Friend ReadOnly Property DB As GBasic.GMDB
        Get
            If mDB Is Nothing Then
                Dim base As New GBasic.GMDB
                If Not base.Init("GACDTA") Then Return Nothing
                mDB = base
            End If
            Return mDB
        End Get
    End Property

    ''' <summary>
    ''' Reads of the DTA set-up and of the sale data as DTA sees it.
    ''' </summary>
    Public Class GDataProxy

        ''' <summary>
        ''' The DTA connection settings; Nothing when none are stored.
        ''' </summary>
        Public Shared Function GetConfig() As GCConfig
            Return GCConfig.Read()
        End Function

    End Class

End Module
