''' <summary>
''' Warns how many days remain on the current license when the form loads: the first label joins the
''' license type and day count, using "day" only when exactly one day is left. A follow-up line is
''' chosen by license type, and lblX2 is hidden in each listed case; any other type leaves both
''' labels unchanged. Two beeps follow, and OK hands the form to DoFormOK.
''' </summary>
Friend Class MiscMsgForm
	Inherits System.Windows.Forms.Form
	Private Sub Me_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		CenterForm(Me)
		lblX0.Text = "Your CydeRen " & TypeOfLicense & " License will expire in " & CStr(LMLicense.NumberDaysLeft)
		If LMLicense.NumberDaysLeft = 1 Then
			lblX0.Text = lblX0.Text & " day."
		Else
			lblX0.Text = lblX0.Text & " days."
		End If
		Select Case TypeOfLicense
			Case "Trial Standalone"
				lblX1.Text = "Contact sales@vendor.example to purchase the software."
				lblX2.Visible = False
			Case "Standalone"
				lblX1.Text = "You can renew your license by running StandAloneKey.exe"
				lblX2.Visible = False
			Case "Commuter"
				lblX1.Text = ""
				lblX2.Visible = False
			Case "Trial Network"
				lblX1.Text = "Contact sales@vendor.example to purchase the software"
				lblX2.Visible = False
			Case "Network"
				lblX1.Text = "Contact your IT manager to renew your Network license."
				lblX2.Visible = False
		End Select


		Beep()
		Beep()
	End Sub
	Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
		DoFormOK(Me)
	End Sub
End Class
