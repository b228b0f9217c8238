<System.Runtime.InteropServices.ComVisible(False)> _
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MiscMsgForm
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Friend WithEvents lblX1 As System.Windows.Forms.Label
	Friend WithEvents lblX0 As System.Windows.Forms.Label
	Friend WithEvents frmLicense As System.Windows.Forms.GroupBox
	Friend WithEvents cmdOK As System.Windows.Forms.Button
	Friend WithEvents frm As System.Windows.Forms.GroupBox
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MiscMsgForm))
		Me.frm = New System.Windows.Forms.GroupBox()
		Me.cmdOK = New System.Windows.Forms.Button()
		Me.frmLicense = New System.Windows.Forms.GroupBox()
		Me.lblX2 = New System.Windows.Forms.Label()
		Me.lblX1 = New System.Windows.Forms.Label()
		Me.lblX0 = New System.Windows.Forms.Label()
		Me.frm.SuspendLayout()
		Me.frmLicense.SuspendLayout()
		Me.SuspendLayout()
		'
		'frm
		'
		Me.frm.BackColor = System.Drawing.SystemColors.Control
		Me.frm.Controls.Add(Me.cmdOK)
		Me.frm.Controls.Add(Me.frmLicense)
		Me.frm.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.frm.ForeColor = System.Drawing.SystemColors.ControlText
		Me.frm.Location = New System.Drawing.Point(10, 6)
		Me.frm.Name = "frm"
		Me.frm.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.frm.Size = New System.Drawing.Size(419, 150)
		Me.frm.TabIndex = 0
		Me.frm.TabStop = False
		'
		'cmdOK
		'
		Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
		Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdOK.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdOK.Location = New System.Drawing.Point(179, 119)
		Me.cmdOK.Name = "cmdOK"
		Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdOK.Size = New System.Drawing.Size(66, 22)
		Me.cmdOK.TabIndex = 3
		Me.cmdOK.Text = "OK"
		Me.cmdOK.UseVisualStyleBackColor = False
		'
		'frmLicense
		'
		Me.frmLicense.BackColor = System.Drawing.SystemColors.Control
		Me.frmLicense.Controls.Add(Me.lblX2)
		Me.frmLicense.Controls.Add(Me.lblX1)
		Me.frmLicense.Controls.Add(Me.lblX0)
		Me.frmLicense.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.frmLicense.ForeColor = System.Drawing.SystemColors.ControlText
		Me.frmLicense.Location = New System.Drawing.Point(14, 14)
		Me.frmLicense.Name = "frmLicense"
		Me.frmLicense.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.frmLicense.Size = New System.Drawing.Size(392, 99)
		Me.frmLicense.TabIndex = 2
		Me.frmLicense.TabStop = False
		Me.frmLicense.Text = "WARNING"
		'
		'lblX2
		'
		Me.lblX2.AutoSize = True
		Me.lblX2.BackColor = System.Drawing.SystemColors.Control
		Me.lblX2.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblX2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblX2.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblX2.Location = New System.Drawing.Point(15, 68)
		Me.lblX2.Name = "lblX2"
		Me.lblX2.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblX2.Size = New System.Drawing.Size(315, 15)
		Me.lblX2.TabIndex = 4
		Me.lblX2.Text = "or contact your IT Manager to request a Network license. "
		'
		'lblX1
		'
		Me.lblX1.AutoSize = True
		Me.lblX1.BackColor = System.Drawing.SystemColors.Control
		Me.lblX1.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblX1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblX1.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblX1.Location = New System.Drawing.Point(15, 45)
		Me.lblX1.Name = "lblX1"
		Me.lblX1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblX1.Size = New System.Drawing.Size(316, 15)
		Me.lblX1.TabIndex = 1
		Me.lblX1.Text = "Contact sales@vendor.example to purchase the software"
		'
		'lblX0
		'
		Me.lblX0.AutoSize = True
		Me.lblX0.BackColor = System.Drawing.SystemColors.Control
		Me.lblX0.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblX0.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblX0.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblX0.Location = New System.Drawing.Point(15, 25)
		Me.lblX0.Name = "lblX0"
		Me.lblX0.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblX0.Size = New System.Drawing.Size(193, 15)
		Me.lblX0.TabIndex = 0
		Me.lblX0.Text = "Your License will expire in n days. "
		'
		'MiscMsgForm
		'
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.ClientSize = New System.Drawing.Size(438, 164)
		Me.Controls.Add(Me.frm)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.KeyPreview = True
		Me.Location = New System.Drawing.Point(589, 74)
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "MiscMsgForm"
		Me.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
		Me.Text = "License Expiration"
		Me.frm.ResumeLayout(False)
		Me.frmLicense.ResumeLayout(False)
		Me.frmLicense.PerformLayout()
		Me.ResumeLayout(False)
	End Sub
#End Region 
	Friend WithEvents lblX2 As System.Windows.Forms.Label
End Class
