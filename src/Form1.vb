' Shows a date picker whose custom format carries a week-of-year field. After Load sets the
' format, the picker asks FormatSize for that field's width and FormatEvent for its text, both
' computed by WeekNumber from the current value.
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Friend Class Form1
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub

	Private Sub DTPicker1_FormatSize(ByVal eventSender As System.Object, ByVal eventArgs As AxMSComCtl2.DDTPickerEvents_FormatSizeEvent) Handles DTPicker1.FormatSize
		If eventArgs.callbackField = "XX" Then
			' The "00" pattern makes the width 2 for any week below 100, e.g. week 5 becomes "05".
			eventArgs.Size = Len(VB6.Format(WeekNumber(DTPicker1.Value), "00"))
		End If
		
	End Sub
	Private Sub Form1_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		DTPicker1.Format = MSComCtl2.FormatConstants.dtpCustom
		' XX is a callback field, so the picker raises FormatSize and FormatEvent to get its width
		' and text.
		DTPicker1.CustomFormat = "dd yy XX"
		
		DTPicker1.Value = Today
	End Sub
	
	Private Sub DTPicker1_FormatEvent(ByVal eventSender As System.Object, ByVal eventArgs As AxMSComCtl2.DDTPickerEvents_FormatEvent) Handles DTPicker1.FormatEvent
		If eventArgs.callbackField = "XX" Then
			eventArgs.formattedString = VB6.Format(WeekNumber(DTPicker1.Value), "00")
		End If
	End Sub
	
	''' <summary>
	''' Counts weeks that run Sunday to Saturday, with the week holding January 1 as week 1; a week
	''' spanning two months is counted once.
	''' </summary>
	Public Function WeekNumber(ByVal inDate As Date) As Short
		Dim DaysToSaturday As Short
		Dim i, j, WeekCount As Short
		
		If Not IsDate(inDate) Then Exit Function
		
		i = 0
		Do 
			j = j + 1
			Do
				If (j = Month(inDate) And i >= DateAndTime.Day(inDate)) Or j > Month(inDate) Then
					WeekNumber = WeekCount
					Exit Function
				End If
				i = i + 1
				Select Case Weekday(DateSerial(Year(inDate), j, i))
					Case 1 'Sunday
						DaysToSaturday = 6
						i = i + DaysToSaturday
						
					Case 2 'Monday
						DaysToSaturday = 5
						i = i + DaysToSaturday
						
					Case 3 'Tuesday
						DaysToSaturday = 4
						i = i + DaysToSaturday
						
					Case 4 'Wednesday
						DaysToSaturday = 3
						i = i + DaysToSaturday
						
					Case 5 'Thursday
						DaysToSaturday = 2
						i = i + DaysToSaturday
						
					Case 6 'Friday
						DaysToSaturday = 1
						i = i + DaysToSaturday
				End Select
				
				
				WeekCount = WeekCount + 1
				
				If Month(DateSerial(Year(inDate), j, i + 1)) <> j Then
					
					i = i - DaysToSaturday
					Do While Month(DateSerial(Year(inDate), j, i)) = j
						i = i + 1
					Loop
					i = i - 1
					
					' i becomes the number of next-month days that finish this week, e.g. a month
					' ending on Wednesday (weekday 4) gives 3, so dates up to the 3rd keep this
					' count.
					i = 7 - Weekday(DateSerial(Year(inDate), j, i))
					Exit Do
				End If
			Loop 
		Loop Until j = 12
		WeekNumber = WeekCount
	End Function
End Class
