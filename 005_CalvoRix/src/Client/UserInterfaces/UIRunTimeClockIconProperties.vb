' Shows a clock tag's date and time in five numeric fields and lets a logged-in user write a new
' value back to it. IconUpdated fills the fields from the tag through the Date property and flags
' problems in red. LoadForm links the fields for left/right navigation and then shows the current
' main tag. When the Write button is pressed, btnWrite_Click first turns the fields into mDate
' through ValidateData and then sends a write mission built from that value.
Imports CalvoRix.Common.Network
Imports CalvoRix.Common.Resources
Imports CalvoRix.Client.SystemStructure
Imports CalvoRix.Common
Imports System.Globalization

Namespace Client.UserInterfaces
Partial Public Class UIRunTimeClockIconProperties : Inherits UIRunTimeIconProperties

#Region "Dichiarazioni costanti"
#End Region

#Region "Dichiarazioni variabili"

	''' <summary>
	''' Holds the value last shown or validated; both the Date setter and ValidateData write it, and
	''' the write mission sends it.
	''' </summary>
	Private mDate As DateTime

#End Region

#Region "Costruttori"
	Public Sub New()

		' Chiamata richiesta da Progettazione Windows Form.
		InitializeComponent()

	End Sub
#End Region

#Region "Proprieta'"


	''' <summary>
	''' The setter keeps the five fields and the weekday label in step with mDate.
	''' </summary>
	Private Property [Date]() As DateTime
		Get
			Return mDate
		End Get
		Set(ByVal Value As DateTime)
			mDate = Value

			txtHours.Value = Value.Hour
			txtMinutes.Value = Value.Minute
			txtDays.Value = Value.Day
			txtMonth.Value = Value.Month
			txtYear.Value = Value.Year

			' Weekday names are always Italian, whatever the current UI culture.
			Dim culture As New CultureInfo("it-IT")
			lblDayOfWeek.Text = culture.DateTimeFormat.GetDayName(Value.DayOfWeek)
		End Set
	End Property


#End Region

#Region "Metodi privati"


	''' <summary>
	''' Seconds are fixed at zero; an impossible combination such as 31/2 makes the constructor
	''' throw, so it returns False and mDate keeps its old value.
	''' </summary>
	Private Function ValidateData() As Boolean
		Try
			Dim date_ As New DateTime(txtYear.Value, txtMonth.Value, txtDays.Value, txtHours.Value, txtMinutes.Value, 0)
			mDate = date_
			Return True
		Catch
			Return False
		End Try
	End Function

#End Region

#Region "Metodi pubblici"


	Public Overrides Sub IconUpdated(ByVal Tag As CalvoRix.Client.SystemStructure.Tag)
		' Outside View status the fields are not overwritten, so values being edited survive; only
		' the panel refresh at the end still runs.
		If mStatus = TypeOfStatus.View Then
			If Not Tag.InvalidSource Then

				If mDetailsMode Then
					mUIDetails.txtDetails.Text = IconLinked.Details
				End If

				Try
					With txtHours
						.ForeColor = Color.Black
						txtMinutes.ForeColor = Color.Black
						txtDays.ForeColor = Color.Black
						txtMonth.ForeColor = Color.Black
						txtYear.ForeColor = Color.Black
						panData.Visible = True
						' A tag that is not a ClockTag fails this cast and falls into the Catch,
						' which shows "EE".
						Dim ClockDate As DateTime = CType(Tag, ClockTag).Value
						[Date] = ClockDate
						' The tag reports its own weekday; if it disagrees with the one computed
						' from its date, the tag's weekday is shown in red, replacing the name the
						' Date setter just wrote.
						If ClockDate.DayOfWeek = CType(Tag, ClockTag).DayOfWeek Then
							lblDayOfWeek.ForeColor = Color.Black
						Else
							lblDayOfWeek.ForeColor = Color.Red

							Dim culture As New CultureInfo("it-IT")
							lblDayOfWeek.Text = culture.DateTimeFormat.GetDayName(CType(Tag, ClockTag).DayOfWeek)
						End If
					End With
				Catch
					txtHours.Text = "EE"
					txtMinutes.Text = "EE"
					panData.Visible = True
					txtHours.ForeColor = Color.Red
					txtMinutes.ForeColor = Color.Red
					txtDays.ForeColor = Color.Red
					txtMonth.ForeColor = Color.Red
					txtYear.ForeColor = Color.Red
				End Try
			Else
				panData.Visible = False
			End If
			' The base update runs only in View status, like the rest of this block.
			MyBase.IconUpdated(Tag)
		End If
		panData.Refresh()
	End Sub

	Protected Overrides Sub LoadForm(ByVal sender As System.Object, ByVal e As System.EventArgs)
		MyBase.LoadForm(Nothing, Nothing)

		' Arrow navigation runs hours, minutes, days, month, year; hours has no left neighbour and
		' year has no right one.
		txtDays.RigthControl = txtMonth
		txtDays.LeftControl = txtMinutes

		txtMonth.RigthControl = txtYear
		txtMonth.LeftControl = txtDays

		txtYear.LeftControl = txtMonth

		txtMinutes.RigthControl = txtDays
		txtMinutes.LeftControl = txtHours

		txtHours.RigthControl = txtMinutes

		' The first display happens only when the icon has a main tag.
		Dim ClockTag As ClockTag = IconLinked.GetMainTag()
		If Not ClockTag Is Nothing Then
			IconUpdated(ClockTag)
		End If

	End Sub

	Protected Overrides Sub SetToModifyMode()
		MyBase.SetToModifyMode()
		txtHours.ForeColor = Color.Black
		txtMinutes.ForeColor = Color.Black
		txtDays.ForeColor = Color.Black
		txtMonth.ForeColor = Color.Black
		txtYear.ForeColor = Color.Black
	End Sub

	Protected Overrides Sub EnableDataEntry()
		MyBase.EnableDataEntry()
		txtHours.ReadOnly = False
		txtMinutes.ReadOnly = False
		txtDays.ReadOnly = False
		txtMonth.ReadOnly = False
		txtYear.ReadOnly = False
		btnPCClock.Visible = True
	End Sub

	Protected Overrides Sub DisableDataEntry()
		MyBase.DisableDataEntry()
		txtHours.ReadOnly = True
		txtMinutes.ReadOnly = True
		txtDays.ReadOnly = True
		txtMonth.ReadOnly = True
		txtYear.ReadOnly = True
		btnPCClock.Visible = False
	End Sub

	Protected Sub btnWrite_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnWrite.Click
		If LoginRequestOK() Then
			If ValidateData() Then
				With CType(IconLinked.GetMainTag(), ClockTag)
					' Built from the same fields as mDate, for the old/new text recorded in
					' ModifyString.
					Dim clockdate As New DateTime(txtYear.Value, txtMonth.Value, txtDays.Value, txtHours.Value, txtMinutes.Value, 0)
					.ModifyString = StringResources.StringName(StringResources.StringNames.OldValue) + .Value.ToLongDateString + " " + .Value.ToShortTimeString + StringResources.StringName(StringResources.StringNames.NewValue) + " " + clockdate.ToLongDateString + " " + clockdate.ToShortTimeString
					' Me.Date returns mDate, which ValidateData has just set from the fields.
					Dim Mission As ClientMission = .GetWriteMission(Me.Date(), AddressOf WriteOk, AddressOf WriteTimeout)
					ClientEngine.SendMission(Mission)
					ShowMessage(StringResources.StringName(StringResources.StringNames.DataModify), StringResources.StringName(StringResources.StringNames.Writing))
				End With
			Else
				Messages.ShowMessageDialog(Me, Messages.MessageNames.InvalidDate)
			End If
		End If
	End Sub

	Protected Sub BeginWrite(ByVal BitStatus As Boolean)
		Dim t As Tag = IconLinked.GetMainTag

		' Picks the path by the main tag's runtime type name; a DigitalTag gets a single-bit write
		' of BitStatus to its NumberOfBit.
		Select Case TypeName(t)
			Case "NumericTag"

			Case "DigitalTag"
				Dim dt As DigitalTag = CType(t, DigitalTag)
				ClientEngine.SendWriteBitMission(dt, dt.NumberOfBit, BitStatus, AddressOf WriteOk, AddressOf WriteTimeout)
				ShowMessage(StringResources.StringName(StringResources.StringNames.DataModify), StringResources.StringName(StringResources.StringNames.Writing))
		End Select

	End Sub

	''' <summary>
	''' Only the fields change here; mDate is updated from them when the user presses Write.
	''' </summary>
	Private Sub btnPCClock_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPCClock.Click
		txtHours.Value = Now.Hour
		txtMinutes.Value = Now.Minute
		txtYear.Value = Now.Year
		txtMonth.Value = Now.Month
		txtDays.Value = Now.Day
	End Sub

#End Region

End Class
End Namespace
