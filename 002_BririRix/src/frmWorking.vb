' Shows the progress of one batch run: on its first activation it runs the assigned Batch, then
' shows a success or failure message and image, and on success enables viewing the archived
' output. DisplayStatus and WriteLine_Renamed update the status bar and log box, and do nothing
' when GGlobal.Automatic is set. Batch must be assigned before the form loads, because Load builds
' the title from its code. A shared default instance is kept for code that reaches the form
' through DefInstance.
Option Strict Off
Option Explicit On
Partial Friend Class frmWorking
	Inherits System.Windows.Forms.Form
	
	Private Enum EImage
		EError = 0
		EInfo = 1
		EProgress = 2
	End Enum
	
	Private Enum EfrmWorking
		ETitle = 0
		EcmdOK = 1
		EcmdDisplay = 2
		EWorking = 3
		ESuccess = 4
		EFail = 5
	End Enum
	
	Public Batch As GBatch
	
	Private Const PMESSAGE As Short = 1
	Private Const NBPANEL As Short = 1
	
	Private RunBatch As Boolean

	Public Sub New()
		MyBase.New()
		' Registers this object as the default instance only when DefInstance is creating it, or
		' when this form type is the entry point's class; any exception from the reflection
		' lookup, such as a missing entry point, is swallowed.
		If m_vb6FormDefInstance Is Nothing Then
			If m_InitializingDefInstance Then
				m_vb6FormDefInstance = Me
			Else
				Try
					If System.Reflection.Assembly.GetExecutingAssembly.EntryPoint.DeclaringType Is Me.GetType Then
						m_vb6FormDefInstance = Me
					End If
				Catch
				End Try
			End If
		End If
		InitializeComponent()
	End Sub

#Region "Upgrade Support "
	Private Shared m_vb6FormDefInstance As frmWorking
	Private Shared m_InitializingDefInstance As Boolean
	Public Shared Property DefInstance() As frmWorking
		Get
			' Creates a new default instance when none exists or the previous one was disposed
			' after closing.
			If m_vb6FormDefInstance Is Nothing OrElse m_vb6FormDefInstance.IsDisposed Then
				m_InitializingDefInstance = True
				m_vb6FormDefInstance = New frmWorking
				m_InitializingDefInstance = False
			End If
			DefInstance = m_vb6FormDefInstance
		End Get
		Set(ByVal Value As frmWorking)
			m_vb6FormDefInstance = Value
		End Set
	End Property
#End Region 
	
	Private Sub LoadMessage()
		' Reads Batch.Code, so Batch must already be set when Load runs.
		Me.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmWorking, EfrmWorking.ETitle) & " " & Batch.Code.Value
		cmdOK.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmWorking, EfrmWorking.EcmdOK)
		cmdDisplay.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmWorking, EfrmWorking.EcmdDisplay)
		lblTitle.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmWorking, EfrmWorking.EWorking) & "..."
	End Sub
	
	Private Sub frmWorking_Closed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Closed
		' Drops the batch reference when the window closes.
		Batch = Nothing
	End Sub
	
	Private Sub cmdDisplay_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDisplay.Click
		Dim myString As GBasic.GBString
		
		myString = New GBasic.GBString
		
		Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
		
		myString.Value = GGlobal.BatchFile.Path
		' Keeps the text left of the last backslash and then its final 14 characters; for
		' "C:\arch\ABCDEFGHIJKLMN\out.txt" this gives "ABCDEFGHIJKLMN", which is passed on to
		' build the archive title.
		myString.Value = Microsoft.VisualBasic.Right(Microsoft.VisualBasic.Left(myString.Value, myString.LastPosition("\", CompareMethod.Binary) - 1), 14)
		GGlobal.BatchFile.Show(GGlobal.MBatch.GetArchiveTitle(Batch, myString.Value))
		
		Me.Cursor = System.Windows.Forms.Cursors.Default
	End Sub
	
	Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
		Me.Close()
	End Sub
	
	Private Sub frmWorking_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Activated
		Dim myString As String
		
		' Activated fires again each time the window regains focus; RunBatch is set in Load and
		' cleared before running, so the batch runs once per load and never in automatic mode.
		If RunBatch And Not GGlobal.Automatic Then
			
			Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
			
			picWorking.Image = My.Resources.ImageClock
			txtFileExp.Clear()
			RunBatch = False
			Me.Refresh()
			
			' Disabling the form blocks clicks while DoEvents in the status and log writers lets
			' events through during the run.
			Me.Enabled = False
			If Batch.Run Then
				lblTitle.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmWorking, EfrmWorking.ESuccess)
				picWorking.Image = My.Resources.ImageInfo
				' Viewing the output is offered only after a successful run.
				cmdDisplay.Enabled = True
			Else
				lblTitle.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmWorking, EfrmWorking.EFail)
				picWorking.Image = My.Resources.ImageError
			End If
			Me.Enabled = True
			
			myString = ""
			DisplayStatus(myString)
			
			Me.Cursor = System.Windows.Forms.Cursors.Default
		End If
		' OK is enabled on every activation, even when no run took place.
		cmdOK.Enabled = True
	End Sub
	
	Public Sub DisplayStatus(ByRef s As String)
		If Not GGlobal.Automatic Then
			MyToolStripStatusLabel.Text = s
			Me.Refresh()
            ' Lets the window repaint while the batch keeps the UI thread busy.
            System.Windows.Forms.Application.DoEvents()
		End If
	End Sub
	
	Public Sub WriteLine_Renamed(ByRef s As String)
		If Not GGlobal.Automatic Then
			Me.txtFileExp.Text = Me.txtFileExp.Text & s
			Me.txtFileExp.Text = Me.txtFileExp.Text & vbCrLf
			' A caret position of 50000 sits at the end of any shorter log, keeping the newest
			' line at the caret.
			Me.txtFileExp.SelectionStart = 50000
            System.Windows.Forms.Application.DoEvents()
			Me.Refresh()
		End If
	End Sub
	
	Private Sub frmWorking_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Me.Icon = UpgradeSupport.GGPLApplication_definst.GetApplicationIcon(GPLApplication.ApplicationEnum.GExport)
		' Arms the single run that the first activation performs.
		RunBatch = True
		LoadMessage()
	End Sub
End Class
