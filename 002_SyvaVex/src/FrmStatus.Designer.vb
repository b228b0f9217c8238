Imports Microsoft.VisualBasic
Partial Class FrmStatus
#Region "Windows Form Designer generated code "
	Public Sub New()
		MyBase.New()
		If m_vb6FormDefInstance Is Nothing Then
			If m_InitializingDefInstance Then
				m_vb6FormDefInstance = Me
			Else
				Try
					'For the start-up form, the first instance created is the default instance.
					If System.Reflection.Assembly.GetExecutingAssembly.EntryPoint.DeclaringType Is Me.GetType Then
						m_vb6FormDefInstance = Me
					End If
				Catch
				End Try
			End If
		End If
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	'Form overrides dispose to clean up the component list.
	Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Public ToolTip1 As System.Windows.Forms.ToolTip
	Friend WithEvents gbx As System.Windows.Forms.GroupBox
	Public WithEvents cmdCancel As System.Windows.Forms.Button
	Public WithEvents cmdOK As System.Windows.Forms.Button
	Public WithEvents cmdStart As System.Windows.Forms.Button
	Public WithEvents lstActivity As System.Windows.Forms.ListBox
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmStatus))
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(components)
		Me.gbx = New System.Windows.Forms.GroupBox()
		Me.cmdCancel = New System.Windows.Forms.Button()
		Me.cmdOK = New System.Windows.Forms.Button()
		Me.cmdStart = New System.Windows.Forms.Button()
		Me.lstActivity = New System.Windows.Forms.ListBox()
		Me.gbx.SuspendLayout()
		Me.SuspendLayout()
		'
		'gbx
		'
		Me.gbx.Controls.Add(Me.cmdCancel)
		Me.gbx.Controls.Add(Me.cmdOK)
		Me.gbx.Controls.Add(Me.cmdStart)
		Me.gbx.Controls.Add(Me.lstActivity)
		Me.gbx.Location = New System.Drawing.Point(10, 6)
		Me.gbx.Name = "gbx"
		Me.gbx.Size = New System.Drawing.Size(341, 401)
		Me.gbx.TabIndex = 0
		Me.gbx.TabStop = False
		'
		'cmdCancel
		'
		Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
		Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdCancel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdCancel.Location = New System.Drawing.Point(184, 359)
		Me.cmdCancel.Name = "cmdCancel"
		Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdCancel.Size = New System.Drawing.Size(66, 22)
		Me.cmdCancel.TabIndex = 14
		Me.cmdCancel.Text = "Cancel"
		Me.cmdCancel.UseVisualStyleBackColor = False
		'
		'cmdOK
		'
		Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
		Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdOK.Enabled = False
		Me.cmdOK.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdOK.Location = New System.Drawing.Point(96, 359)
		Me.cmdOK.Name = "cmdOK"
		Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdOK.Size = New System.Drawing.Size(66, 22)
		Me.cmdOK.TabIndex = 13
		Me.cmdOK.Text = "OK"
		Me.cmdOK.UseVisualStyleBackColor = False
		'
		'cmdStart
		'
		Me.cmdStart.BackColor = System.Drawing.SystemColors.Control
		Me.cmdStart.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdStart.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdStart.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdStart.Location = New System.Drawing.Point(10, 359)
		Me.cmdStart.Name = "cmdStart"
		Me.cmdStart.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdStart.Size = New System.Drawing.Size(66, 22)
		Me.cmdStart.TabIndex = 12
		Me.cmdStart.Text = "Start"
		Me.cmdStart.UseVisualStyleBackColor = False
		Me.cmdStart.Visible = False
		'
		'lstActivity
		'
		Me.lstActivity.BackColor = System.Drawing.SystemColors.Window
		Me.lstActivity.Cursor = System.Windows.Forms.Cursors.Default
		Me.lstActivity.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lstActivity.ForeColor = System.Drawing.SystemColors.WindowText
		Me.lstActivity.Location = New System.Drawing.Point(14, 20)
		Me.lstActivity.Name = "lstActivity"
		Me.lstActivity.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lstActivity.Size = New System.Drawing.Size(313, 329)
		Me.lstActivity.TabIndex = 11
		'
		'FrmStatus
		'
		Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.ClientSize = New System.Drawing.Size(362, 417)
		Me.Controls.Add(Me.gbx)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.Location = New System.Drawing.Point(240, 263)
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "FrmStatus"
		Me.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.ShowInTaskbar = False
		Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
		Me.Text = "Exporting Data from Revit Structure to ETABS or SAP2000"
		Me.gbx.ResumeLayout(False)
		Me.ResumeLayout(False)

	End Sub
#End Region 
End Class
