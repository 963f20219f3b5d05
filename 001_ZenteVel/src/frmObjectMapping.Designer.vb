<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmObjectMapping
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmObjectMapping))
        Me.grpMain = New System.Windows.Forms.GroupBox()
        Me.txt = New System.Windows.Forms.TextBox()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.grpETABS = New System.Windows.Forms.GroupBox()
        Me.lstETABS = New System.Windows.Forms.CheckedListBox()
        Me.grpRevit = New System.Windows.Forms.GroupBox()
        Me.lstRevit = New System.Windows.Forms.ListBox()
        Me.grpSelect = New System.Windows.Forms.GroupBox()
        Me.optWall = New System.Windows.Forms.RadioButton()
        Me.optFloor = New System.Windows.Forms.RadioButton()
        Me.optBrace = New System.Windows.Forms.RadioButton()
        Me.optBeam = New System.Windows.Forms.RadioButton()
        Me.optColumn = New System.Windows.Forms.RadioButton()
        Me.grpMain.SuspendLayout()
        Me.grpETABS.SuspendLayout()
        Me.grpRevit.SuspendLayout()
        Me.grpSelect.SuspendLayout()
        Me.SuspendLayout()
        '
        'grpMain
        '
        Me.grpMain.Controls.Add(Me.txt)
        Me.grpMain.Controls.Add(Me.cmdCancel)
        Me.grpMain.Controls.Add(Me.cmdOK)
        Me.grpMain.Controls.Add(Me.grpETABS)
        Me.grpMain.Controls.Add(Me.grpRevit)
        Me.grpMain.Controls.Add(Me.grpSelect)
        Me.grpMain.Location = New System.Drawing.Point(13, 7)
        Me.grpMain.Margin = New System.Windows.Forms.Padding(4)
        Me.grpMain.Name = "grpMain"
        Me.grpMain.Padding = New System.Windows.Forms.Padding(4)
        Me.grpMain.Size = New System.Drawing.Size(571, 623)
        Me.grpMain.TabIndex = 0
        Me.grpMain.TabStop = False
        '
        'txt
        '
        Me.txt.BackColor = System.Drawing.SystemColors.Control
        Me.txt.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txt.Location = New System.Drawing.Point(19, 507)
        Me.txt.Margin = New System.Windows.Forms.Padding(4)
        Me.txt.Multiline = True
        Me.txt.Name = "txt"
        Me.txt.ReadOnly = True
        Me.txt.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txt.Size = New System.Drawing.Size(533, 58)
        Me.txt.TabIndex = 23
        Me.txt.Text = "Description: RevitColumn IDXXXXX was meshed in to X line objects in ETABS. " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "These line objects have " &
    "X different sections." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "'XXXXX' section will be used to updat" &
    "e ColumnIDXXXXX."
        '
        'cmdCancel
        '
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCancel.Location = New System.Drawing.Point(300, 571)
        Me.cmdCancel.Margin = New System.Windows.Forms.Padding(4)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCancel.Size = New System.Drawing.Size(88, 27)
        Me.cmdCancel.TabIndex = 22
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = False
        '
        'cmdOK
        '
        Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOK.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOK.Location = New System.Drawing.Point(183, 571)
        Me.cmdOK.Margin = New System.Windows.Forms.Padding(4)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOK.Size = New System.Drawing.Size(88, 27)
        Me.cmdOK.TabIndex = 21
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = False
        '
        'grpETABS
        '
        Me.grpETABS.Controls.Add(Me.lstETABS)
        Me.grpETABS.Location = New System.Drawing.Point(19, 292)
        Me.grpETABS.Margin = New System.Windows.Forms.Padding(4)
        Me.grpETABS.Name = "grpETABS"
        Me.grpETABS.Padding = New System.Windows.Forms.Padding(4)
        Me.grpETABS.Size = New System.Drawing.Size(533, 187)
        Me.grpETABS.TabIndex = 7
        Me.grpETABS.TabStop = False
        Me.grpETABS.Text = "ETABS Sections List (Meshed objects)"
        '
        'lstETABS
        '
        Me.lstETABS.CheckOnClick = True
        Me.lstETABS.FormattingEnabled = True
        Me.lstETABS.Location = New System.Drawing.Point(25, 28)
        Me.lstETABS.Margin = New System.Windows.Forms.Padding(4)
        Me.lstETABS.Name = "lstETABS"
        Me.lstETABS.Size = New System.Drawing.Size(479, 123)
        Me.lstETABS.TabIndex = 1
        '
        'grpRevit
        '
        Me.grpRevit.Controls.Add(Me.lstRevit)
        Me.grpRevit.Location = New System.Drawing.Point(19, 98)
        Me.grpRevit.Margin = New System.Windows.Forms.Padding(4)
        Me.grpRevit.Name = "grpRevit"
        Me.grpRevit.Padding = New System.Windows.Forms.Padding(4)
        Me.grpRevit.Size = New System.Drawing.Size(533, 186)
        Me.grpRevit.TabIndex = 6
        Me.grpRevit.TabStop = False
        Me.grpRevit.Text = "Revit Structure Object List"
        '
        'lstRevit
        '
        Me.lstRevit.FormattingEnabled = True
        Me.lstRevit.ItemHeight = 16
        Me.lstRevit.Location = New System.Drawing.Point(27, 28)
        Me.lstRevit.Margin = New System.Windows.Forms.Padding(4)
        Me.lstRevit.Name = "lstRevit"
        Me.lstRevit.Size = New System.Drawing.Size(479, 132)
        Me.lstRevit.TabIndex = 0
        '
        'grpSelect
        '
        Me.grpSelect.Controls.Add(Me.optWall)
        Me.grpSelect.Controls.Add(Me.optFloor)
        Me.grpSelect.Controls.Add(Me.optBrace)
        Me.grpSelect.Controls.Add(Me.optBeam)
        Me.grpSelect.Controls.Add(Me.optColumn)
        Me.grpSelect.Location = New System.Drawing.Point(19, 17)
        Me.grpSelect.Margin = New System.Windows.Forms.Padding(4)
        Me.grpSelect.Name = "grpSelect"
        Me.grpSelect.Padding = New System.Windows.Forms.Padding(4)
        Me.grpSelect.Size = New System.Drawing.Size(533, 74)
        Me.grpSelect.TabIndex = 5
        Me.grpSelect.TabStop = False
        Me.grpSelect.Text = "Select Object Type"
        '
        'optWall
        '
        Me.optWall.AutoSize = True
        Me.optWall.Location = New System.Drawing.Point(440, 28)
        Me.optWall.Margin = New System.Windows.Forms.Padding(4)
        Me.optWall.Name = "optWall"
        Me.optWall.Size = New System.Drawing.Size(63, 21)
        Me.optWall.TabIndex = 9
        Me.optWall.Text = "Walls"
        Me.optWall.UseVisualStyleBackColor = True
        '
        'optFloor
        '
        Me.optFloor.AutoSize = True
        Me.optFloor.Location = New System.Drawing.Point(349, 28)
        Me.optFloor.Margin = New System.Windows.Forms.Padding(4)
        Me.optFloor.Name = "optFloor"
        Me.optFloor.Size = New System.Drawing.Size(68, 21)
        Me.optFloor.TabIndex = 8
        Me.optFloor.Text = "Floors"
        Me.optFloor.UseVisualStyleBackColor = True
        '
        'optBrace
        '
        Me.optBrace.AutoSize = True
        Me.optBrace.Location = New System.Drawing.Point(244, 28)
        Me.optBrace.Margin = New System.Windows.Forms.Padding(4)
        Me.optBrace.Name = "optBrace"
        Me.optBrace.Size = New System.Drawing.Size(73, 21)
        Me.optBrace.TabIndex = 7
        Me.optBrace.Text = "Braces"
        Me.optBrace.UseVisualStyleBackColor = True
        '
        'optBeam
        '
        Me.optBeam.AutoSize = True
        Me.optBeam.Location = New System.Drawing.Point(137, 28)
        Me.optBeam.Margin = New System.Windows.Forms.Padding(4)
        Me.optBeam.Name = "optBeam"
        Me.optBeam.Size = New System.Drawing.Size(72, 21)
        Me.optBeam.TabIndex = 6
        Me.optBeam.Text = "Beams"
        Me.optBeam.UseVisualStyleBackColor = True
        '
        'optColumn
        '
        Me.optColumn.AutoSize = True
        Me.optColumn.Checked = True
        Me.optColumn.Location = New System.Drawing.Point(27, 28)
        Me.optColumn.Margin = New System.Windows.Forms.Padding(4)
        Me.optColumn.Name = "optColumn"
        Me.optColumn.Size = New System.Drawing.Size(83, 21)
        Me.optColumn.TabIndex = 5
        Me.optColumn.TabStop = True
        Me.optColumn.Text = "Columns"
        Me.optColumn.UseVisualStyleBackColor = True
        '
        'frmObjectMapping
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(596, 642)
        Me.Controls.Add(Me.grpMain)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmObjectMapping"
        Me.Text = "Object Mapping"
        Me.grpMain.ResumeLayout(False)
        Me.grpMain.PerformLayout()
        Me.grpETABS.ResumeLayout(False)
        Me.grpRevit.ResumeLayout(False)
        Me.grpSelect.ResumeLayout(False)
        Me.grpSelect.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents grpMain As System.Windows.Forms.GroupBox
    Friend WithEvents grpSelect As System.Windows.Forms.GroupBox
    Friend WithEvents optWall As System.Windows.Forms.RadioButton
    Friend WithEvents optFloor As System.Windows.Forms.RadioButton
    Friend WithEvents optBrace As System.Windows.Forms.RadioButton
    Friend WithEvents optBeam As System.Windows.Forms.RadioButton
    Friend WithEvents optColumn As System.Windows.Forms.RadioButton
    Friend WithEvents grpRevit As System.Windows.Forms.GroupBox
    Friend WithEvents lstRevit As System.Windows.Forms.ListBox
    Friend WithEvents grpETABS As System.Windows.Forms.GroupBox
    Public WithEvents cmdCancel As System.Windows.Forms.Button
    Public WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents lstETABS As System.Windows.Forms.CheckedListBox
    Friend WithEvents txt As System.Windows.Forms.TextBox
End Class
