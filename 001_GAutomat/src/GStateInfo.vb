' Classe de lecture écriture des états
Public Class GStateInfo
    ''' <summary>
    ''' The supervision state file of one cash desk, read and written through sections State, Feeder
    ''' and Command; Init must run before any other member uses it.
    ''' </summary>
    Private StateSuper As New GBasic.GConfig
    Private Const SECTSTATE As String = "State"
    Private Const SECTCOMMAND As String = "Command"

    Public Function Init(ByVal cashDeskCode As String) As Boolean
        If Not GB.Init(True) Then Return False
        StateSuper.bUseOpenFile = True
        ' The file is GB.GPath\SupervisionAutomat\<cashDeskCode>.txt, so each cash desk keeps its
        ' own states; the function returns False only when GB.Init fails.
        StateSuper.Init(GB.GPath & "\SupervisionAutomat\" & cashDeskCode & ".txt")
        Return True
    End Function
    Public Sub Write_AutomatState(ByVal vData As GDeclaration.EStateSuper)
        StateSuper.WriteInteger(SECTSTATE, "Automat", CType(vData, Short))
    End Sub
    Public Function Read_AutomatState() As GDeclaration.EStateSuper
        Dim retour As Integer
        ' A key that was never written reads as 0, which is then cast to the enum.
        StateSuper.ReadLong(SECTSTATE, "Automat", 0, retour)
        Return CType(retour, GDeclaration.EStateSuper)
    End Function
    Public Sub Write_ReceiptState(ByVal vData As GDeclaration.EReceiptState)
        StateSuper.WriteLong(SECTSTATE, "Receipt", CType(vData, Short))
    End Sub
    Public Function Read_ReceiptState() As GDeclaration.EReceiptState
        Dim retour As Integer
        StateSuper.ReadLong(SECTSTATE, "Receipt", 0, retour)
        Return CType(retour, GDeclaration.EReceiptState)
    End Function
    Public Sub Write_SendTransactionState(ByVal vData As Boolean)
        StateSuper.WriteBoolean(SECTSTATE, "SendTransaction", vData)
    End Sub
    Public Function Read_SendTransactionState() As Boolean
        Dim retour As Boolean
        StateSuper.ReadBoolean(SECTSTATE, "SendTransaction", False, retour)
        Return retour
    End Function
    Public Sub Write_SendTransactionDate(ByVal vData As Date)
        StateSuper.WriteDate(SECTSTATE, "SendTransactionDate", vData)
    End Sub
    Public Function Read_SendTransactionDate() As Date
        Dim retour As Date
        ' Before any send was recorded, this returns 1 January 2000.
        StateSuper.ReadDate(SECTSTATE, "SendTransactionDate", New Date(2000, 1, 1), retour)
        Return retour
    End Function
    Public Sub Write_NumberOfTransactions(ByVal vData As Short)
        StateSuper.WriteInteger(SECTSTATE, "Transactions", vData)
    End Sub
    Public Function Read_NumberOfTransactions() As Short
        Dim retour As Short
        StateSuper.ReadInteger(SECTSTATE, "Transactions", 0, retour)
        Return retour
    End Function
    Public Sub Write_FeederState1(ByVal vData As GDeclaration.EFeederState)
        StateSuper.WriteInteger("Feeder", "State1", CType(vData, Short))
    End Sub
    Public Sub Write_FeederState2(ByVal vData As GDeclaration.EFeederState)
        StateSuper.WriteInteger("Feeder", "State2", CType(vData, Short))
    End Sub
    ''' <summary>
    ''' Combines both feeders into one state; a single empty feeder beside a working one still gives
    ''' EFS_OK.
    ''' </summary>
    Public Function Read_FeederState() As GDeclaration.EFeederState
        Dim state1 As GDeclaration.EFeederState = Read_FeederState1()
        Dim state2 As GDeclaration.EFeederState = Read_FeederState2()
        ' State2 left unknown means a writer that reported only feeder 1, so that value stands
        ' alone.
        If state2 = GDeclaration.EFeederState.EFS_UNKNOWN Then ' On utilise l'ancien système qui ne testait qu'un chargeur ou que le chargeur 1
            Return state1
        ElseIf state1 = GDeclaration.EFeederState.EFS_UNKNOWN Then
            Return GDeclaration.EFeederState.EFS_UNKNOWN
        ElseIf state1 = GDeclaration.EFeederState.EFS_EMPTY And state2 = GDeclaration.EFeederState.EFS_EMPTY Then
            Return GDeclaration.EFeederState.EFS_EMPTY
        ElseIf state1 = GDeclaration.EFeederState.EFS_NEAR_EMPTY And state2 <> 0 Or state2 = GDeclaration.EFeederState.EFS_NEAR_EMPTY And state1 <> 0 Then
            Return GDeclaration.EFeederState.EFS_NEAR_EMPTY
        Else ' On a bourré un des deux chargeurs
            Return GDeclaration.EFeederState.EFS_OK
        End If
    End Function
    Public Function Read_FeederState1() As GDeclaration.EFeederState
        Dim retour As Short
        StateSuper.ReadInteger("Feeder", "State1", 0, retour)
        Return CType(retour, GDeclaration.EFeederState)
    End Function
    Public Function Read_FeederState2() As GDeclaration.EFeederState
        Dim retour As Short
        StateSuper.ReadInteger("Feeder", "State2", 0, retour)
        Return CType(retour, GDeclaration.EFeederState)
    End Function
    ' Fonction de lecture de l'état de GCancel
    Public Sub GetPause(ByRef bPause As Boolean, ByRef msg As String)
        ' The outputs are reset first, so a missing or zero Mode gives no pause and an empty
        ' message.
        bPause = False : msg = ""
        Dim commandState As Short
        StateSuper.ReadInteger(SECTCOMMAND, "Mode", 0, commandState)
        ' Any nonzero Mode counts as a pause; SetPause writes only 1 or 0.
        If commandState = 0 Then ' Pas de commande
            Exit Sub
        End If
        bPause = True
        ' The message is stored on one line with "|" in place of line breaks, and here they are
        ' turned back. "Closed|Back soon" becomes two lines, and so does any "|" the message held
        ' itself.
        StateSuper.ReadString(SECTCOMMAND, "Msg", "", msg, False) : Dim tmpString As New GBasic.GBString : tmpString.Value = msg : tmpString.Replace("|", vbCrLf) : msg = tmpString.Value
    End Sub
    Public Sub SetPause(ByVal bPause As Boolean, ByVal msg As String)
        ' This is the reverse of GetPause: line breaks become "|" so that the message fits on one
        ' line of the file.
        Dim tmpString As New GBasic.GBString With {.Value = msg} : tmpString.Replace(vbCrLf, "|") : msg = tmpString.Value
        StateSuper.WriteInteger(SECTCOMMAND, "Mode", CType(IIf(bPause, 1, 0), Short))
        ' The message is written even when the pause is lifted, but GetPause ignores it while Mode
        ' is 0.
        StateSuper.WriteString(SECTCOMMAND, "Msg", msg)
    End Sub

End Class
