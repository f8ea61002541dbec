' Turns data from the sales message service and from permission views into read-only objects for
' callers. GNotification copies one service notification, maps its severity, picks the description
' text in the requested language and sorts by ValidFrom. GPermission wraps a PermissionView, fixes
' its reload status once at construction from the view's validity and GGlobal.bUseReload, and lets
' a permission mark itself on its parent ReadKCView as the one to extend. GetNotificationsAnswer
' pairs a GetNotificationsResult with the notifications array.
Option Strict On
Option Explicit On


Imports GBasicCS.GBTypes
Imports GDevice.GDeclaration.EContext
Imports GSDControl

' GNotification récupéré du SalesMessageService.
Public Class GNotification
    Implements System.IComparable(Of GNotification)

    Private _id As String
    Private _name As String
    Private _description As String
    Private _severity As SeverityLevel
    Private _validFrom As Date
    Private _validTo As Date
    Private _recipients As String()

    ''' <summary>
    ''' Severity values other than Error, Info and Warning leave _severity at its default. The
    ''' description is the first localized text whose language code maps to lang; when none matches,
    ''' or the matched text is empty, the first text is used, and a Nothing or empty description
    ''' list gives an empty string.
    ''' </summary>
    Friend Sub New(ByVal notification As GACDTA.SalesMessageService.Notification, ByVal lang As GDeclaration.ELanguageAutomat)
        With notification
            _id = .Id
            _name = .Name
            _validFrom = .ValidFrom
            _validTo = .ValidTo
            _recipients = .Recipients
        End With

        Select Case notification.Severity
            Case GACDTA.SalesMessageService.SeverityTypeEnum.Error
                _severity = SeverityLevel.Error
            Case GACDTA.SalesMessageService.SeverityTypeEnum.Info
                _severity = SeverityLevel.Info
            Case GACDTA.SalesMessageService.SeverityTypeEnum.Warning
                _severity = SeverityLevel.Warn
        End Select

        If notification.Description Is Nothing OrElse notification.Description.Length = 0 Then
            _description = String.Empty
        Else
            Dim g7Lang As GDeclaration.ELanguageAutomat

            For Each loctext In notification.Description
                If TryGetG7Lang(loctext.LanguageCode, g7Lang) AndAlso g7Lang = lang Then
                    _description = loctext.Text
                    Exit For
                End If
            Next

            If String.IsNullOrEmpty(_description) Then
                _description = notification.Description(0).Text
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only the part before the first underscore or hyphen is parsed, case-insensitively, against
    ''' ELanguageAutomat: fr_FR and FR-be both parse the token fr. Enum.Parse also accepts numeric
    ''' strings; a token naming no value throws inside the Try and the function returns False.
    ''' </summary>
    Private Shared Function TryGetG7Lang(ByVal lang As String, ByRef g7Lang As GDeclaration.ELanguageAutomat) As Boolean
        Dim langTokens = lang.Split("_"c, "-"c)

        Try
            g7Lang = CType([Enum].Parse(GetType(GDeclaration.ELanguageAutomat), langTokens(0), True), GDeclaration.ELanguageAutomat)
            Return True
        Catch
            Return False
        End Try
    End Function

    Public ReadOnly Property Id As String
        Get
            Return _id
        End Get
    End Property

    Public ReadOnly Property Name As String
        Get
            Return _name
        End Get
    End Property

    Public ReadOnly Property Description As String
        Get
            Return _description
        End Get
    End Property

    Public ReadOnly Property Severity As SeverityLevel
        Get
            Return _severity
        End Get
    End Property

    Public ReadOnly Property ValidFrom As Date
        Get
            Return _validFrom
        End Get
    End Property

    Public ReadOnly Property ValidTo As Date
        Get
            Return _validTo
        End Get
    End Property

    Public ReadOnly Property Recipients As String()
        Get
            Return _recipients
        End Get
    End Property

    ''' <summary>
    ''' Orders notifications by ValidFrom ascending, so sorting puts the earliest valid first.
    ''' </summary>
    Public Function CompareTo(ByVal other As GNotification) As Integer Implements System.IComparable(Of GNotification).CompareTo
        Return ValidFrom.CompareTo(other.ValidFrom)
    End Function
End Class

' Permet de connaitre l'etat d'une permission
Public Class GPermission

    Private _pReloadStatus As PReloadStatusEnum
    ''' <summary>
    ''' The ReadKCView this permission belongs to; SelectToBeExtended writes into it.
    ''' </summary>
    Private _parent As ReadKCView

    Friend PermissionView As PermissionView
    Friend collExtTicketCodes As New GBasic.GCollectionString

    Friend Property PReloadStatus() As PReloadStatusEnum
        Get
            Return _pReloadStatus
        End Get
        Set(ByVal Value As PReloadStatusEnum)
            _pReloadStatus = Value
        End Set
    End Property

    ''' <summary>
    ''' Reload status is fixed here: a view not valid at datetimeCheckValid gives NoLongerValid; a
    ''' valid one gives CanExtend only when it is reloadable and GGlobal.bUseReload, set by
    ''' GInit.CheckReloadExtension, is True, otherwise CannotExtend. A later change to bUseReload is
    ''' not picked up by an existing instance.
    ''' </summary>
    Friend Sub New(ByVal permView As PermissionView, ByVal parentView As ReadKCView, ByVal datetimeCheckValid As DateTime)
        Me.PermissionView = permView
        _parent = parentView

        If permView.IsValid(datetimeCheckValid) Then
            If permView.IsReloadable() And GGlobal.bUseReload Then
                Me.PReloadStatus = PReloadStatusEnum.CanExtend
            Else
                Me.PReloadStatus = PReloadStatusEnum.CannotExtend
            End If
        Else
            Me.PReloadStatus = PReloadStatusEnum.NoLongerValid
        End If

    End Sub

    Friend ReadOnly Property Parent() As ReadKCView
        Get
            Return Me._parent
        End Get
    End Property

    ' Set the PermissionToBeExtended property of the parent ReadKCView
    Public Function SelectToBeExtended() As Boolean
        ' Only a CanExtend permission can be selected; it replaces whatever permission the parent
        ' had marked before.
        If Me.PReloadStatus <> PReloadStatusEnum.CanExtend Then Return False

        Me.Parent.PermissionToBeExtended = Me
        Return True
    End Function

    Public ReadOnly Property bExtensionOK() As Boolean
        Get
            Return Me.PReloadStatus = PReloadStatusEnum.CanExtend
        End Get
    End Property

    Public ReadOnly Property IsAlreadyUsed() As Boolean
        Get
            Return Me.PermissionView.IsAlreadyUsed()
        End Get
    End Property

    Public ReadOnly Property IsDeposit() As Boolean
        Get
            Return Me.PermissionView.IsDeposit()
        End Get
    End Property

    Public ReadOnly Property IsCapableLastUse() As Boolean
        Get
            Return Me.PermissionView.IsCapableLastUse()
        End Get
    End Property

    Public ReadOnly Property LastUseDate() As Date
        Get
            Return Me.PermissionView.LastUseDate()
        End Get
    End Property

    Public ReadOnly Property CashDeskCode() As String
        Get
            Return Me.PermissionView.CashDeskCode
        End Get
    End Property

    Public ReadOnly Property EndValidity() As Date
        Get
            Return Me.PermissionView.EndValidityDate
        End Get
    End Property

    Public ReadOnly Property TicketNumber As Integer
        Get
            Return Me.PermissionView.TicketNumber
        End Get
    End Property

    Public ReadOnly Property TicketCode As String
        Get
            Return Me.PermissionView.TicketCode
        End Get
    End Property

    Public ReadOnly Property TicketUsage As Short
        Get
            Return Me.PermissionView.TicketUsage
        End Get
    End Property

    ''' <summary>
    ''' Each read looks the ticket up by code and usage in the current company and returns its label
    ''' in CurrentLanguage; an empty code or a failed lookup falls back to the view's own label.
    ''' </summary>
    Public ReadOnly Property TicketLabel As String
        Get
            Dim ticket As New GData.GTicket

            If Not String.IsNullOrEmpty(Me.TicketCode) AndAlso GD.FindTicketWithoutKey(UI.CompanyCode, New GBasic.GBString(Me.TicketCode), Me.TicketUsage, ticket) Then
                Return MTicket.FindILabel(CurrentLanguage, ticket)
            End If

            Return Me.PermissionView.Label
        End Get
    End Property

    ''' <summary>
    ''' Copies the view's properties into the public DisplayProperty type; always returns an array,
    ''' empty when the view has none.
    ''' </summary>
    Public Function GetDisplayProperties() As DisplayProperty()
        Dim props As New List(Of DisplayProperty)

        If Me.PermissionView.GetDisplayProperties() IsNot Nothing Then
            For Each prop In Me.PermissionView.GetDisplayProperties()
                props.Add(New DisplayProperty(prop))
            Next
        End If

        Return props.ToArray()
    End Function

    ''' <summary>
    ''' Returns Nothing when there is no view, otherwise the view's label.
    ''' </summary>
    Public Overrides Function toString() As String
        If Me.PermissionView Is Nothing Then
            Return Nothing
        Else
            Return Me.PermissionView.Label
        End If

    End Function

    ''' <summary>
    ''' Copy of a PermissionView.DisplayProperty, so callers get the name and value without the view
    ''' type.
    ''' </summary>
    Public Structure DisplayProperty
        Private _name As String
        Private _value As String

        Friend Sub New(ByVal prop As PermissionView.DisplayProperty)
            _name = prop.Name
            _value = prop.Value
        End Sub

        Public ReadOnly Property Name() As String
            Get
                Return Me._name
            End Get
        End Property

        Public ReadOnly Property Value() As String
            Get
                Return Me._value
            End Get
        End Property
    End Structure
End Class

''' <summary>
''' A default instance has Notifications as Nothing and Result at the enum's default value.
''' </summary>
Public Structure GetNotificationsAnswer
    Private _result As GetNotificationsResult
    Private _notifications As GNotification()

    Public ReadOnly Property Result() As GAutomat.GetNotificationsResult
        Get
            Return _result
        End Get
    End Property

    Public ReadOnly Property Notifications() As GAutomat.GNotification()
        Get
            Return _notifications
        End Get
    End Property

    ''' <summary>
    ''' Used for a result without a list, so Notifications is Nothing.
    ''' </summary>
    Friend Sub New(ByVal answerResult As GetNotificationsResult)
        _result = answerResult
        _notifications = Nothing
    End Sub

    ''' <summary>
    ''' Result is derived from the list: a non-empty array gives OK, while Nothing or an empty array
    ''' gives NoneFound.
    ''' </summary>
    Friend Sub New(ByVal notificationList As GNotification())
        _notifications = notificationList

        If notificationList IsNot Nothing AndAlso notificationList.Length > 0 Then
            _result = GAutomat.GetNotificationsResult.OK
        Else
            _result = GAutomat.GetNotificationsResult.NoneFound
        End If
    End Sub
End Structure
