' Shows a read-only summary of the current license in a dialog, filled in from the shared
' LMLicense object plus FeatureName and LicenseVersion. On load it first sets every caption and
' sample value through DoControlsTranslation, centres the form, and then overwrites the value
' labels with the real license data. OK hands the form to DoFormOK, and the title-bar help button
' is turned into an F1 key press. Option Strict Off lets numeric license fields be assigned
' directly to label text.
Option Strict Off
Imports SRMSReader
Partial Friend Class LicenseInfoForm
	Inherits System.Windows.Forms.Form
    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        DoFormOK(Me)
    End Sub
    Private Sub LicenseInfoForm_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

    End Sub
    ''' <summary>
    ''' Setting Cancel stops the default help-cursor mode, and sending F1 passes the request to
    ''' whatever F1 help handling the form has instead.
    ''' </summary>
    Private Sub Me_HelpButtonClicked(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.HelpButtonClicked
        e.Cancel = True
        SendKeys.Send("{f1}")
    End Sub
    Private Sub LicenseInfoForm_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        ' This must run before the assignments below, because it fills the value labels with
        ' sample text; reversing the order would leave that sample text on screen.
        DoControlsTranslation()
        CenterForm(Me)


        lblLicense.Text = FeatureName
        lblVersion.Text = LicenseVersion

        ' The type label depends on two values: standalone versus network, then trial or commuter.
        ' A network license is never shown as commuter; any non-trial network type reads "Normal
        ' Network".
        If LMLicense.StandaloneLicense = True Then
            If LMLicense.TypeOfLicense = eLicType.TRIAL Then
                lblType.Text = GetTranslation("Trial Standalone", "LicenseInfo2")
            ElseIf LMLicense.TypeOfLicense = eLicType.COMMUTER Then
                lblType.Text = GetTranslation("Commuter", "LicenseInfo2")
            Else
                lblType.Text = GetTranslation("Normal Standalone", "LicenseInfo2")
            End If
        Else
            If LMLicense.TypeOfLicense = eLicType.TRIAL Then
                lblType.Text = GetTranslation("Trial Network", "LicenseInfo2")
            Else
                lblType.Text = GetTranslation("Normal Network", "LicenseInfo2")
            End If
        End If

        ' Option Strict Off lets the days count be converted to text implicitly.
        lblDays.Text = LMLicense.NumberDaysLeft

        ' Trial licenses show no locking data; the code label gets a single space rather than an
        ' empty string.
        If LMLicense.TypeOfLicense = eLicType.TRIAL Then
            lblCriteria.Text = ""
            lblSelector.Text = ""
            lblCode.Text = " "
        Else
            ' Each recognised locking_crit value maps to a criteria name and a selector string,
            ' e.g. 2 gives "IP Address" and "0x2". If the value matches none of these branches,
            ' both labels keep the "Disk ID " and "0x4" text set by DoControlsTranslation, while
            ' the code label is still updated.
            If LMLicense.locking_crit = 4 Then
                lblCriteria.Text = GetTranslation("Disk ID", "LicenseInfo2")
                lblSelector.Text = GetTranslation("0x4", "LicenseInfo2")
            ElseIf LMLicense.locking_crit = 80 Then
                lblCriteria.Text = GetTranslation("Computer ID Key", "LicenseInfo2")
                lblSelector.Text = GetTranslation("0x80", "LicenseInfo2")
            ElseIf LMLicense.locking_crit = 2 Then
                lblCriteria.Text = GetTranslation("IP Address", "LicenseInfo2")
                lblSelector.Text = GetTranslation("0x2", "LicenseInfo2")
            ElseIf LMLicense.locking_crit = 1010 Then
                lblCriteria.Text = GetTranslation("Custom", "LicenseInfo2")
                lblSelector.Text = GetTranslation("0x1010", "LicenseInfo2")
            ElseIf LMLicense.locking_crit = 2010 Then
                lblCriteria.Text = GetTranslation("Custom", "LicenseInfo2")
                lblSelector.Text = GetTranslation("0x2010", "LicenseInfo2")
            ElseIf LMLicense.locking_crit = 3010 Then
                lblCriteria.Text = GetTranslation("Custom", "LicenseInfo2")
                lblSelector.Text = GetTranslation("0x3010", "LicenseInfo2")
            ElseIf LMLicense.locking_crit = 3014 Then
                lblCriteria.Text = GetTranslation("Custom", "LicenseInfo2")
                lblSelector.Text = GetTranslation("0x3014", "LicenseInfo2")
            End If

            lblCode.Text = LMLicense.locking_code
        End If

        ' Standalone licenses have no server, so the server frame and its two labels are greyed
        ' out and the value labels cleared.
        If LMLicense.StandaloneLicense = True Then
            lblServer.Text = ""
            lblTotal.Text = ""
            _frm_3.Enabled = False
            _lbl_6.Enabled = False
            _lbl_7.Enabled = False
        Else
            lblServer.Text = LMLicense.ServerName
            lblTotal.Text = (LMLicense.num_licenses)
        End If
    End Sub
    ''' <summary>
    ''' Sets the caption of every control, including sample values for the data labels, with
    ''' "LicenseInfoForm1" as the section key for each.
    ''' </summary>
    Public Sub DoControlsTranslation()
        _frm_1.Text = GetTranslation("License", "LicenseInfoForm1")
        lblDays.Text = GetTranslation("364", "LicenseInfoForm1")
        lblVersion.Text = GetTranslation("9.5", "LicenseInfoForm1")
        lblLicense.Text = GetTranslation("EtabNL ", "LicenseInfoForm1")
        _lbl_1.Text = GetTranslation("License Version", "LicenseInfoForm1")
        _lbl_0.Text = GetTranslation("Feature", "LicenseInfoForm1")
        _lbl_2.Text = GetTranslation("Number of days left on License", "LicenseInfoForm1")
        lblType.Text = GetTranslation("Normal Network", "LicenseInfoForm1")
        _lbl_8.Text = GetTranslation("Type", "LicenseInfoForm1")
        _frm_3.Text = GetTranslation("License Server", "LicenseInfoForm1")
        lblTotal.Text = GetTranslation("10", "LicenseInfoForm1")
        _lbl_6.Text = GetTranslation("Server", "LicenseInfoForm1")
        _lbl_7.Text = GetTranslation("Total # of Licenses on Server", "LicenseInfoForm1")
        _frm_2.Text = GetTranslation("Locking Data ", "LicenseInfoForm1")
        lblCode.Text = GetTranslation("0x23770", "LicenseInfoForm1")
        _lbl_5.Text = GetTranslation("Code", "LicenseInfoForm1")
        lblSelector.Text = GetTranslation("0x4", "LicenseInfoForm1")
        lblCriteria.Text = GetTranslation("Disk ID ", "LicenseInfoForm1")
        _lbl_3.Text = GetTranslation("Locking Criteria", "LicenseInfoForm1")
        _lbl_4.Text = GetTranslation("Selector", "LicenseInfoForm1")
        cmdOK.Text = GetTranslation("OK", "LicenseInfoForm1")

    End Sub
    ''' <summary>
    ''' Returns s1 unchanged and ignores s2, so every caption is the English text written in the
    ''' call.
    ''' </summary>
    Private Function GetTranslation(ByVal s1 As String, ByVal s2 As String) As String
        Return s1
    End Function

End Class
