<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmFrameMapping
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle7 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle8 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle9 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmFrameMapping))
        Me.grpMain = New System.Windows.Forms.GroupBox
        Me.lblBrace = New System.Windows.Forms.Label
        Me.lblbeam = New System.Windows.Forms.Label
        Me.lblColumn = New System.Windows.Forms.Label
        Me.braceSectionsDgv = New System.Windows.Forms.DataGridView
        Me.ETABS_Section3 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.BraceFamilyNameColumn = New System.Windows.Forms.DataGridViewComboBoxColumn
        Me.cboRevit_Section3 = New System.Windows.Forms.DataGridViewComboBoxColumn
        Me.beamSectionsDgv = New System.Windows.Forms.DataGridView
        Me.ETABS_Section2 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.RevitBeamFamilyColumn = New System.Windows.Forms.DataGridViewComboBoxColumn
        Me.cboRevit_Section2 = New System.Windows.Forms.DataGridViewComboBoxColumn
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.cmdOK = New System.Windows.Forms.Button
        Me.columnSectionsDgv = New System.Windows.Forms.DataGridView
        Me.ETABS_Section = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.RevitColFamilyColumn = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.cboRevit_Section = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.grpMain.SuspendLayout()
        CType(Me.braceSectionsDgv, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.beamSectionsDgv, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.columnSectionsDgv, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'grpMain
        '
        Me.grpMain.Controls.Add(Me.lblBrace)
        Me.grpMain.Controls.Add(Me.lblbeam)
        Me.grpMain.Controls.Add(Me.lblColumn)
        Me.grpMain.Controls.Add(Me.braceSectionsDgv)
        Me.grpMain.Controls.Add(Me.beamSectionsDgv)
        Me.grpMain.Controls.Add(Me.cmdCancel)
        Me.grpMain.Controls.Add(Me.cmdOK)
        Me.grpMain.Controls.Add(Me.columnSectionsDgv)
        Me.grpMain.Location = New System.Drawing.Point(7, 7)
        Me.grpMain.Name = "grpMain"
        Me.grpMain.Size = New System.Drawing.Size(519, 528)
        Me.grpMain.TabIndex = 0
        Me.grpMain.TabStop = False
        '
        'lblBrace
        '
        Me.lblBrace.AutoSize = True
        Me.lblBrace.Location = New System.Drawing.Point(10, 333)
        Me.lblBrace.Name = "lblBrace"
        Me.lblBrace.Size = New System.Drawing.Size(79, 13)
        Me.lblBrace.TabIndex = 21
        Me.lblBrace.Text = "Brace Mapping"
        '
        'lblbeam
        '
        Me.lblbeam.AutoSize = True
        Me.lblbeam.Location = New System.Drawing.Point(10, 173)
        Me.lblbeam.Name = "lblbeam"
        Me.lblbeam.Size = New System.Drawing.Size(78, 13)
        Me.lblbeam.TabIndex = 20
        Me.lblbeam.Text = "Beam Mapping"
        '
        'lblColumn
        '
        Me.lblColumn.AutoSize = True
        Me.lblColumn.Location = New System.Drawing.Point(10, 14)
        Me.lblColumn.Name = "lblColumn"
        Me.lblColumn.Size = New System.Drawing.Size(86, 13)
        Me.lblColumn.TabIndex = 19
        Me.lblColumn.Text = "Column Mapping"
        '
        'braceSectionsDgv
        '
        Me.braceSectionsDgv.AllowUserToAddRows = False
        Me.braceSectionsDgv.AllowUserToDeleteRows = False
        Me.braceSectionsDgv.AllowUserToResizeColumns = False
        Me.braceSectionsDgv.AllowUserToResizeRows = False
        Me.braceSectionsDgv.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.braceSectionsDgv.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ETABS_Section3, Me.BraceFamilyNameColumn, Me.cboRevit_Section3})
        Me.braceSectionsDgv.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnKeystroke
        Me.braceSectionsDgv.Location = New System.Drawing.Point(13, 352)
        Me.braceSectionsDgv.Name = "braceSectionsDgv"
        Me.braceSectionsDgv.RowHeadersVisible = False
        Me.braceSectionsDgv.Size = New System.Drawing.Size(495, 129)
        Me.braceSectionsDgv.TabIndex = 18
        '
        'ETABS_Section3
        '
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.ETABS_Section3.DefaultCellStyle = DataGridViewCellStyle1
        Me.ETABS_Section3.HeaderText = "ETABS/SAP2000 Section"
        Me.ETABS_Section3.Name = "ETABS_Section3"
        Me.ETABS_Section3.ReadOnly = True
        Me.ETABS_Section3.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.ETABS_Section3.Width = 156
        '
        'BraceFamilyNameColumn
        '
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.BraceFamilyNameColumn.DefaultCellStyle = DataGridViewCellStyle2
        Me.BraceFamilyNameColumn.HeaderText = "Revit Structure Family Name"
        Me.BraceFamilyNameColumn.Name = "BraceFamilyNameColumn"
        Me.BraceFamilyNameColumn.Width = 168
        '
        'cboRevit_Section3
        '
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.cboRevit_Section3.DefaultCellStyle = DataGridViewCellStyle3
        Me.cboRevit_Section3.DisplayStyle = System.Windows.Forms.DataGridViewComboBoxDisplayStyle.ComboBox
        Me.cboRevit_Section3.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cboRevit_Section3.HeaderText = "Revit Structure Family Type"
        Me.cboRevit_Section3.Name = "cboRevit_Section3"
        Me.cboRevit_Section3.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.cboRevit_Section3.Width = 167
        '
        'beamSectionsDgv
        '
        Me.beamSectionsDgv.AllowUserToAddRows = False
        Me.beamSectionsDgv.AllowUserToDeleteRows = False
        Me.beamSectionsDgv.AllowUserToResizeColumns = False
        Me.beamSectionsDgv.AllowUserToResizeRows = False
        Me.beamSectionsDgv.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.beamSectionsDgv.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ETABS_Section2, Me.RevitBeamFamilyColumn, Me.cboRevit_Section2})
        Me.beamSectionsDgv.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnKeystroke
        Me.beamSectionsDgv.Location = New System.Drawing.Point(13, 192)
        Me.beamSectionsDgv.Name = "beamSectionsDgv"
        Me.beamSectionsDgv.RowHeadersVisible = False
        Me.beamSectionsDgv.Size = New System.Drawing.Size(495, 129)
        Me.beamSectionsDgv.TabIndex = 17
        '
        'ETABS_Section2
        '
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.ETABS_Section2.DefaultCellStyle = DataGridViewCellStyle4
        Me.ETABS_Section2.HeaderText = "ETABS/SAP2000 Section"
        Me.ETABS_Section2.Name = "ETABS_Section2"
        Me.ETABS_Section2.ReadOnly = True
        Me.ETABS_Section2.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.ETABS_Section2.Width = 156
        '
        'RevitBeamFamilyColumn
        '
        DataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.RevitBeamFamilyColumn.DefaultCellStyle = DataGridViewCellStyle5
        Me.RevitBeamFamilyColumn.HeaderText = "Revit Structure Family Name"
        Me.RevitBeamFamilyColumn.Name = "RevitBeamFamilyColumn"
        Me.RevitBeamFamilyColumn.Width = 168
        '
        'cboRevit_Section2
        '
        DataGridViewCellStyle6.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.cboRevit_Section2.DefaultCellStyle = DataGridViewCellStyle6
        Me.cboRevit_Section2.DisplayStyle = System.Windows.Forms.DataGridViewComboBoxDisplayStyle.ComboBox
        Me.cboRevit_Section2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cboRevit_Section2.HeaderText = "Revit Structure Family Type"
        Me.cboRevit_Section2.Name = "cboRevit_Section2"
        Me.cboRevit_Section2.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.cboRevit_Section2.Width = 167
        '
        'cmdCancel
        '
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCancel.Location = New System.Drawing.Point(281, 493)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCancel.Size = New System.Drawing.Size(66, 22)
        Me.cmdCancel.TabIndex = 16
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = False
        '
        'cmdOK
        '
        Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOK.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOK.Location = New System.Drawing.Point(193, 493)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOK.Size = New System.Drawing.Size(66, 22)
        Me.cmdOK.TabIndex = 15
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = False
        '
        'columnSectionsDgv
        '
        Me.columnSectionsDgv.AllowUserToAddRows = False
        Me.columnSectionsDgv.AllowUserToDeleteRows = False
        Me.columnSectionsDgv.AllowUserToResizeColumns = False
        Me.columnSectionsDgv.AllowUserToResizeRows = False
        Me.columnSectionsDgv.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.columnSectionsDgv.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ETABS_Section, Me.RevitColFamilyColumn, Me.cboRevit_Section})
        Me.columnSectionsDgv.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.columnSectionsDgv.Location = New System.Drawing.Point(12, 32)
        Me.columnSectionsDgv.Name = "columnSectionsDgv"
        Me.columnSectionsDgv.RowHeadersVisible = False
        Me.columnSectionsDgv.Size = New System.Drawing.Size(495, 129)
        Me.columnSectionsDgv.TabIndex = 0
        '
        'ETABS_Section
        '
        DataGridViewCellStyle7.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.ETABS_Section.DefaultCellStyle = DataGridViewCellStyle7
        Me.ETABS_Section.HeaderText = "ETABS/SAP2000 Section"
        Me.ETABS_Section.Name = "ETABS_Section"
        Me.ETABS_Section.ReadOnly = True
        Me.ETABS_Section.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.ETABS_Section.Width = 156
        '
        'RevitColFamilyColumn
        '
        DataGridViewCellStyle8.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.RevitColFamilyColumn.DefaultCellStyle = DataGridViewCellStyle8
        Me.RevitColFamilyColumn.HeaderText = "Revit Structure Family Name"
        Me.RevitColFamilyColumn.Name = "RevitColFamilyColumn"
        Me.RevitColFamilyColumn.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.RevitColFamilyColumn.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.RevitColFamilyColumn.Width = 168
        '
        'cboRevit_Section
        '
        DataGridViewCellStyle9.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.cboRevit_Section.DefaultCellStyle = DataGridViewCellStyle9
        Me.cboRevit_Section.HeaderText = "Revit Structure Family Type"
        Me.cboRevit_Section.Name = "cboRevit_Section"
        Me.cboRevit_Section.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.cboRevit_Section.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.cboRevit_Section.Width = 167
        '
        'frmFrameMapping
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(533, 541)
        Me.Controls.Add(Me.grpMain)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmFrameMapping"
        Me.Text = "Frame Section Mapping"
        Me.grpMain.ResumeLayout(False)
        Me.grpMain.PerformLayout()
        CType(Me.braceSectionsDgv, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.beamSectionsDgv, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.columnSectionsDgv, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents grpMain As System.Windows.Forms.GroupBox
    Friend WithEvents columnSectionsDgv As System.Windows.Forms.DataGridView
    Public WithEvents cmdCancel As System.Windows.Forms.Button
    Public WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents braceSectionsDgv As System.Windows.Forms.DataGridView
    Friend WithEvents beamSectionsDgv As System.Windows.Forms.DataGridView
    Friend WithEvents lblBrace As System.Windows.Forms.Label
    Friend WithEvents lblbeam As System.Windows.Forms.Label
    Friend WithEvents lblColumn As System.Windows.Forms.Label
    Friend WithEvents ETABS_Section2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents RevitBeamFamilyColumn As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents cboRevit_Section2 As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents ETABS_Section As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents RevitColFamilyColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents cboRevit_Section As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ETABS_Section3 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents BraceFamilyNameColumn As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents cboRevit_Section3 As System.Windows.Forms.DataGridViewComboBoxColumn
End Class
