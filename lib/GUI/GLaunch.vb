''' <summary>
''' Runs a handler once, as soon as the window events under way are over: a window that opens
''' from a model starts its report or graphic this way after it is shown.
''' </summary>
Public Class GLaunch
    Public Delegate Sub LaunchEventHandler()

    Private ReadOnly Handler As LaunchEventHandler
    Private WithEvents Timer As New Timer

    Public Sub New(ByVal Handler As LaunchEventHandler)
        Me.Handler = Handler
        Timer.Interval = 1
        Timer.Start()
    End Sub

    Private Sub Timer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Timer.Tick
        Timer.Stop()
        Timer.Dispose()
        Handler.Invoke()
    End Sub
End Class
