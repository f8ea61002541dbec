''' <summary>
''' The program's last resort for an error no code caught: the error is shown to the user in a
''' message box (and the program goes on where the framework allows it).
''' </summary>
Public NotInheritable Class HandleException

    Private Shared Active As Boolean

    ''' <summary>Catches the errors left uncaught on the windows' thread and on any other thread.</summary>
    Public Shared Sub ActivateExceptionHandler()
        If Active Then Exit Sub
        Active = True
        Application.SetUnhandledExceptionMode(UnhandledExceptionMode.CatchException)
        AddHandler Application.ThreadException, Sub(sender, e) Show(e.Exception)
        AddHandler AppDomain.CurrentDomain.UnhandledException, Sub(sender, e) Show(TryCast(e.ExceptionObject, Exception))
    End Sub

    Private Shared Sub Show(ByVal Ex As Exception)
        If Ex Is Nothing Then Exit Sub
        MessageBox.Show(Ex.ToString(), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub

End Class
