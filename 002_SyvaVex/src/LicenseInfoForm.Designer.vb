<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
<System.Runtime.InteropServices.ComVisible(False)> _
Partial Class LicenseInfoForm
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
	Public ToolTip1 As System.Windows.Forms.ToolTip
	Public WithEvents lblDays As System.Windows.Forms.Label
	Public WithEvents lblVersion As System.Windows.Forms.Label
	Public WithEvents lblLicense As System.Windows.Forms.Label
	Public WithEvents _lbl_1 As System.Windows.Forms.Label
	Public WithEvents _lbl_0 As System.Windows.Forms.Label
	Public WithEvents _lbl_2 As System.Windows.Forms.Label
	Public WithEvents lblType As System.Windows.Forms.Label
	Public WithEvents _lbl_8 As System.Windows.Forms.Label
	Public WithEvents _frm_1 As System.Windows.Forms.GroupBox
    Public WithEvents _lbl_6 As System.Windows.Forms.Label
    Public WithEvents _lbl_7 As System.Windows.Forms.Label
    Public WithEvents lblTotal As System.Windows.Forms.Label
    Public WithEvents _frm_3 As System.Windows.Forms.GroupBox
    Public WithEvents lblCode As System.Windows.Forms.Label
    Public WithEvents _lbl_5 As System.Windows.Forms.Label
    Public WithEvents lblSelector As System.Windows.Forms.Label
    Public WithEvents lblCriteria As System.Windows.Forms.Label
    Public WithEvents _lbl_3 As System.Windows.Forms.Label
    Public WithEvents _lbl_4 As System.Windows.Forms.Label
    Public WithEvents _frm_2 As System.Windows.Forms.GroupBox
    Public WithEvents cmdOK As System.Windows.Forms.Button
    Public WithEvents _frm_0 As System.Windows.Forms.GroupBox
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(LicenseInfoForm))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me._frm_0 = New System.Windows.Forms.GroupBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.lblCopyright = New System.Windows.Forms.Label
        Me._frm_1 = New System.Windows.Forms.GroupBox
        Me.lblDays = New System.Windows.Forms.Label
        Me.lblVersion = New System.Windows.Forms.Label
        Me.lblLicense = New System.Windows.Forms.Label
        Me._lbl_1 = New System.Windows.Forms.Label
        Me._lbl_0 = New System.Windows.Forms.Label
        Me._lbl_2 = New System.Windows.Forms.Label
        Me.lblType = New System.Windows.Forms.Label
        Me._lbl_8 = New System.Windows.Forms.Label
        Me._frm_3 = New System.Windows.Forms.GroupBox
        Me.lblServer = New System.Windows.Forms.Label
        Me.lblTotal = New System.Windows.Forms.Label
        Me._lbl_6 = New System.Windows.Forms.Label
        Me._lbl_7 = New System.Windows.Forms.Label
        Me._frm_2 = New System.Windows.Forms.GroupBox
        Me.lblCode = New System.Windows.Forms.Label
        Me._lbl_5 = New System.Windows.Forms.Label
        Me.lblSelector = New System.Windows.Forms.Label
        Me.lblCriteria = New System.Windows.Forms.Label
        Me._lbl_3 = New System.Windows.Forms.Label
        Me._lbl_4 = New System.Windows.Forms.Label
        Me.cmdOK = New System.Windows.Forms.Button
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider
        Me._frm_0.SuspendLayout()
        Me._frm_1.SuspendLayout()
        Me._frm_3.SuspendLayout()
        Me._frm_2.SuspendLayout()
        Me.SuspendLayout()
        '
        '_frm_0
        '
        Me._frm_0.BackColor = System.Drawing.SystemColors.Control
        Me._frm_0.Controls.Add(Me.Label1)
        Me._frm_0.Controls.Add(Me.lblCopyright)
        Me._frm_0.Controls.Add(Me._frm_1)
        Me._frm_0.Controls.Add(Me._frm_3)
        Me._frm_0.Controls.Add(Me._frm_2)
        Me._frm_0.Controls.Add(Me.cmdOK)
        Me._frm_0.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._frm_0.ForeColor = System.Drawing.SystemColors.ControlText
        Me._frm_0.Location = New System.Drawing.Point(10, 6)
        Me._frm_0.Name = "_frm_0"
        Me._frm_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._frm_0.Size = New System.Drawing.Size(310, 389)
        Me._frm_0.TabIndex = 0
        Me._frm_0.TabStop = False
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Label1.Location = New System.Drawing.Point(34, 323)
        Me.Label1.Name = "Label1"
        Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label1.Size = New System.Drawing.Size(247, 17)
        Me.Label1.TabIndex = 5
        Me.Label1.Text = "www.northwind-design.example"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblCopyright
        '
        Me.lblCopyright.AutoSize = True
        Me.lblCopyright.BackColor = System.Drawing.Color.Transparent
        Me.lblCopyright.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblCopyright.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCopyright.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lblCopyright.Location = New System.Drawing.Point(34, 307)
        Me.lblCopyright.Name = "lblCopyright"
        Me.lblCopyright.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblCopyright.Size = New System.Drawing.Size(242, 13)
        Me.lblCopyright.TabIndex = 4
        Me.lblCopyright.Text = "Copyright(c) 2014 Northwind Design "
        '
        '_frm_1
        '
        Me._frm_1.BackColor = System.Drawing.SystemColors.Control
        Me._frm_1.Controls.Add(Me.lblDays)
        Me._frm_1.Controls.Add(Me.lblVersion)
        Me._frm_1.Controls.Add(Me.lblLicense)
        Me._frm_1.Controls.Add(Me._lbl_1)
        Me._frm_1.Controls.Add(Me._lbl_0)
        Me._frm_1.Controls.Add(Me._lbl_2)
        Me._frm_1.Controls.Add(Me.lblType)
        Me._frm_1.Controls.Add(Me._lbl_8)
        Me._frm_1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._frm_1.ForeColor = System.Drawing.SystemColors.ControlText
        Me._frm_1.Location = New System.Drawing.Point(14, 14)
        Me._frm_1.Name = "_frm_1"
        Me._frm_1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._frm_1.Size = New System.Drawing.Size(282, 94)
        Me._frm_1.TabIndex = 1
        Me._frm_1.TabStop = False
        Me._frm_1.Text = "License"
        '
        'lblDays
        '
        Me.lblDays.AutoSize = True
        Me.lblDays.BackColor = System.Drawing.SystemColors.Control
        Me.lblDays.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblDays.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDays.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblDays.Location = New System.Drawing.Point(232, 66)
        Me.lblDays.Name = "lblDays"
        Me.lblDays.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblDays.Size = New System.Drawing.Size(25, 14)
        Me.lblDays.TabIndex = 7
        Me.lblDays.Text = "364"
        Me.lblDays.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblVersion
        '
        Me.lblVersion.AutoSize = True
        Me.lblVersion.BackColor = System.Drawing.SystemColors.Control
        Me.lblVersion.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblVersion.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblVersion.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblVersion.Location = New System.Drawing.Point(234, 22)
        Me.lblVersion.Name = "lblVersion"
        Me.lblVersion.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblVersion.Size = New System.Drawing.Size(0, 14)
        Me.lblVersion.TabIndex = 3
        Me.lblVersion.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblLicense
        '
        Me.lblLicense.AutoSize = True
        Me.lblLicense.BackColor = System.Drawing.SystemColors.Control
        Me.lblLicense.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblLicense.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLicense.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblLicense.Location = New System.Drawing.Point(80, 22)
        Me.lblLicense.Name = "lblLicense"
        Me.lblLicense.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblLicense.Size = New System.Drawing.Size(0, 14)
        Me.lblLicense.TabIndex = 1
        Me.lblLicense.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        '_lbl_1
        '
        Me._lbl_1.AutoSize = True
        Me._lbl_1.BackColor = System.Drawing.Color.Transparent
        Me._lbl_1.Cursor = System.Windows.Forms.Cursors.Default
        Me._lbl_1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._lbl_1.ForeColor = System.Drawing.SystemColors.WindowText
        Me._lbl_1.Location = New System.Drawing.Point(150, 22)
        Me._lbl_1.Name = "_lbl_1"
        Me._lbl_1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lbl_1.Size = New System.Drawing.Size(82, 13)
        Me._lbl_1.TabIndex = 2
        Me._lbl_1.Text = "License Version"
        Me._lbl_1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        '_lbl_0
        '
        Me._lbl_0.AutoSize = True
        Me._lbl_0.BackColor = System.Drawing.Color.Transparent
        Me._lbl_0.Cursor = System.Windows.Forms.Cursors.Default
        Me._lbl_0.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._lbl_0.ForeColor = System.Drawing.SystemColors.WindowText
        Me._lbl_0.Location = New System.Drawing.Point(20, 22)
        Me._lbl_0.Name = "_lbl_0"
        Me._lbl_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lbl_0.Size = New System.Drawing.Size(43, 13)
        Me._lbl_0.TabIndex = 0
        Me._lbl_0.Text = "Feature"
        '
        '_lbl_2
        '
        Me._lbl_2.AutoSize = True
        Me._lbl_2.BackColor = System.Drawing.Color.Transparent
        Me._lbl_2.Cursor = System.Windows.Forms.Cursors.Default
        Me._lbl_2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._lbl_2.ForeColor = System.Drawing.SystemColors.WindowText
        Me._lbl_2.Location = New System.Drawing.Point(20, 66)
        Me._lbl_2.Name = "_lbl_2"
        Me._lbl_2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lbl_2.Size = New System.Drawing.Size(153, 13)
        Me._lbl_2.TabIndex = 6
        Me._lbl_2.Text = "Number of days left on License"
        '
        'lblType
        '
        Me.lblType.AutoSize = True
        Me.lblType.BackColor = System.Drawing.Color.Transparent
        Me.lblType.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblType.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblType.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lblType.Location = New System.Drawing.Point(80, 44)
        Me.lblType.Name = "lblType"
        Me.lblType.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblType.Size = New System.Drawing.Size(96, 14)
        Me.lblType.TabIndex = 5
        Me.lblType.Text = "Normal Network"
        Me.lblType.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        '_lbl_8
        '
        Me._lbl_8.AutoSize = True
        Me._lbl_8.BackColor = System.Drawing.Color.Transparent
        Me._lbl_8.Cursor = System.Windows.Forms.Cursors.Default
        Me._lbl_8.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._lbl_8.ForeColor = System.Drawing.SystemColors.WindowText
        Me._lbl_8.Location = New System.Drawing.Point(20, 44)
        Me._lbl_8.Name = "_lbl_8"
        Me._lbl_8.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lbl_8.Size = New System.Drawing.Size(31, 13)
        Me._lbl_8.TabIndex = 4
        Me._lbl_8.Text = "Type"
        '
        '_frm_3
        '
        Me._frm_3.BackColor = System.Drawing.SystemColors.Control
        Me._frm_3.Controls.Add(Me.lblServer)
        Me._frm_3.Controls.Add(Me.lblTotal)
        Me._frm_3.Controls.Add(Me._lbl_6)
        Me._frm_3.Controls.Add(Me._lbl_7)
        Me._frm_3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._frm_3.ForeColor = System.Drawing.SystemColors.ControlText
        Me._frm_3.Location = New System.Drawing.Point(14, 214)
        Me._frm_3.Name = "_frm_3"
        Me._frm_3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._frm_3.Size = New System.Drawing.Size(282, 74)
        Me._frm_3.TabIndex = 3
        Me._frm_3.TabStop = False
        Me._frm_3.Text = "License Server"
        '
        'lblServer
        '
        Me.lblServer.AutoEllipsis = True
        Me.lblServer.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lblServer.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lblServer.Location = New System.Drawing.Point(77, 23)
        Me.lblServer.Name = "lblServer"
        Me.lblServer.Size = New System.Drawing.Size(187, 16)
        Me.lblServer.TabIndex = 5
        Me.lblServer.Text = "testhost.example"
        '
        'lblTotal
        '
        Me.lblTotal.AutoSize = True
        Me.lblTotal.BackColor = System.Drawing.SystemColors.Control
        Me.lblTotal.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblTotal.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTotal.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblTotal.Location = New System.Drawing.Point(232, 44)
        Me.lblTotal.Name = "lblTotal"
        Me.lblTotal.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblTotal.Size = New System.Drawing.Size(19, 14)
        Me.lblTotal.TabIndex = 3
        Me.lblTotal.Text = "10"
        Me.lblTotal.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        '_lbl_6
        '
        Me._lbl_6.AutoSize = True
        Me._lbl_6.BackColor = System.Drawing.Color.Transparent
        Me._lbl_6.Cursor = System.Windows.Forms.Cursors.Default
        Me._lbl_6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._lbl_6.ForeColor = System.Drawing.SystemColors.WindowText
        Me._lbl_6.Location = New System.Drawing.Point(20, 22)
        Me._lbl_6.Name = "_lbl_6"
        Me._lbl_6.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lbl_6.Size = New System.Drawing.Size(38, 13)
        Me._lbl_6.TabIndex = 0
        Me._lbl_6.Text = "Server"
        '
        '_lbl_7
        '
        Me._lbl_7.AutoSize = True
        Me._lbl_7.BackColor = System.Drawing.Color.Transparent
        Me._lbl_7.Cursor = System.Windows.Forms.Cursors.Default
        Me._lbl_7.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._lbl_7.ForeColor = System.Drawing.SystemColors.WindowText
        Me._lbl_7.Location = New System.Drawing.Point(20, 44)
        Me._lbl_7.Name = "_lbl_7"
        Me._lbl_7.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lbl_7.Size = New System.Drawing.Size(147, 13)
        Me._lbl_7.TabIndex = 2
        Me._lbl_7.Text = "Total # of Licenses on Server"
        '
        '_frm_2
        '
        Me._frm_2.BackColor = System.Drawing.SystemColors.Control
        Me._frm_2.Controls.Add(Me.lblCode)
        Me._frm_2.Controls.Add(Me._lbl_5)
        Me._frm_2.Controls.Add(Me.lblSelector)
        Me._frm_2.Controls.Add(Me.lblCriteria)
        Me._frm_2.Controls.Add(Me._lbl_3)
        Me._frm_2.Controls.Add(Me._lbl_4)
        Me._frm_2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._frm_2.ForeColor = System.Drawing.SystemColors.ControlText
        Me._frm_2.Location = New System.Drawing.Point(14, 114)
        Me._frm_2.Name = "_frm_2"
        Me._frm_2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._frm_2.Size = New System.Drawing.Size(282, 94)
        Me._frm_2.TabIndex = 2
        Me._frm_2.TabStop = False
        Me._frm_2.Text = "Locking Data "
        '
        'lblCode
        '
        Me.lblCode.AutoSize = True
        Me.lblCode.BackColor = System.Drawing.Color.Transparent
        Me.lblCode.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblCode.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCode.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblCode.Location = New System.Drawing.Point(146, 66)
        Me.lblCode.Name = "lblCode"
        Me.lblCode.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblCode.Size = New System.Drawing.Size(49, 14)
        Me.lblCode.TabIndex = 5
        Me.lblCode.Text = "0x23770"
        Me.lblCode.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        '_lbl_5
        '
        Me._lbl_5.AutoSize = True
        Me._lbl_5.BackColor = System.Drawing.Color.Transparent
        Me._lbl_5.Cursor = System.Windows.Forms.Cursors.Default
        Me._lbl_5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._lbl_5.ForeColor = System.Drawing.SystemColors.WindowText
        Me._lbl_5.Location = New System.Drawing.Point(20, 66)
        Me._lbl_5.Name = "_lbl_5"
        Me._lbl_5.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lbl_5.Size = New System.Drawing.Size(32, 13)
        Me._lbl_5.TabIndex = 4
        Me._lbl_5.Text = "Code"
        '
        'lblSelector
        '
        Me.lblSelector.AutoSize = True
        Me.lblSelector.BackColor = System.Drawing.Color.Transparent
        Me.lblSelector.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblSelector.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSelector.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblSelector.Location = New System.Drawing.Point(146, 44)
        Me.lblSelector.Name = "lblSelector"
        Me.lblSelector.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblSelector.Size = New System.Drawing.Size(25, 14)
        Me.lblSelector.TabIndex = 3
        Me.lblSelector.Text = "0x4"
        Me.lblSelector.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblCriteria
        '
        Me.lblCriteria.AutoSize = True
        Me.lblCriteria.BackColor = System.Drawing.Color.Transparent
        Me.lblCriteria.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblCriteria.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCriteria.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblCriteria.Location = New System.Drawing.Point(146, 22)
        Me.lblCriteria.Name = "lblCriteria"
        Me.lblCriteria.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblCriteria.Size = New System.Drawing.Size(47, 14)
        Me.lblCriteria.TabIndex = 1
        Me.lblCriteria.Text = "Disk ID "
        Me.lblCriteria.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        '_lbl_3
        '
        Me._lbl_3.AutoSize = True
        Me._lbl_3.BackColor = System.Drawing.Color.Transparent
        Me._lbl_3.Cursor = System.Windows.Forms.Cursors.Default
        Me._lbl_3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._lbl_3.ForeColor = System.Drawing.SystemColors.WindowText
        Me._lbl_3.Location = New System.Drawing.Point(20, 22)
        Me._lbl_3.Name = "_lbl_3"
        Me._lbl_3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lbl_3.Size = New System.Drawing.Size(80, 13)
        Me._lbl_3.TabIndex = 0
        Me._lbl_3.Text = "Locking Criteria"
        '
        '_lbl_4
        '
        Me._lbl_4.AutoSize = True
        Me._lbl_4.BackColor = System.Drawing.Color.Transparent
        Me._lbl_4.Cursor = System.Windows.Forms.Cursors.Default
        Me._lbl_4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._lbl_4.ForeColor = System.Drawing.SystemColors.WindowText
        Me._lbl_4.Location = New System.Drawing.Point(20, 44)
        Me._lbl_4.Name = "_lbl_4"
        Me._lbl_4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lbl_4.Size = New System.Drawing.Size(46, 13)
        Me._lbl_4.TabIndex = 2
        Me._lbl_4.Text = "Selector"
        '
        'cmdOK
        '
        Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOK.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOK.Location = New System.Drawing.Point(122, 355)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOK.Size = New System.Drawing.Size(66, 22)
        Me.cmdOK.TabIndex = 6
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = False
        '
        'LicenseInfoForm
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(329, 401)
        Me.Controls.Add(Me._frm_0)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(142, 264)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "LicenseInfoForm"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "License Info"
        Me.TopMost = True
        Me._frm_0.ResumeLayout(False)
        Me._frm_0.PerformLayout()
        Me._frm_1.ResumeLayout(False)
        Me._frm_1.PerformLayout()
        Me._frm_3.ResumeLayout(False)
        Me._frm_3.PerformLayout()
        Me._frm_2.ResumeLayout(False)
        Me._frm_2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Public WithEvents lblCopyright As System.Windows.Forms.Label
    Public WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
    Friend WithEvents lblServer As System.Windows.Forms.Label
#End Region 
End Class
