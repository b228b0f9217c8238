''' <summary>
''' The modeless status window of the import to a new project (modImportNew.StatusForm): one line,
''' lbl, that each step rewrites.
''' </summary>
Public Class ETABsExportNewModelForm
    Inherits System.Windows.Forms.Form

    Friend WithEvents lbl As System.Windows.Forms.Label

    Public Sub New()
        MyBase.New()
        Me.lbl = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        Me.lbl.Location = New System.Drawing.Point(12, 20)
        Me.lbl.Size = New System.Drawing.Size(400, 20)
        Me.ClientSize = New System.Drawing.Size(424, 60)
        Me.Controls.Add(Me.lbl)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.ControlBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Import to Create New Revit Structure Project"
        Me.ResumeLayout(False)
    End Sub
End Class
