''' <summary>
''' The About box (opened by LoadAboutForm): the product's name and version, and the way to the
''' licence information screen.
''' </summary>
Friend Class frmAbout
    Inherits System.Windows.Forms.Form

    Friend WithEvents lblName As System.Windows.Forms.Label
    Friend WithEvents lblVersion As System.Windows.Forms.Label
    Friend WithEvents cmdLicense As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button

    Public Sub New()
        MyBase.New()
        Me.lblName = New System.Windows.Forms.Label()
        Me.lblVersion = New System.Windows.Forms.Label()
        Me.cmdLicense = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        ' Layout is suspended while the four controls are placed and resumed with
        ' ResumeLayout(False), so no layout pass runs for each setting.
        Me.SuspendLayout()
        Me.lblName.Location = New System.Drawing.Point(12, 15)
        Me.lblName.Size = New System.Drawing.Size(300, 20)
        Me.lblName.Text = ZENLELIX_Name
        Me.lblVersion.Location = New System.Drawing.Point(12, 40)
        Me.lblVersion.Size = New System.Drawing.Size(300, 20)
        Me.lblVersion.Text = "Version " & ProgramVersion
        Me.cmdLicense.Location = New System.Drawing.Point(12, 75)
        Me.cmdLicense.Size = New System.Drawing.Size(130, 24)
        Me.cmdLicense.Text = "License Information..."
        Me.cmdOK.Location = New System.Drawing.Point(232, 75)
        Me.cmdOK.Size = New System.Drawing.Size(80, 24)
        Me.cmdOK.Text = "OK"
        ' Pressing Enter raises cmdOK's Click, which closes the box; no CancelButton is set, so
        ' Escape does nothing.
        Me.AcceptButton = Me.cmdOK
        Me.ClientSize = New System.Drawing.Size(324, 111)
        ' AddRange adds the controls in this order, so tabbing follows it.
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblName, Me.lblVersion, Me.cmdLicense, Me.cmdOK})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        ' CenterParent takes effect only when the box is shown modally with an owner.
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "About " & ZENLELIX_Name
        Me.ResumeLayout(False)
    End Sub

    ''' <summary>
    ''' The licence screen opens modally on top of this box, which cannot be used until it closes.
    ''' </summary>
    Private Sub cmdLicense_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdLicense.Click
        Dim OpenNewForm As New LicenseInfoForm
        OpenNewForm.ShowDialog()
        ' A form shown with ShowDialog is only hidden when it closes, so it has to be disposed
        ' here.
        OpenNewForm.Dispose()
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Close()
    End Sub
End Class
