<System.Runtime.InteropServices.ComVisible(False)> _
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Friend Partial Class LicenseRequestForm
    Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
	Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
    End Sub
    'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
		Try
			If Disposing AndAlso components IsNot Nothing Then
				components.Dispose()
			End If
		Finally
			MyBase.Dispose(Disposing)
		End Try
	End Sub
	'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(LicenseRequestForm))
        Me.txtUSB = New System.Windows.Forms.TextBox()
        Me.txtMachine = New System.Windows.Forms.TextBox()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.cmdWeb = New System.Windows.Forms.Button()
        Me.lblerr2 = New System.Windows.Forms.Label()
        Me.lblErr1 = New System.Windows.Forms.Label()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.rbUSB = New System.Windows.Forms.RadioButton()
        Me.rbMachine = New System.Windows.Forms.RadioButton()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'txtUSB
        '
        Me.txtUSB.BackColor = System.Drawing.Color.White
        Me.txtUSB.Location = New System.Drawing.Point(45, 99)
        Me.txtUSB.Name = "txtUSB"
        Me.txtUSB.ReadOnly = True
        Me.txtUSB.Size = New System.Drawing.Size(267, 20)
        Me.txtUSB.TabIndex = 2
        '
        'txtMachine
        '
        Me.txtMachine.BackColor = System.Drawing.Color.White
        Me.txtMachine.Location = New System.Drawing.Point(45, 48)
        Me.txtMachine.Name = "txtMachine"
        Me.txtMachine.ReadOnly = True
        Me.txtMachine.Size = New System.Drawing.Size(267, 20)
        Me.txtMachine.TabIndex = 1
        '
        'cmdCancel
        '
        Me.cmdCancel.Location = New System.Drawing.Point(145, 221)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(66, 22)
        Me.cmdCancel.TabIndex = 0
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.GroupBox3)
        Me.GroupBox1.Controls.Add(Me.GroupBox2)
        Me.GroupBox1.Controls.Add(Me.cmdCancel)
        Me.GroupBox1.Location = New System.Drawing.Point(10, 6)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(358, 252)
        Me.GroupBox1.TabIndex = 9
        Me.GroupBox1.TabStop = False
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.cmdWeb)
        Me.GroupBox3.Controls.Add(Me.lblerr2)
        Me.GroupBox3.Controls.Add(Me.lblErr1)
        Me.GroupBox3.ForeColor = System.Drawing.Color.Navy
        Me.GroupBox3.Location = New System.Drawing.Point(14, 154)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(329, 60)
        Me.GroupBox3.TabIndex = 10
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "2.  Go to License Request Form"
        '
        'cmdWeb
        '
        Me.cmdWeb.BackColor = System.Drawing.SystemColors.Control
        Me.cmdWeb.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdWeb.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdWeb.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdWeb.Location = New System.Drawing.Point(106, 22)
        Me.cmdWeb.Name = "cmdWeb"
        Me.cmdWeb.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdWeb.Size = New System.Drawing.Size(107, 22)
        Me.cmdWeb.TabIndex = 8
        Me.cmdWeb.Text = "Web Form"
        Me.cmdWeb.UseVisualStyleBackColor = False
        '
        'lblerr2
        '
        Me.lblerr2.AutoSize = True
        Me.lblerr2.ForeColor = System.Drawing.Color.Black
        Me.lblerr2.Location = New System.Drawing.Point(56, 37)
        Me.lblerr2.Name = "lblerr2"
        Me.lblerr2.Size = New System.Drawing.Size(201, 13)
        Me.lblerr2.TabIndex = 7
        Me.lblerr2.Text = "Please contact license@licensing-vendor.example"
        '
        'lblErr1
        '
        Me.lblErr1.AutoSize = True
        Me.lblErr1.ForeColor = System.Drawing.Color.Black
        Me.lblErr1.Location = New System.Drawing.Point(79, 19)
        Me.lblErr1.Name = "lblErr1"
        Me.lblErr1.Size = New System.Drawing.Size(161, 13)
        Me.lblErr1.TabIndex = 6
        Me.lblErr1.Text = "Error retreiving Locking Codes.   "
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.rbUSB)
        Me.GroupBox2.Controls.Add(Me.rbMachine)
        Me.GroupBox2.Controls.Add(Me.txtUSB)
        Me.GroupBox2.Controls.Add(Me.txtMachine)
        Me.GroupBox2.ForeColor = System.Drawing.Color.Navy
        Me.GroupBox2.Location = New System.Drawing.Point(14, 14)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(329, 134)
        Me.GroupBox2.TabIndex = 0
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "1.  Choose Locking Code"
        '
        'rbUSB
        '
        Me.rbUSB.AutoSize = True
        Me.rbUSB.ForeColor = System.Drawing.Color.Black
        Me.rbUSB.Location = New System.Drawing.Point(27, 76)
        Me.rbUSB.Name = "rbUSB"
        Me.rbUSB.Size = New System.Drawing.Size(137, 17)
        Me.rbUSB.TabIndex = 2
        Me.rbUSB.TabStop = True
        Me.rbUSB.Text = "USB Key Locking Code"
        Me.rbUSB.UseVisualStyleBackColor = True
        '
        'rbMachine
        '
        Me.rbMachine.AutoSize = True
        Me.rbMachine.ForeColor = System.Drawing.Color.Black
        Me.rbMachine.Location = New System.Drawing.Point(27, 25)
        Me.rbMachine.Name = "rbMachine"
        Me.rbMachine.Size = New System.Drawing.Size(135, 17)
        Me.rbMachine.TabIndex = 1
        Me.rbMachine.TabStop = True
        Me.rbMachine.Text = "Machine Locking Code"
        Me.rbMachine.UseVisualStyleBackColor = True
        '
        'LicenseRequestForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(377, 266)
        Me.Controls.Add(Me.GroupBox1)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "LicenseRequestForm"
        Me.Text = " License Request"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
	Friend WithEvents txtUSB As System.Windows.Forms.TextBox
    Friend WithEvents txtMachine As System.Windows.Forms.TextBox
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents rbUSB As System.Windows.Forms.RadioButton
    Friend WithEvents rbMachine As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents cmdWeb As System.Windows.Forms.Button
    Friend WithEvents lblerr2 As System.Windows.Forms.Label
    Friend WithEvents lblErr1 As System.Windows.Forms.Label
#End Region
End Class
