<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmOptions
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
        Try
            If Disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(Disposing)
        End Try
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.gbxObjects = New System.Windows.Forms.GroupBox()
        Me.chkGrids = New System.Windows.Forms.CheckBox()
        Me.ChkFrames = New System.Windows.Forms.CheckBox()
        Me.ChkWalls = New System.Windows.Forms.CheckBox()
        Me.ChkFloorSlabs = New System.Windows.Forms.CheckBox()
        Me.chkFootings = New System.Windows.Forms.CheckBox()
        Me.ChkPointLoads = New System.Windows.Forms.CheckBox()
        Me.chkLineLoads = New System.Windows.Forms.CheckBox()
        Me.chkAreaLoads = New System.Windows.Forms.CheckBox()
        Me.chkLoadCombos = New System.Windows.Forms.CheckBox()
        Me.chkSelection = New System.Windows.Forms.CheckBox()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.gbxObjects.SuspendLayout()
        Me.SuspendLayout()
        '
        'gbxObjects
        '
        Me.gbxObjects.Controls.Add(Me.chkGrids)
        Me.gbxObjects.Controls.Add(Me.ChkFrames)
        Me.gbxObjects.Controls.Add(Me.ChkWalls)
        Me.gbxObjects.Controls.Add(Me.ChkFloorSlabs)
        Me.gbxObjects.Controls.Add(Me.chkFootings)
        Me.gbxObjects.Controls.Add(Me.ChkPointLoads)
        Me.gbxObjects.Controls.Add(Me.chkLineLoads)
        Me.gbxObjects.Controls.Add(Me.chkAreaLoads)
        Me.gbxObjects.Controls.Add(Me.chkLoadCombos)
        Me.gbxObjects.Location = New System.Drawing.Point(12, 12)
        Me.gbxObjects.Name = "gbxObjects"
        Me.gbxObjects.Size = New System.Drawing.Size(260, 264)
        Me.gbxObjects.TabIndex = 0
        Me.gbxObjects.TabStop = False
        Me.gbxObjects.Text = "Objects to Export"
        '
        'chkGrids
        '
        Me.chkGrids.AutoSize = True
        Me.chkGrids.Checked = True
        Me.chkGrids.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkGrids.Location = New System.Drawing.Point(16, 22)
        Me.chkGrids.Name = "chkGrids"
        Me.chkGrids.TabIndex = 0
        Me.chkGrids.Text = "Grid Lines"
        '
        'ChkFrames
        '
        Me.ChkFrames.AutoSize = True
        Me.ChkFrames.Checked = True
        Me.ChkFrames.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ChkFrames.Location = New System.Drawing.Point(16, 48)
        Me.ChkFrames.Name = "ChkFrames"
        Me.ChkFrames.TabIndex = 1
        Me.ChkFrames.Text = "Frames"
        '
        'ChkWalls
        '
        Me.ChkWalls.AutoSize = True
        Me.ChkWalls.Checked = True
        Me.ChkWalls.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ChkWalls.Location = New System.Drawing.Point(16, 74)
        Me.ChkWalls.Name = "ChkWalls"
        Me.ChkWalls.TabIndex = 2
        Me.ChkWalls.Text = "Walls"
        '
        'ChkFloorSlabs
        '
        Me.ChkFloorSlabs.AutoSize = True
        Me.ChkFloorSlabs.Checked = True
        Me.ChkFloorSlabs.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ChkFloorSlabs.Location = New System.Drawing.Point(16, 100)
        Me.ChkFloorSlabs.Name = "ChkFloorSlabs"
        Me.ChkFloorSlabs.TabIndex = 3
        Me.ChkFloorSlabs.Text = "Floor Slabs"
        '
        'chkFootings
        '
        Me.chkFootings.AutoSize = True
        Me.chkFootings.Checked = True
        Me.chkFootings.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkFootings.Location = New System.Drawing.Point(16, 126)
        Me.chkFootings.Name = "chkFootings"
        Me.chkFootings.TabIndex = 4
        Me.chkFootings.Text = "Footings"
        '
        'ChkPointLoads
        '
        Me.ChkPointLoads.AutoSize = True
        Me.ChkPointLoads.Checked = True
        Me.ChkPointLoads.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ChkPointLoads.Location = New System.Drawing.Point(16, 152)
        Me.ChkPointLoads.Name = "ChkPointLoads"
        Me.ChkPointLoads.TabIndex = 5
        Me.ChkPointLoads.Text = "Point Loads"
        '
        'chkLineLoads
        '
        Me.chkLineLoads.AutoSize = True
        Me.chkLineLoads.Checked = True
        Me.chkLineLoads.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkLineLoads.Location = New System.Drawing.Point(16, 178)
        Me.chkLineLoads.Name = "chkLineLoads"
        Me.chkLineLoads.TabIndex = 6
        Me.chkLineLoads.Text = "Line Loads"
        '
        'chkAreaLoads
        '
        Me.chkAreaLoads.AutoSize = True
        Me.chkAreaLoads.Checked = True
        Me.chkAreaLoads.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkAreaLoads.Location = New System.Drawing.Point(16, 204)
        Me.chkAreaLoads.Name = "chkAreaLoads"
        Me.chkAreaLoads.TabIndex = 7
        Me.chkAreaLoads.Text = "Area Loads"
        '
        'chkLoadCombos
        '
        Me.chkLoadCombos.AutoSize = True
        Me.chkLoadCombos.Checked = True
        Me.chkLoadCombos.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkLoadCombos.Location = New System.Drawing.Point(16, 230)
        Me.chkLoadCombos.Name = "chkLoadCombos"
        Me.chkLoadCombos.TabIndex = 8
        Me.chkLoadCombos.Text = "Load Combos"
        '
        'chkSelection
        '
        Me.chkSelection.AutoSize = True
        Me.chkSelection.Location = New System.Drawing.Point(28, 284)
        Me.chkSelection.Name = "chkSelection"
        Me.chkSelection.TabIndex = 1
        Me.chkSelection.Text = "Export selected items only"
        '
        'cmdOK
        '
        Me.cmdOK.Location = New System.Drawing.Point(110, 316)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(76, 24)
        Me.cmdOK.TabIndex = 2
        Me.cmdOK.Text = "OK"
        '
        'cmdCancel
        '
        Me.cmdCancel.Location = New System.Drawing.Point(196, 316)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(76, 24)
        Me.cmdCancel.TabIndex = 3
        Me.cmdCancel.Text = "Cancel"
        '
        'frmOptions
        '
        Me.AcceptButton = Me.cmdOK
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(284, 352)
        Me.Controls.Add(Me.gbxObjects)
        Me.Controls.Add(Me.chkSelection)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmOptions"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Export Options"
        Me.gbxObjects.ResumeLayout(False)
        Me.gbxObjects.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents gbxObjects As System.Windows.Forms.GroupBox
    Friend WithEvents chkGrids As System.Windows.Forms.CheckBox
    Friend WithEvents ChkFrames As System.Windows.Forms.CheckBox
    Friend WithEvents ChkWalls As System.Windows.Forms.CheckBox
    Friend WithEvents ChkFloorSlabs As System.Windows.Forms.CheckBox
    Friend WithEvents chkFootings As System.Windows.Forms.CheckBox
    Friend WithEvents ChkPointLoads As System.Windows.Forms.CheckBox
    Friend WithEvents chkLineLoads As System.Windows.Forms.CheckBox
    Friend WithEvents chkAreaLoads As System.Windows.Forms.CheckBox
    Friend WithEvents chkLoadCombos As System.Windows.Forms.CheckBox
    Friend WithEvents chkSelection As System.Windows.Forms.CheckBox
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
End Class
