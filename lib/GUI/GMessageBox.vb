''' <summary>The library's message boxes: its Yes/No questions and plain notices.</summary>
Public Class GMessageBox

    ''' <summary>Asks question Type (by default: delete?) with Yes and No; the answer.</summary>
    Public Shared Function Display(Optional ByVal Type As GDeclaration.ETypeMessageBox = GDeclaration.ETypeMessageBox.EDelete) As MsgBoxResult
        Dim Text As String = GUIGlobal.GU.Translator.MMessage.FindMessage(GDeclaration.EGUIDomain.EDQuestions, Type)
        Return MsgBox(Text, MsgBoxStyle.Question Or MsgBoxStyle.YesNo)
    End Function

    Public Shared Sub Exclamation(ByVal Message As String, Optional ByVal Title As String = "")
        MsgBox(Message, MsgBoxStyle.Exclamation, Title)
    End Sub

    Public Shared Sub Information(ByVal Message As String, Optional ByVal Title As String = "")
        MsgBox(Message, MsgBoxStyle.Information, Title)
    End Sub
End Class
