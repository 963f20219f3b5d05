<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmUpdate
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.grpImport = New System.Windows.Forms.GroupBox()
        Me.chkGeometry = New System.Windows.Forms.CheckBox()
        Me.chkDesigns = New System.Windows.Forms.CheckBox()
        Me.grpMeshed = New System.Windows.Forms.GroupBox()
        Me.chkColumn = New System.Windows.Forms.CheckBox()
        Me.chkBeamBrace = New System.Windows.Forms.CheckBox()
        Me.chkFloor = New System.Windows.Forms.CheckBox()
        Me.chkWall = New System.Windows.Forms.CheckBox()
        Me.grpMapping = New System.Windows.Forms.GroupBox()
        Me.cmdObjectMapping = New System.Windows.Forms.Button()
        Me.cmdFrameMapping = New System.Windows.Forms.Button()
        Me.cmdFloorMapping = New System.Windows.Forms.Button()
        Me.cmdWallMapping = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.grpImport.SuspendLayout()
        Me.grpMeshed.SuspendLayout()
        Me.grpMapping.SuspendLayout()
        Me.SuspendLayout()
        '
        'grpImport
        '
        Me.grpImport.Controls.Add(Me.chkGeometry)
        Me.grpImport.Controls.Add(Me.chkDesigns)
        Me.grpImport.Location = New System.Drawing.Point(12, 12)
        Me.grpImport.Name = "grpImport"
        Me.grpImport.Size = New System.Drawing.Size(360, 72)
        Me.grpImport.TabIndex = 0
        Me.grpImport.TabStop = False
        Me.grpImport.Text = "Import"
        '
        'chkGeometry
        '
        Me.chkGeometry.Checked = True
        Me.chkGeometry.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkGeometry.Location = New System.Drawing.Point(12, 20)
        Me.chkGeometry.Name = "chkGeometry"
        Me.chkGeometry.Size = New System.Drawing.Size(336, 20)
        Me.chkGeometry.TabIndex = 0
        Me.chkGeometry.Text = "Geometry (move, add and delete objects)"
        '
        'chkDesigns
        '
        Me.chkDesigns.Checked = True
        Me.chkDesigns.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkDesigns.Location = New System.Drawing.Point(12, 44)
        Me.chkDesigns.Name = "chkDesigns"
        Me.chkDesigns.Size = New System.Drawing.Size(336, 20)
        Me.chkDesigns.TabIndex = 1
        Me.chkDesigns.Text = "Designs (sections, materials and loads)"
        '
        'grpMeshed
        '
        Me.grpMeshed.Controls.Add(Me.chkColumn)
        Me.grpMeshed.Controls.Add(Me.chkBeamBrace)
        Me.grpMeshed.Controls.Add(Me.chkFloor)
        Me.grpMeshed.Controls.Add(Me.chkWall)
        Me.grpMeshed.Location = New System.Drawing.Point(12, 90)
        Me.grpMeshed.Name = "grpMeshed"
        Me.grpMeshed.Size = New System.Drawing.Size(360, 120)
        Me.grpMeshed.TabIndex = 1
        Me.grpMeshed.TabStop = False
        Me.grpMeshed.Text = "Replace meshed Revit members with their analysis pieces"
        '
        'chkColumn
        '
        Me.chkColumn.Location = New System.Drawing.Point(12, 20)
        Me.chkColumn.Name = "chkColumn"
        Me.chkColumn.Size = New System.Drawing.Size(336, 20)
        Me.chkColumn.TabIndex = 0
        Me.chkColumn.Text = "Columns"
        '
        'chkBeamBrace
        '
        Me.chkBeamBrace.Location = New System.Drawing.Point(12, 44)
        Me.chkBeamBrace.Name = "chkBeamBrace"
        Me.chkBeamBrace.Size = New System.Drawing.Size(336, 20)
        Me.chkBeamBrace.TabIndex = 1
        Me.chkBeamBrace.Text = "Beams and braces"
        '
        'chkFloor
        '
        Me.chkFloor.Location = New System.Drawing.Point(12, 68)
        Me.chkFloor.Name = "chkFloor"
        Me.chkFloor.Size = New System.Drawing.Size(336, 20)
        Me.chkFloor.TabIndex = 2
        Me.chkFloor.Text = "Floors"
        '
        'chkWall
        '
        Me.chkWall.Location = New System.Drawing.Point(12, 92)
        Me.chkWall.Name = "chkWall"
        Me.chkWall.Size = New System.Drawing.Size(336, 20)
        Me.chkWall.TabIndex = 3
        Me.chkWall.Text = "Walls"
        '
        'grpMapping
        '
        Me.grpMapping.Controls.Add(Me.cmdObjectMapping)
        Me.grpMapping.Controls.Add(Me.cmdFrameMapping)
        Me.grpMapping.Controls.Add(Me.cmdFloorMapping)
        Me.grpMapping.Controls.Add(Me.cmdWallMapping)
        Me.grpMapping.Location = New System.Drawing.Point(12, 216)
        Me.grpMapping.Name = "grpMapping"
        Me.grpMapping.Size = New System.Drawing.Size(360, 84)
        Me.grpMapping.TabIndex = 2
        Me.grpMapping.TabStop = False
        Me.grpMapping.Text = "Mapping"
        '
        'cmdObjectMapping
        '
        Me.cmdObjectMapping.Location = New System.Drawing.Point(12, 20)
        Me.cmdObjectMapping.Name = "cmdObjectMapping"
        Me.cmdObjectMapping.Size = New System.Drawing.Size(162, 24)
        Me.cmdObjectMapping.TabIndex = 0
        Me.cmdObjectMapping.Text = "Meshed Objects..."
        '
        'cmdFrameMapping
        '
        Me.cmdFrameMapping.Location = New System.Drawing.Point(186, 20)
        Me.cmdFrameMapping.Name = "cmdFrameMapping"
        Me.cmdFrameMapping.Size = New System.Drawing.Size(162, 24)
        Me.cmdFrameMapping.TabIndex = 1
        Me.cmdFrameMapping.Text = "Frame Sections..."
        '
        'cmdFloorMapping
        '
        Me.cmdFloorMapping.Location = New System.Drawing.Point(12, 50)
        Me.cmdFloorMapping.Name = "cmdFloorMapping"
        Me.cmdFloorMapping.Size = New System.Drawing.Size(162, 24)
        Me.cmdFloorMapping.TabIndex = 2
        Me.cmdFloorMapping.Text = "Floor Sections..."
        '
        'cmdWallMapping
        '
        Me.cmdWallMapping.Location = New System.Drawing.Point(186, 50)
        Me.cmdWallMapping.Name = "cmdWallMapping"
        Me.cmdWallMapping.Size = New System.Drawing.Size(162, 24)
        Me.cmdWallMapping.TabIndex = 3
        Me.cmdWallMapping.Text = "Wall Sections..."
        '
        'cmdOK
        '
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOK.Location = New System.Drawing.Point(198, 310)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(84, 24)
        Me.cmdOK.TabIndex = 3
        Me.cmdOK.Text = "OK"
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(288, 310)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(84, 24)
        Me.cmdCancel.TabIndex = 4
        Me.cmdCancel.Text = "Cancel"
        '
        'frmUpdate
        '
        Me.AcceptButton = Me.cmdOK
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(384, 346)
        Me.Controls.Add(Me.grpImport)
        Me.Controls.Add(Me.grpMeshed)
        Me.Controls.Add(Me.grpMapping)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmUpdate"
        Me.ShowInTaskbar = False
        Me.Text = "Update Existing Revit Structure Project"
        Me.grpImport.ResumeLayout(False)
        Me.grpMeshed.ResumeLayout(False)
        Me.grpMapping.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents grpImport As System.Windows.Forms.GroupBox
    Friend WithEvents chkGeometry As System.Windows.Forms.CheckBox
    Friend WithEvents chkDesigns As System.Windows.Forms.CheckBox
    Friend WithEvents grpMeshed As System.Windows.Forms.GroupBox
    Friend WithEvents chkColumn As System.Windows.Forms.CheckBox
    Friend WithEvents chkBeamBrace As System.Windows.Forms.CheckBox
    Friend WithEvents chkFloor As System.Windows.Forms.CheckBox
    Friend WithEvents chkWall As System.Windows.Forms.CheckBox
    Friend WithEvents grpMapping As System.Windows.Forms.GroupBox
    Friend WithEvents cmdObjectMapping As System.Windows.Forms.Button
    Friend WithEvents cmdFrameMapping As System.Windows.Forms.Button
    Friend WithEvents cmdFloorMapping As System.Windows.Forms.Button
    Friend WithEvents cmdWallMapping As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
End Class
