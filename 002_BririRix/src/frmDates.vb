' Shows a date-range dialog whose two masked boxes start from the batch's StartDate and EndDate in
' GGlobal.MBatch, with captions looked up by domain and index. Every edit in either box re-runs
' validation and enables OK only for a valid range. The Period button can fill both boxes from a
' chooser, and OK writes the range back to the batch. The caller must assign canceled before the
' form loads, because loading sets it to True and only OK sets it to False.
Option Strict Off
Option Explicit On

Friend Class frmDates
	Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' Shared with the caller, which reads Value after the dialog closes to tell OK from Cancel.
	''' </summary>
	Public canceled As GBasic.GBBoolean
	
	Private Enum EfrmDates
		ETitle = 0
		EcmdOK = 1
		EcmdCancel = 2
		ElblStartDate = 3
		ElblEndDate = 4
	End Enum
	
	
	''' <summary>
	''' Each enum value is the message index for one caption within this form's domain.
	''' </summary>
	Private Sub LoadMessage()
		
		Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmDates, EfrmDates.ETitle)
		cmdOK.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmDates, EfrmDates.EcmdOK)
		cmdCancel.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmDates, EfrmDates.EcmdCancel)
		lblStartDate.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmDates, EfrmDates.ElblStartDate)
		lblEndDate.Text = GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDfrmDates, EfrmDates.ElblEndDate)
	End Sub
	
	Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
		Me.Close()
	End Sub
	
	Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
		
		GGlobal.MBatch.StartDate.Value = CDate(mskStartDate.Text)
		GGlobal.MBatch.EndDate.Value = CDate(mskEndDate.Text)
		' Adding one day and then taking off one second makes the end inclusive: an end at
		' midnight becomes 23:59:59 of that same day.
		GGlobal.MBatch.EndDate.Value = DateAdd(Microsoft.VisualBasic.DateInterval.Day, 1, GGlobal.MBatch.EndDate.Value)
		GGlobal.MBatch.EndDate.Value = DateAdd(Microsoft.VisualBasic.DateInterval.Second, - 1, GGlobal.MBatch.EndDate.Value)
		
		canceled.Value = False
		Me.Close()
	End Sub
	
	Private Sub cmdPeriod_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdPeriod.Click
		
		Dim PeriodStart As GBasic.GBDate
		Dim PeriodEnd As GBasic.GBDate
		Dim Canceled As GBasic.GBBoolean
		
		PeriodStart = New GBasic.GBDate
		PeriodEnd = New GBasic.GBDate
		Canceled = New GBasic.GBBoolean
		
		GUIIxnorel.GUIGlobal.GUG.ShowPeriod(PeriodStart, PeriodEnd, Canceled)
		
		' The boxes are only overwritten when the chooser was confirmed.
		If Not Canceled.Value Then
			
			mskStartDate.Text = PeriodStart.DateFormatString
			mskEndDate.Text = PeriodEnd.DateFormatString
		End If
	End Sub
	
	Private Sub frmDates_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		
		LoadMessage()
		
		
		mskStartDate.Text = GGlobal.MBatch.StartDate.DateFormatString
		mskEndDate.Text = GGlobal.MBatch.EndDate.DateFormatString
		
		canceled.Value = True
	End Sub
	
	Private Sub frmDates_Closed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Closed
		
		' Only the form's reference is dropped, so the caller's own reference still holds the
		' value.
		canceled = Nothing
		
	End Sub
	
	Private Function IsPeriodValid() As Boolean
		
		Dim StartDate As GBasic.GBDate
		Dim EndDate As GBasic.GBDate
		
		StartDate = New GBasic.GBDate
		EndDate = New GBasic.GBDate
		
		
		IsPeriodValid = True
		' And does not short-circuit, so both fields are checked and both labels are flagged even
		' when the first field fails.
		IsPeriodValid = IsPeriodValid And GUIGUIGlobal_definst.GU.IsFieldValid(GUIGUIGlobal_definst.GU.IsDateFieldValid(mskStartDate.Text), lblStartDate)
		IsPeriodValid = IsPeriodValid And GUIGUIGlobal_definst.GU.IsFieldValid(GUIGUIGlobal_definst.GU.IsDateFieldValid(mskEndDate.Text), lblEndDate)
		
		If IsPeriodValid Then
			
			
			StartDate.Value = CDate(mskStartDate.Text)
			EndDate.Value = CDate(mskEndDate.Text)
			
			' CDate only runs once both texts have passed the date check, so it does not receive
			' invalid text here.
			IsPeriodValid = StartDate.IsInfOrEgalTo(EndDate)
			GUIGUIGlobal_definst.GU.IsFieldValid(IsPeriodValid, lblStartDate)
			GUIGUIGlobal_definst.GU.IsFieldValid(IsPeriodValid, lblEndDate)
			
		End If
		
	End Function
	
	Private Sub mskStartDate_Change(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mskStartDate.Change
		
		UpdateContext()
	End Sub
	
	Private Sub mskEndDate_Change(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mskEndDate.Change
		
		UpdateContext()
	End Sub
	
	
	Private Sub UpdateContext()
		
		' Called on each change, so OK stays disabled while either box holds an invalid date or
		' the range fails the comparison.
		cmdOK.Enabled = IsPeriodValid
		
	End Sub
End Class
