''' <summary>Helpers of a window (Frm): its title and place.</summary>
Public Class GForm
    Public Frm As Form

    ''' <summary>Centres the window on the screen, or in its MDI parent.</summary>
    Public Sub CenterScreen()
        Dim Area As Rectangle = If(Frm.MdiParent IsNot Nothing, Frm.MdiParent.ClientRectangle, Screen.FromControl(Frm).WorkingArea)
        Frm.Location = New Point(Math.Max(0, (Area.Width - Frm.Width) \ 2), Math.Max(0, (Area.Height - Frm.Height) \ 2))
    End Sub

    ''' <summary>"Application - Company - User", then Info when there is one.</summary>
    Public Sub Title(ByVal Application As GPLApplication.ApplicationEnum, ByVal Company As String, ByVal User As String, Optional ByVal Info As String = "")
        Dim Text As String = New GPLApplication.GGPLApplication().GetApplicationTitle(Application)
        For Each Part As String In New String() {Company, User, Info}
            If Trim(Part) <> String.Empty Then Text &= " - " & Trim(Part)
        Next
        Frm.Text = Text
    End Sub
End Class
