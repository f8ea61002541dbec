''' <summary>
''' A cash desk (point of sale) of a company: the machine key that names it (LockKey), its type, its
''' central/master desks for data transfer, the automat settings and who is connected on it.
''' </summary>
Public Class GCashDesk
    Inherits GDataObject

    Public Code As New GBString
    Public CompanyCode As New GBString
    Public Label As New GBString
    Public LockKey As New GBString
    Public TypeCode As Integer
    Public Central As New GBBoolean
    ''' <summary>
    ''' An empty Master_Code means the desk has no master, and FindMaster then returns False without
    ''' loading anything.
    ''' </summary>
    Public Master_Code As New GBString
    Public AutomatType As New GBLong
    Public AutomatUserCode As New GBString
    Public AutomatCaskDeskModelCode As New GBString
    Public AutomatPaymentType As New GBString
    Public AutomatCashPaymentType As New GBString
    Public AutomatChangeValidityHour As New GBDate
    Public AutomatStopCashDeskHour As New GBDate
    Public AutomatSendTransactionsHour As New GBDate
    Public AutomatRestartHour As New GBDate
    Public AutomatStartHour As New GBDate
    Public AutomatDisplayMode As GDeclaration.EAutomatDisplayMode
    Public AutomatReceiptRequired As New GBBoolean
    Public AutomatDisplayTermAmount As New GBBoolean
    Public AutomatSendOnDisk As New GBBoolean
    Public AutomatForceDeposit As New GBBoolean
    Public AutoReceiveInventory As Boolean
    Public AutomatLanguage1 As Short
    Public AutomatLanguage2 As Short
    Public AutomatLanguage3 As Short
    Public AutomatLanguage4 As Short
    Public AutomatLanguage5 As Short
    Public AutomatLanguage6 As Short
    Public AReloadEnabled As New GBBoolean
    Public AutomatReloadPriceGroupCode As New GBString
    Public AReloadPGroup_CompanyCode As New GBString
    Public AExtensionEnabled As New GBBoolean
    Public AutomatExtensionPriceGroupCode As New GBString
    Public AExtensionPGroup_CompanyCode As New GBString
    Public APayLaterEnabled As New GBBoolean
    Public APayLaterFilter_Code As New GBString
    Public APayLaterFilter_CompanyCode As New GBString
    Public APayLaterFilter_GroupType As New GBString
    Public ConnectedUser_Code As New GBString
    Public ConnectedModel_Code As New GBString
    ''' <summary>
    ''' Connect sets ConnectedSession and Disconnect resets it to 0. Disconnect uses it to tell
    ''' whether the caller still owns the connection.
    ''' </summary>
    Public ConnectedSession As Integer

    Public Sub New()
        MyBase.New("CashDesk", "CompanyCode,Code")
    End Sub

    Public Function TypeCodeIs(ByVal TypeCode As Integer) As Boolean
        Return Me.TypeCode = TypeCode
    End Function

    ''' <summary>The cash desk this one transfers its data with (Master_Code), in Master.</summary>
    Public Function FindMaster(ByRef Master As GCashDesk, ByVal Direction As GDeclaration.ETransmissionDirection) As Boolean
        ' A Master passed in is reused and filled in place. When it is Nothing a new one is made,
        ' so the caller holds an object even when the result is False.
        If Master Is Nothing Then Master = New GCashDesk
        ' The master is looked up in this desk's own company. AndAlso skips LoadKey when no master
        ' code is set.
        Return Master_Code.Value <> "" AndAlso Master.LoadKey(CompanyCode.Value, Master_Code.Value)
    End Function

    ''' <summary>Records the cashier and cash desk model working on this desk for a session.</summary>
    Public Function Connect(ByVal Model As GCashDeskModel, ByVal UserCode As GBString, ByVal Session As Integer) As Boolean
        ' The fields change in memory before Update runs, so they keep the new values even when
        ' Update returns False.
        ConnectedUser_Code.Value = UserCode.Value
        ConnectedModel_Code.Value = Model.Code.Value
        ConnectedSession = Session
        Return Update()
    End Function

    ''' <summary>Ends the session opened by Connect.</summary>
    Public Function Disconnect(ByVal Session As Integer) As Boolean
        ' A later Connect takes the desk over. Suppose Connect ran with session 7 and then
        ' Disconnect(3) is called: user, model and session stay as they are, nothing is written,
        ' and the result is still True.
        If ConnectedSession <> Session Then Return True
        ConnectedUser_Code.Value = ""
        ConnectedModel_Code.Value = ""
        ConnectedSession = 0
        Return Update()
    End Function

    Public Shared Function MakeItemListWithoutCode(ByVal Company As GCompany, ByVal WithEmpty As Boolean) As GItemList
        ' Only the company's desks are listed, selected by the CompanyCode=? filter with the
        ' company's code, and "Label" is passed as the column for their items.
        Return ItemList(Of GCashDesk)(WithEmpty, "Label", "CompanyCode=?", Company.Code.Value)
    End Function
End Class
