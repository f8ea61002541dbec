''' <summary>
''' The status bar of a main window: State shows a state's text, or the text given.
''' </summary>
Public Class GStatusBar
    Private ReadOnly Bar As System.Windows.Forms.StatusBar

    Public Sub New(ByVal Bar As System.Windows.Forms.StatusBar)
        Me.Bar = Bar
        State(GDeclaration.SBStateErrors.SBSEReady)
    End Sub

    ''' <summary>Text, or when it is empty the ready text.</summary>
    Public Sub State(ByVal StateCode As Integer, Optional ByVal Text As String = "")
        If Text = String.Empty Then Text = GUIGlobal.GU.Translator.GetGlobalMessage(GDeclaration.EGGUIDglobalMessages.EReady)
        Bar.Text = Text
        Bar.Refresh()
    End Sub
End Class
