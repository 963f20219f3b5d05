<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmOptions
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
        Me.grpObjects = New System.Windows.Forms.GroupBox()
        Me.chkFrames = New System.Windows.Forms.CheckBox()
        Me.chkWalls = New System.Windows.Forms.CheckBox()
        Me.chkFloors = New System.Windows.Forms.CheckBox()
        Me.chkFootings = New System.Windows.Forms.CheckBox()
        Me.chkGrids = New System.Windows.Forms.CheckBox()
        Me.chkPointLoads = New System.Windows.Forms.CheckBox()
        Me.chkLineLoads = New System.Windows.Forms.CheckBox()
        Me.chkAreaLoads = New System.Windows.Forms.CheckBox()
        Me.chkLoadCombos = New System.Windows.Forms.CheckBox()
        Me.chkSelection = New System.Windows.Forms.CheckBox()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdAbout = New System.Windows.Forms.Button()
        Me.grpObjects.SuspendLayout()
        Me.SuspendLayout()
        '
        'grpObjects
        '
        Me.grpObjects.Controls.Add(Me.chkFrames)
        Me.grpObjects.Controls.Add(Me.chkWalls)
        Me.grpObjects.Controls.Add(Me.chkFloors)
        Me.grpObjects.Controls.Add(Me.chkFootings)
        Me.grpObjects.Controls.Add(Me.chkGrids)
        Me.grpObjects.Controls.Add(Me.chkPointLoads)
        Me.grpObjects.Controls.Add(Me.chkLineLoads)
        Me.grpObjects.Controls.Add(Me.chkAreaLoads)
        Me.grpObjects.Controls.Add(Me.chkLoadCombos)
        Me.grpObjects.Location = New System.Drawing.Point(12, 12)
        Me.grpObjects.Name = "grpObjects"
        Me.grpObjects.Size = New System.Drawing.Size(390, 148)
        Me.grpObjects.TabIndex = 0
        Me.grpObjects.TabStop = False
        Me.grpObjects.Text = "Objects to export (levels always)"
        '
        'chkFrames
        '
        Me.chkFrames.AutoSize = True
        Me.chkFrames.Checked = True
        Me.chkFrames.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkFrames.Location = New System.Drawing.Point(16, 24)
        Me.chkFrames.Name = "chkFrames"
        Me.chkFrames.Size = New System.Drawing.Size(170, 17)
        Me.chkFrames.TabIndex = 0
        Me.chkFrames.Text = "Columns, beams and braces"
        Me.chkFrames.UseVisualStyleBackColor = True
        '
        'chkWalls
        '
        Me.chkWalls.AutoSize = True
        Me.chkWalls.Checked = True
        Me.chkWalls.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkWalls.Location = New System.Drawing.Point(16, 48)
        Me.chkWalls.Name = "chkWalls"
        Me.chkWalls.Size = New System.Drawing.Size(170, 17)
        Me.chkWalls.TabIndex = 1
        Me.chkWalls.Text = "Walls"
        Me.chkWalls.UseVisualStyleBackColor = True
        '
        'chkFloors
        '
        Me.chkFloors.AutoSize = True
        Me.chkFloors.Checked = True
        Me.chkFloors.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkFloors.Location = New System.Drawing.Point(16, 72)
        Me.chkFloors.Name = "chkFloors"
        Me.chkFloors.Size = New System.Drawing.Size(170, 17)
        Me.chkFloors.TabIndex = 2
        Me.chkFloors.Text = "Floors"
        Me.chkFloors.UseVisualStyleBackColor = True
        '
        'chkFootings
        '
        Me.chkFootings.AutoSize = True
        Me.chkFootings.Checked = True
        Me.chkFootings.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkFootings.Location = New System.Drawing.Point(16, 96)
        Me.chkFootings.Name = "chkFootings"
        Me.chkFootings.Size = New System.Drawing.Size(170, 17)
        Me.chkFootings.TabIndex = 3
        Me.chkFootings.Text = "Footings"
        Me.chkFootings.UseVisualStyleBackColor = True
        '
        'chkGrids
        '
        Me.chkGrids.AutoSize = True
        Me.chkGrids.Checked = True
        Me.chkGrids.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkGrids.Location = New System.Drawing.Point(16, 120)
        Me.chkGrids.Name = "chkGrids"
        Me.chkGrids.Size = New System.Drawing.Size(170, 17)
        Me.chkGrids.TabIndex = 4
        Me.chkGrids.Text = "Grids"
        Me.chkGrids.UseVisualStyleBackColor = True
        '
        'chkPointLoads
        '
        Me.chkPointLoads.AutoSize = True
        Me.chkPointLoads.Checked = True
        Me.chkPointLoads.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkPointLoads.Location = New System.Drawing.Point(206, 24)
        Me.chkPointLoads.Name = "chkPointLoads"
        Me.chkPointLoads.Size = New System.Drawing.Size(170, 17)
        Me.chkPointLoads.TabIndex = 5
        Me.chkPointLoads.Text = "Point loads"
        Me.chkPointLoads.UseVisualStyleBackColor = True
        '
        'chkLineLoads
        '
        Me.chkLineLoads.AutoSize = True
        Me.chkLineLoads.Checked = True
        Me.chkLineLoads.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkLineLoads.Location = New System.Drawing.Point(206, 48)
        Me.chkLineLoads.Name = "chkLineLoads"
        Me.chkLineLoads.Size = New System.Drawing.Size(170, 17)
        Me.chkLineLoads.TabIndex = 6
        Me.chkLineLoads.Text = "Line loads"
        Me.chkLineLoads.UseVisualStyleBackColor = True
        '
        'chkAreaLoads
        '
        Me.chkAreaLoads.AutoSize = True
        Me.chkAreaLoads.Checked = True
        Me.chkAreaLoads.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkAreaLoads.Location = New System.Drawing.Point(206, 72)
        Me.chkAreaLoads.Name = "chkAreaLoads"
        Me.chkAreaLoads.Size = New System.Drawing.Size(170, 17)
        Me.chkAreaLoads.TabIndex = 7
        Me.chkAreaLoads.Text = "Area loads"
        Me.chkAreaLoads.UseVisualStyleBackColor = True
        '
        'chkLoadCombos
        '
        Me.chkLoadCombos.AutoSize = True
        Me.chkLoadCombos.Checked = True
        Me.chkLoadCombos.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkLoadCombos.Location = New System.Drawing.Point(206, 96)
        Me.chkLoadCombos.Name = "chkLoadCombos"
        Me.chkLoadCombos.Size = New System.Drawing.Size(170, 17)
        Me.chkLoadCombos.TabIndex = 8
        Me.chkLoadCombos.Text = "Load combinations"
        Me.chkLoadCombos.UseVisualStyleBackColor = True
        '
        'chkSelection
        '
        Me.chkSelection.AutoSize = True
        Me.chkSelection.Location = New System.Drawing.Point(28, 170)
        Me.chkSelection.Name = "chkSelection"
        Me.chkSelection.Size = New System.Drawing.Size(200, 17)
        Me.chkSelection.TabIndex = 1
        Me.chkSelection.Text = "Export selected objects only"
        Me.chkSelection.UseVisualStyleBackColor = True
        '
        'cmdAbout
        '
        Me.cmdAbout.Location = New System.Drawing.Point(12, 200)
        Me.cmdAbout.Name = "cmdAbout"
        Me.cmdAbout.Size = New System.Drawing.Size(88, 27)
        Me.cmdAbout.TabIndex = 4
        Me.cmdAbout.Text = "About..."
        Me.cmdAbout.UseVisualStyleBackColor = True
        '
        'cmdOK
        '
        Me.cmdOK.Location = New System.Drawing.Point(216, 200)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(88, 27)
        Me.cmdOK.TabIndex = 2
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.Location = New System.Drawing.Point(314, 200)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(88, 27)
        Me.cmdCancel.TabIndex = 3
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'frmOptions
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(414, 239)
        Me.Controls.Add(Me.cmdAbout)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.chkSelection)
        Me.Controls.Add(Me.grpObjects)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmOptions"
        Me.Text = "Export to Create New ETABS SAFE or SAP2000 Model"
        Me.TopMost = True
        Me.grpObjects.ResumeLayout(False)
        Me.grpObjects.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents grpObjects As System.Windows.Forms.GroupBox
    Friend WithEvents chkFrames As System.Windows.Forms.CheckBox
    Friend WithEvents chkWalls As System.Windows.Forms.CheckBox
    Friend WithEvents chkFloors As System.Windows.Forms.CheckBox
    Friend WithEvents chkFootings As System.Windows.Forms.CheckBox
    Friend WithEvents chkGrids As System.Windows.Forms.CheckBox
    Friend WithEvents chkPointLoads As System.Windows.Forms.CheckBox
    Friend WithEvents chkLineLoads As System.Windows.Forms.CheckBox
    Friend WithEvents chkAreaLoads As System.Windows.Forms.CheckBox
    Friend WithEvents chkLoadCombos As System.Windows.Forms.CheckBox
    Friend WithEvents chkSelection As System.Windows.Forms.CheckBox
    Public WithEvents cmdOK As System.Windows.Forms.Button
    Public WithEvents cmdCancel As System.Windows.Forms.Button
    Public WithEvents cmdAbout As System.Windows.Forms.Button
End Class
