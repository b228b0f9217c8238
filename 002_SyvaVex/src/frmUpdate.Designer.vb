<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmUpdate
    Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
    <System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub
    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmUpdate))
        Me.grpMain = New System.Windows.Forms.GroupBox()
        Me.InfotoUpdateGroupBox = New System.Windows.Forms.GroupBox()
        Me.UpdateBothRadioButton = New System.Windows.Forms.RadioButton()
        Me.UpdateDesignsRadioButton = New System.Windows.Forms.RadioButton()
        Me.UpdateGeometryRadioButton = New System.Windows.Forms.RadioButton()
        Me.WarningLabel = New System.Windows.Forms.Label()
        Me.grpMapping = New System.Windows.Forms.GroupBox()
        Me.btnWallSections = New System.Windows.Forms.Button()
        Me.btnFloorSections = New System.Windows.Forms.Button()
        Me.btnObjects = New System.Windows.Forms.Button()
        Me.btnFrameSections = New System.Windows.Forms.Button()
        Me.gbxObjects = New System.Windows.Forms.GroupBox()
        Me.chkLoadCombos = New System.Windows.Forms.CheckBox()
        Me.chkAreaLoads = New System.Windows.Forms.CheckBox()
        Me.chkSelection = New System.Windows.Forms.CheckBox()
        Me.chkLineLoads = New System.Windows.Forms.CheckBox()
        Me.ChkPointLoads = New System.Windows.Forms.CheckBox()
        Me.ChkOpenings = New System.Windows.Forms.CheckBox()
        Me.ChkFloorSlabs = New System.Windows.Forms.CheckBox()
        Me.ChkWalls = New System.Windows.Forms.CheckBox()
        Me.ChkFrames = New System.Windows.Forms.CheckBox()
        Me.chkGrids = New System.Windows.Forms.CheckBox()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.grpWall = New System.Windows.Forms.GroupBox()
        Me.chkWall = New System.Windows.Forms.CheckBox()
        Me.lblWall2 = New System.Windows.Forms.Label()
        Me.lblWall1 = New System.Windows.Forms.Label()
        Me.grpFloor = New System.Windows.Forms.GroupBox()
        Me.chkFloor = New System.Windows.Forms.CheckBox()
        Me.lblFloor2 = New System.Windows.Forms.Label()
        Me.lblFloor1 = New System.Windows.Forms.Label()
        Me.GrpStructuralFraming = New System.Windows.Forms.GroupBox()
        Me.chkBeamBrace = New System.Windows.Forms.CheckBox()
        Me.lblBeamBrace2 = New System.Windows.Forms.Label()
        Me.lblBeamBrace1 = New System.Windows.Forms.Label()
        Me.grpColumn = New System.Windows.Forms.GroupBox()
        Me.chkColumn = New System.Windows.Forms.CheckBox()
        Me.lblColumn2 = New System.Windows.Forms.Label()
        Me.lblColumn1 = New System.Windows.Forms.Label()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.AboutToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.grpMain.SuspendLayout()
        Me.InfotoUpdateGroupBox.SuspendLayout()
        Me.grpMapping.SuspendLayout()
        Me.gbxObjects.SuspendLayout()
        Me.grpWall.SuspendLayout()
        Me.grpFloor.SuspendLayout()
        Me.GrpStructuralFraming.SuspendLayout()
        Me.grpColumn.SuspendLayout()
        Me.MenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'grpMain
        '
        Me.grpMain.Controls.Add(Me.InfotoUpdateGroupBox)
        Me.grpMain.Controls.Add(Me.WarningLabel)
        Me.grpMain.Controls.Add(Me.grpMapping)
        Me.grpMain.Controls.Add(Me.gbxObjects)
        Me.grpMain.Controls.Add(Me.cmdCancel)
        Me.grpMain.Controls.Add(Me.cmdOK)
        Me.grpMain.Controls.Add(Me.grpWall)
        Me.grpMain.Controls.Add(Me.grpFloor)
        Me.grpMain.Controls.Add(Me.GrpStructuralFraming)
        Me.grpMain.Controls.Add(Me.grpColumn)
        Me.grpMain.Location = New System.Drawing.Point(13, 28)
        Me.grpMain.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.grpMain.Name = "grpMain"
        Me.grpMain.Padding = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.grpMain.Size = New System.Drawing.Size(1191, 537)
        Me.grpMain.TabIndex = 0
        Me.grpMain.TabStop = False
        '
        'InfotoUpdateGroupBox
        '
        Me.InfotoUpdateGroupBox.Controls.Add(Me.UpdateBothRadioButton)
        Me.InfotoUpdateGroupBox.Controls.Add(Me.UpdateDesignsRadioButton)
        Me.InfotoUpdateGroupBox.Controls.Add(Me.UpdateGeometryRadioButton)
        Me.InfotoUpdateGroupBox.Location = New System.Drawing.Point(19, 367)
        Me.InfotoUpdateGroupBox.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.InfotoUpdateGroupBox.Name = "InfotoUpdateGroupBox"
        Me.InfotoUpdateGroupBox.Padding = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.InfotoUpdateGroupBox.Size = New System.Drawing.Size(376, 108)
        Me.InfotoUpdateGroupBox.TabIndex = 25
        Me.InfotoUpdateGroupBox.TabStop = False
        Me.InfotoUpdateGroupBox.Text = "Information to Update"
        '
        'UpdateBothRadioButton
        '
        Me.UpdateBothRadioButton.AutoSize = True
        Me.UpdateBothRadioButton.Checked = True
        Me.UpdateBothRadioButton.Location = New System.Drawing.Point(21, 81)
        Me.UpdateBothRadioButton.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.UpdateBothRadioButton.Name = "UpdateBothRadioButton"
        Me.UpdateBothRadioButton.Size = New System.Drawing.Size(58, 21)
        Me.UpdateBothRadioButton.TabIndex = 2
        Me.UpdateBothRadioButton.TabStop = True
        Me.UpdateBothRadioButton.Text = "Both"
        Me.UpdateBothRadioButton.UseVisualStyleBackColor = True
        '
        'UpdateDesignsRadioButton
        '
        Me.UpdateDesignsRadioButton.AutoSize = True
        Me.UpdateDesignsRadioButton.Location = New System.Drawing.Point(21, 53)
        Me.UpdateDesignsRadioButton.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.UpdateDesignsRadioButton.Name = "UpdateDesignsRadioButton"
        Me.UpdateDesignsRadioButton.Size = New System.Drawing.Size(185, 21)
        Me.UpdateDesignsRadioButton.TabIndex = 1
        Me.UpdateDesignsRadioButton.Text = "Designs and Magnitudes"
        Me.UpdateDesignsRadioButton.UseVisualStyleBackColor = True
        '
        'UpdateGeometryRadioButton
        '
        Me.UpdateGeometryRadioButton.AutoSize = True
        Me.UpdateGeometryRadioButton.Location = New System.Drawing.Point(20, 25)
        Me.UpdateGeometryRadioButton.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.UpdateGeometryRadioButton.Name = "UpdateGeometryRadioButton"
        Me.UpdateGeometryRadioButton.Size = New System.Drawing.Size(181, 21)
        Me.UpdateGeometryRadioButton.TabIndex = 0
        Me.UpdateGeometryRadioButton.Text = "Locations and Releases"
        Me.UpdateGeometryRadioButton.UseVisualStyleBackColor = True
        '
        'WarningLabel
        '
        Me.WarningLabel.AutoSize = True
        Me.WarningLabel.ForeColor = System.Drawing.Color.Red
        Me.WarningLabel.Location = New System.Drawing.Point(19, 495)
        Me.WarningLabel.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.WarningLabel.Name = "WarningLabel"
        Me.WarningLabel.Size = New System.Drawing.Size(78, 17)
        Me.WarningLabel.TabIndex = 24
        Me.WarningLabel.Text = "WARNING:"
        Me.WarningLabel.Visible = False
        '
        'grpMapping
        '
        Me.grpMapping.Controls.Add(Me.btnWallSections)
        Me.grpMapping.Controls.Add(Me.btnFloorSections)
        Me.grpMapping.Controls.Add(Me.btnObjects)
        Me.grpMapping.Controls.Add(Me.btnFrameSections)
        Me.grpMapping.Location = New System.Drawing.Point(19, 245)
        Me.grpMapping.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.grpMapping.Name = "grpMapping"
        Me.grpMapping.Padding = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.grpMapping.Size = New System.Drawing.Size(380, 110)
        Me.grpMapping.TabIndex = 20
        Me.grpMapping.TabStop = False
        Me.grpMapping.Text = "Mapping Options"
        '
        'btnWallSections
        '
        Me.btnWallSections.Location = New System.Drawing.Point(192, 28)
        Me.btnWallSections.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.btnWallSections.Name = "btnWallSections"
        Me.btnWallSections.Size = New System.Drawing.Size(163, 27)
        Me.btnWallSections.TabIndex = 3
        Me.btnWallSections.Text = "Wall Sections ..."
        Me.btnWallSections.UseVisualStyleBackColor = True
        '
        'btnFloorSections
        '
        Me.btnFloorSections.Location = New System.Drawing.Point(20, 63)
        Me.btnFloorSections.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.btnFloorSections.Name = "btnFloorSections"
        Me.btnFloorSections.Size = New System.Drawing.Size(163, 27)
        Me.btnFloorSections.TabIndex = 2
        Me.btnFloorSections.Text = "Floor Sections ..."
        Me.btnFloorSections.UseVisualStyleBackColor = True
        '
        'btnObjects
        '
        Me.btnObjects.Location = New System.Drawing.Point(189, 63)
        Me.btnObjects.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.btnObjects.Name = "btnObjects"
        Me.btnObjects.Size = New System.Drawing.Size(163, 27)
        Me.btnObjects.TabIndex = 1
        Me.btnObjects.Text = "Objects ..."
        Me.btnObjects.UseVisualStyleBackColor = True
        '
        'btnFrameSections
        '
        Me.btnFrameSections.Location = New System.Drawing.Point(19, 28)
        Me.btnFrameSections.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.btnFrameSections.Name = "btnFrameSections"
        Me.btnFrameSections.Size = New System.Drawing.Size(163, 27)
        Me.btnFrameSections.TabIndex = 0
        Me.btnFrameSections.Text = "Frame Sections ..."
        Me.btnFrameSections.UseVisualStyleBackColor = True
        '
        'gbxObjects
        '
        Me.gbxObjects.Controls.Add(Me.chkLoadCombos)
        Me.gbxObjects.Controls.Add(Me.chkAreaLoads)
        Me.gbxObjects.Controls.Add(Me.chkSelection)
        Me.gbxObjects.Controls.Add(Me.chkLineLoads)
        Me.gbxObjects.Controls.Add(Me.ChkPointLoads)
        Me.gbxObjects.Controls.Add(Me.ChkOpenings)
        Me.gbxObjects.Controls.Add(Me.ChkFloorSlabs)
        Me.gbxObjects.Controls.Add(Me.ChkWalls)
        Me.gbxObjects.Controls.Add(Me.ChkFrames)
        Me.gbxObjects.Controls.Add(Me.chkGrids)
        Me.gbxObjects.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbxObjects.Location = New System.Drawing.Point(19, 16)
        Me.gbxObjects.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.gbxObjects.Name = "gbxObjects"
        Me.gbxObjects.Padding = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.gbxObjects.Size = New System.Drawing.Size(380, 217)
        Me.gbxObjects.TabIndex = 19
        Me.gbxObjects.TabStop = False
        Me.gbxObjects.Text = "Select Objects to Update"
        '
        'chkLoadCombos
        '
        Me.chkLoadCombos.Checked = True
        Me.chkLoadCombos.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkLoadCombos.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkLoadCombos.Location = New System.Drawing.Point(196, 121)
        Me.chkLoadCombos.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.chkLoadCombos.Name = "chkLoadCombos"
        Me.chkLoadCombos.Size = New System.Drawing.Size(176, 20)
        Me.chkLoadCombos.TabIndex = 19
        Me.chkLoadCombos.Text = "Load Combos"
        '
        'chkAreaLoads
        '
        Me.chkAreaLoads.Checked = True
        Me.chkAreaLoads.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkAreaLoads.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkAreaLoads.Location = New System.Drawing.Point(196, 90)
        Me.chkAreaLoads.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.chkAreaLoads.Name = "chkAreaLoads"
        Me.chkAreaLoads.Size = New System.Drawing.Size(176, 20)
        Me.chkAreaLoads.TabIndex = 18
        Me.chkAreaLoads.Text = "Area Loads"
        '
        'chkSelection
        '
        Me.chkSelection.BackColor = System.Drawing.SystemColors.Control
        Me.chkSelection.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkSelection.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkSelection.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkSelection.Location = New System.Drawing.Point(21, 180)
        Me.chkSelection.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.chkSelection.Name = "chkSelection"
        Me.chkSelection.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkSelection.Size = New System.Drawing.Size(300, 25)
        Me.chkSelection.TabIndex = 23
        Me.chkSelection.Text = "Revit Structure selected objects only"
        Me.chkSelection.UseVisualStyleBackColor = False
        '
        'chkLineLoads
        '
        Me.chkLineLoads.Checked = True
        Me.chkLineLoads.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkLineLoads.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkLineLoads.Location = New System.Drawing.Point(196, 59)
        Me.chkLineLoads.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.chkLineLoads.Name = "chkLineLoads"
        Me.chkLineLoads.Size = New System.Drawing.Size(176, 20)
        Me.chkLineLoads.TabIndex = 17
        Me.chkLineLoads.Text = "Line Loads"
        '
        'ChkPointLoads
        '
        Me.ChkPointLoads.Checked = True
        Me.ChkPointLoads.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ChkPointLoads.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ChkPointLoads.Location = New System.Drawing.Point(196, 28)
        Me.ChkPointLoads.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.ChkPointLoads.Name = "ChkPointLoads"
        Me.ChkPointLoads.Size = New System.Drawing.Size(176, 20)
        Me.ChkPointLoads.TabIndex = 16
        Me.ChkPointLoads.Text = "Point Loads"
        '
        'ChkOpenings
        '
        Me.ChkOpenings.Checked = True
        Me.ChkOpenings.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ChkOpenings.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ChkOpenings.Location = New System.Drawing.Point(21, 151)
        Me.ChkOpenings.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.ChkOpenings.Name = "ChkOpenings"
        Me.ChkOpenings.Size = New System.Drawing.Size(136, 20)
        Me.ChkOpenings.TabIndex = 15
        Me.ChkOpenings.Text = "Openings"
        '
        'ChkFloorSlabs
        '
        Me.ChkFloorSlabs.Checked = True
        Me.ChkFloorSlabs.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ChkFloorSlabs.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ChkFloorSlabs.Location = New System.Drawing.Point(21, 121)
        Me.ChkFloorSlabs.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.ChkFloorSlabs.Name = "ChkFloorSlabs"
        Me.ChkFloorSlabs.Size = New System.Drawing.Size(163, 20)
        Me.ChkFloorSlabs.TabIndex = 14
        Me.ChkFloorSlabs.Text = "Floor Slabs"
        '
        'ChkWalls
        '
        Me.ChkWalls.Checked = True
        Me.ChkWalls.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ChkWalls.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ChkWalls.Location = New System.Drawing.Point(21, 90)
        Me.ChkWalls.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.ChkWalls.Name = "ChkWalls"
        Me.ChkWalls.Size = New System.Drawing.Size(163, 20)
        Me.ChkWalls.TabIndex = 13
        Me.ChkWalls.Text = "Walls"
        '
        'ChkFrames
        '
        Me.ChkFrames.Checked = True
        Me.ChkFrames.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ChkFrames.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ChkFrames.Location = New System.Drawing.Point(21, 59)
        Me.ChkFrames.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.ChkFrames.Name = "ChkFrames"
        Me.ChkFrames.Size = New System.Drawing.Size(163, 20)
        Me.ChkFrames.TabIndex = 12
        Me.ChkFrames.Text = "Frames"
        '
        'chkGrids
        '
        Me.chkGrids.Checked = True
        Me.chkGrids.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkGrids.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkGrids.Location = New System.Drawing.Point(21, 28)
        Me.chkGrids.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.chkGrids.Name = "chkGrids"
        Me.chkGrids.Size = New System.Drawing.Size(163, 20)
        Me.chkGrids.TabIndex = 11
        Me.chkGrids.Text = "Grids"
        '
        'cmdCancel
        '
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCancel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCancel.Location = New System.Drawing.Point(644, 490)
        Me.cmdCancel.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCancel.Size = New System.Drawing.Size(88, 25)
        Me.cmdCancel.TabIndex = 18
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = False
        '
        'cmdOK
        '
        Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOK.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOK.Location = New System.Drawing.Point(527, 490)
        Me.cmdOK.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOK.Size = New System.Drawing.Size(88, 25)
        Me.cmdOK.TabIndex = 17
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = False
        '
        'grpWall
        '
        Me.grpWall.Controls.Add(Me.chkWall)
        Me.grpWall.Controls.Add(Me.lblWall2)
        Me.grpWall.Controls.Add(Me.lblWall1)
        Me.grpWall.Location = New System.Drawing.Point(420, 370)
        Me.grpWall.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.grpWall.Name = "grpWall"
        Me.grpWall.Padding = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.grpWall.Size = New System.Drawing.Size(752, 105)
        Me.grpWall.TabIndex = 3
        Me.grpWall.TabStop = False
        Me.grpWall.Text = "Wall"
        '
        'chkWall
        '
        Me.chkWall.AutoSize = True
        Me.chkWall.Location = New System.Drawing.Point(27, 59)
        Me.chkWall.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.chkWall.Name = "chkWall"
        Me.chkWall.Size = New System.Drawing.Size(569, 21)
        Me.chkWall.TabIndex = 3
        Me.chkWall.Text = "Delete Walls in project and create new instances which were meshed in ETABS model"
        Me.chkWall.UseVisualStyleBackColor = True
        '
        'lblWall2
        '
        Me.lblWall2.AutoSize = True
        Me.lblWall2.Location = New System.Drawing.Point(384, 28)
        Me.lblWall2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblWall2.Name = "lblWall2"
        Me.lblWall2.Size = New System.Drawing.Size(295, 17)
        Me.lblWall2.TabIndex = 1
        Me.lblWall2.Text = "Walls Present in Revit Structure project = xxxx"
        '
        'lblWall1
        '
        Me.lblWall1.AutoSize = True
        Me.lblWall1.Location = New System.Drawing.Point(17, 28)
        Me.lblWall1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblWall1.Name = "lblWall1"
        Me.lblWall1.Size = New System.Drawing.Size(306, 17)
        Me.lblWall1.TabIndex = 0
        Me.lblWall1.Text = "Walls present in ETABS/SAP2000 model = XXX"
        '
        'grpFloor
        '
        Me.grpFloor.Controls.Add(Me.chkFloor)
        Me.grpFloor.Controls.Add(Me.lblFloor2)
        Me.grpFloor.Controls.Add(Me.lblFloor1)
        Me.grpFloor.Location = New System.Drawing.Point(420, 252)
        Me.grpFloor.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.grpFloor.Name = "grpFloor"
        Me.grpFloor.Padding = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.grpFloor.Size = New System.Drawing.Size(752, 105)
        Me.grpFloor.TabIndex = 2
        Me.grpFloor.TabStop = False
        Me.grpFloor.Text = "Floor"
        '
        'chkFloor
        '
        Me.chkFloor.AutoSize = True
        Me.chkFloor.Location = New System.Drawing.Point(27, 59)
        Me.chkFloor.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.chkFloor.Name = "chkFloor"
        Me.chkFloor.Size = New System.Drawing.Size(570, 21)
        Me.chkFloor.TabIndex = 3
        Me.chkFloor.Text = "Delete floors in project and create new instances which were meshed in ETABS mode" &
    "l"
        Me.chkFloor.UseVisualStyleBackColor = True
        '
        'lblFloor2
        '
        Me.lblFloor2.AutoSize = True
        Me.lblFloor2.Location = New System.Drawing.Point(384, 28)
        Me.lblFloor2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblFloor2.Name = "lblFloor2"
        Me.lblFloor2.Size = New System.Drawing.Size(300, 17)
        Me.lblFloor2.TabIndex = 1
        Me.lblFloor2.Text = "Floors Present in Revit Structure project = xxxx"
        '
        'lblFloor1
        '
        Me.lblFloor1.AutoSize = True
        Me.lblFloor1.Location = New System.Drawing.Point(17, 28)
        Me.lblFloor1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblFloor1.Name = "lblFloor1"
        Me.lblFloor1.Size = New System.Drawing.Size(311, 17)
        Me.lblFloor1.TabIndex = 0
        Me.lblFloor1.Text = "Floors present in ETABS/SAP2000 model = XXX"
        '
        'GrpStructuralFraming
        '
        Me.GrpStructuralFraming.Controls.Add(Me.chkBeamBrace)
        Me.GrpStructuralFraming.Controls.Add(Me.lblBeamBrace2)
        Me.GrpStructuralFraming.Controls.Add(Me.lblBeamBrace1)
        Me.GrpStructuralFraming.Location = New System.Drawing.Point(420, 134)
        Me.GrpStructuralFraming.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.GrpStructuralFraming.Name = "GrpStructuralFraming"
        Me.GrpStructuralFraming.Padding = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.GrpStructuralFraming.Size = New System.Drawing.Size(752, 105)
        Me.GrpStructuralFraming.TabIndex = 1
        Me.GrpStructuralFraming.TabStop = False
        Me.GrpStructuralFraming.Text = "Structural Framing"
        '
        'chkBeamBrace
        '
        Me.chkBeamBrace.AutoSize = True
        Me.chkBeamBrace.Location = New System.Drawing.Point(27, 59)
        Me.chkBeamBrace.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.chkBeamBrace.Name = "chkBeamBrace"
        Me.chkBeamBrace.Size = New System.Drawing.Size(624, 21)
        Me.chkBeamBrace.TabIndex = 3
        Me.chkBeamBrace.Text = "Delete beams/braces in project and create new instances which were meshed in ETABS" &
    " model"
        Me.chkBeamBrace.UseVisualStyleBackColor = True
        '
        'lblBeamBrace2
        '
        Me.lblBeamBrace2.AutoSize = True
        Me.lblBeamBrace2.Location = New System.Drawing.Point(384, 28)
        Me.lblBeamBrace2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblBeamBrace2.Name = "lblBeamBrace2"
        Me.lblBeamBrace2.Size = New System.Drawing.Size(352, 17)
        Me.lblBeamBrace2.TabIndex = 1
        Me.lblBeamBrace2.Text = "Beams/Braces Present in Revit Structure project = xxxx"
        '
        'lblBeamBrace1
        '
        Me.lblBeamBrace1.AutoSize = True
        Me.lblBeamBrace1.Location = New System.Drawing.Point(17, 28)
        Me.lblBeamBrace1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblBeamBrace1.Name = "lblBeamBrace1"
        Me.lblBeamBrace1.Size = New System.Drawing.Size(363, 17)
        Me.lblBeamBrace1.TabIndex = 0
        Me.lblBeamBrace1.Text = "Beams/Braces present in ETABS/SAP2000 model = XXX"
        '
        'grpColumn
        '
        Me.grpColumn.Controls.Add(Me.chkColumn)
        Me.grpColumn.Controls.Add(Me.lblColumn2)
        Me.grpColumn.Controls.Add(Me.lblColumn1)
        Me.grpColumn.Location = New System.Drawing.Point(420, 16)
        Me.grpColumn.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.grpColumn.Name = "grpColumn"
        Me.grpColumn.Padding = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.grpColumn.Size = New System.Drawing.Size(752, 105)
        Me.grpColumn.TabIndex = 0
        Me.grpColumn.TabStop = False
        Me.grpColumn.Text = "Column"
        '
        'chkColumn
        '
        Me.chkColumn.AutoSize = True
        Me.chkColumn.Location = New System.Drawing.Point(27, 59)
        Me.chkColumn.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.chkColumn.Name = "chkColumn"
        Me.chkColumn.Size = New System.Drawing.Size(587, 21)
        Me.chkColumn.TabIndex = 3
        Me.chkColumn.Text = "Delete columns in project and create new instances which were meshed in ETABS mode" &
    "l"
        Me.chkColumn.UseVisualStyleBackColor = True
        '
        'lblColumn2
        '
        Me.lblColumn2.AutoSize = True
        Me.lblColumn2.Location = New System.Drawing.Point(384, 28)
        Me.lblColumn2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblColumn2.Name = "lblColumn2"
        Me.lblColumn2.Size = New System.Drawing.Size(308, 17)
        Me.lblColumn2.TabIndex = 1
        Me.lblColumn2.Text = "Column Present in Revit Structure project = xxxx"
        '
        'lblColumn1
        '
        Me.lblColumn1.AutoSize = True
        Me.lblColumn1.Location = New System.Drawing.Point(19, 28)
        Me.lblColumn1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblColumn1.Name = "lblColumn1"
        Me.lblColumn1.Size = New System.Drawing.Size(326, 17)
        Me.lblColumn1.TabIndex = 0
        Me.lblColumn1.Text = "Columns present in ETABS/SAP2000 model = XXX"
        '
        'MenuStrip1
        '
        Me.MenuStrip1.BackColor = System.Drawing.SystemColors.Menu
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AboutToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Padding = New System.Windows.Forms.Padding(8, 2, 0, 2)
        Me.MenuStrip1.Size = New System.Drawing.Size(1220, 28)
        Me.MenuStrip1.TabIndex = 1
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'AboutToolStripMenuItem
        '
        Me.AboutToolStripMenuItem.Name = "AboutToolStripMenuItem"
        Me.AboutToolStripMenuItem.Size = New System.Drawing.Size(62, 24)
        Me.AboutToolStripMenuItem.Text = "About"
        '
        'frmUpdate
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1220, 582)
        Me.Controls.Add(Me.grpMain)
        Me.Controls.Add(Me.MenuStrip1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmUpdate"
        Me.Text = "Overview Form"
        Me.grpMain.ResumeLayout(False)
        Me.grpMain.PerformLayout()
        Me.InfotoUpdateGroupBox.ResumeLayout(False)
        Me.InfotoUpdateGroupBox.PerformLayout()
        Me.grpMapping.ResumeLayout(False)
        Me.gbxObjects.ResumeLayout(False)
        Me.grpWall.ResumeLayout(False)
        Me.grpWall.PerformLayout()
        Me.grpFloor.ResumeLayout(False)
        Me.grpFloor.PerformLayout()
        Me.GrpStructuralFraming.ResumeLayout(False)
        Me.GrpStructuralFraming.PerformLayout()
        Me.grpColumn.ResumeLayout(False)
        Me.grpColumn.PerformLayout()
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
#End Region
    Friend WithEvents grpMain As System.Windows.Forms.GroupBox
    Friend WithEvents grpColumn As System.Windows.Forms.GroupBox
    Friend WithEvents lblColumn2 As System.Windows.Forms.Label
    Friend WithEvents lblColumn1 As System.Windows.Forms.Label
    Friend WithEvents GrpStructuralFraming As System.Windows.Forms.GroupBox
    Friend WithEvents chkBeamBrace As System.Windows.Forms.CheckBox
    Friend WithEvents lblBeamBrace2 As System.Windows.Forms.Label
    Friend WithEvents lblBeamBrace1 As System.Windows.Forms.Label
    Friend WithEvents chkColumn As System.Windows.Forms.CheckBox
    Friend WithEvents grpWall As System.Windows.Forms.GroupBox
    Friend WithEvents chkWall As System.Windows.Forms.CheckBox
    Friend WithEvents lblWall2 As System.Windows.Forms.Label
    Friend WithEvents lblWall1 As System.Windows.Forms.Label
    Friend WithEvents grpFloor As System.Windows.Forms.GroupBox
    Friend WithEvents chkFloor As System.Windows.Forms.CheckBox
    Friend WithEvents lblFloor2 As System.Windows.Forms.Label
    Friend WithEvents lblFloor1 As System.Windows.Forms.Label
    Public WithEvents cmdCancel As System.Windows.Forms.Button
    Public WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents gbxObjects As System.Windows.Forms.GroupBox
    Friend WithEvents chkLoadCombos As System.Windows.Forms.CheckBox
    Friend WithEvents chkAreaLoads As System.Windows.Forms.CheckBox
    Friend WithEvents chkLineLoads As System.Windows.Forms.CheckBox
    Friend WithEvents ChkPointLoads As System.Windows.Forms.CheckBox
    Friend WithEvents ChkOpenings As System.Windows.Forms.CheckBox
    Friend WithEvents ChkFloorSlabs As System.Windows.Forms.CheckBox
    Friend WithEvents ChkWalls As System.Windows.Forms.CheckBox
    Friend WithEvents ChkFrames As System.Windows.Forms.CheckBox
    Friend WithEvents chkGrids As System.Windows.Forms.CheckBox
    Friend WithEvents grpMapping As System.Windows.Forms.GroupBox
    Friend WithEvents btnObjects As System.Windows.Forms.Button
    Friend WithEvents btnFrameSections As System.Windows.Forms.Button
    Friend WithEvents btnWallSections As Button
    Friend WithEvents btnFloorSections As Button
    Public WithEvents chkSelection As CheckBox
    Friend WithEvents MenuStrip1 As MenuStrip
    Friend WithEvents AboutToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents WarningLabel As Label
    Friend WithEvents InfotoUpdateGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents UpdateBothRadioButton As RadioButton
    Friend WithEvents UpdateDesignsRadioButton As RadioButton
    Friend WithEvents UpdateGeometryRadioButton As RadioButton
End Class
