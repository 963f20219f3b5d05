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
        Dim DataGridViewCellStyle13 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle15 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle17 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle14 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle16 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle7 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle8 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle9 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle10 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle11 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmFrameMapping))
        Me.grpMain = New System.Windows.Forms.GroupBox()
        Me.lblBrace = New System.Windows.Forms.Label()
        Me.lblbeam = New System.Windows.Forms.Label()
        Me.lblColumn = New System.Windows.Forms.Label()
        Me.braceSectionsDgv = New System.Windows.Forms.DataGridView()
        Me.ETABS_Section3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.BraceFamilyNameColumn = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.cboRevit_Section3 = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.beamSectionsDgv = New System.Windows.Forms.DataGridView()
        Me.ETABS_Section2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.RevitBeamFamilyColumn = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.cboRevit_Section2 = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.columnSectionsDgv = New System.Windows.Forms.DataGridView()
        Me.ETABS_Section = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.RevitColFamilyColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.cboRevit_Section = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.PrecastSolidFlatSlabLabel = New System.Windows.Forms.Label()
        Me.PrecastSolidFlatSlabdgv = New System.Windows.Forms.DataGridView()
        Me.DataGridViewTextBoxColumn1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewComboBoxColumn1 = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.DataGridViewComboBoxColumn2 = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.grpMain.SuspendLayout()
        CType(Me.braceSectionsDgv, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.beamSectionsDgv, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.columnSectionsDgv, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PrecastSolidFlatSlabdgv, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'grpMain
        '
        Me.grpMain.Controls.Add(Me.PrecastSolidFlatSlabLabel)
        Me.grpMain.Controls.Add(Me.PrecastSolidFlatSlabdgv)
        Me.grpMain.Controls.Add(Me.lblBrace)
        Me.grpMain.Controls.Add(Me.lblbeam)
        Me.grpMain.Controls.Add(Me.lblColumn)
        Me.grpMain.Controls.Add(Me.braceSectionsDgv)
        Me.grpMain.Controls.Add(Me.beamSectionsDgv)
        Me.grpMain.Controls.Add(Me.cmdCancel)
        Me.grpMain.Controls.Add(Me.cmdOK)
        Me.grpMain.Controls.Add(Me.columnSectionsDgv)
        Me.grpMain.Location = New System.Drawing.Point(9, 9)
        Me.grpMain.Margin = New System.Windows.Forms.Padding(4)
        Me.grpMain.Name = "grpMain"
        Me.grpMain.Padding = New System.Windows.Forms.Padding(4)
        Me.grpMain.Size = New System.Drawing.Size(692, 705)
        Me.grpMain.TabIndex = 0
        Me.grpMain.TabStop = False
        '
        'lblBrace
        '
        Me.lblBrace.AutoSize = True
        Me.lblBrace.Location = New System.Drawing.Point(13, 382)
        Me.lblBrace.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblBrace.Name = "lblBrace"
        Me.lblBrace.Size = New System.Drawing.Size(103, 17)
        Me.lblBrace.TabIndex = 21
        Me.lblBrace.Text = "Brace Mapping"
        '
        'lblbeam
        '
        Me.lblbeam.AutoSize = True
        Me.lblbeam.Location = New System.Drawing.Point(13, 189)
        Me.lblbeam.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblbeam.Name = "lblbeam"
        Me.lblbeam.Size = New System.Drawing.Size(102, 17)
        Me.lblbeam.TabIndex = 20
        Me.lblbeam.Text = "Beam Mapping"
        '
        'lblColumn
        '
        Me.lblColumn.AutoSize = True
        Me.lblColumn.Location = New System.Drawing.Point(13, 14)
        Me.lblColumn.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblColumn.Name = "lblColumn"
        Me.lblColumn.Size = New System.Drawing.Size(113, 17)
        Me.lblColumn.TabIndex = 19
        Me.lblColumn.Text = "Column Mapping"
        '
        'braceSectionsDgv
        '
        Me.braceSectionsDgv.AllowUserToAddRows = False
        Me.braceSectionsDgv.AllowUserToDeleteRows = False
        Me.braceSectionsDgv.AllowUserToResizeColumns = False
        Me.braceSectionsDgv.AllowUserToResizeRows = False
        DataGridViewCellStyle13.Alignment = System.Windows.Forms.DataGridViewContentAlignment.TopCenter
        DataGridViewCellStyle13.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle13.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle13.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle13.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle13.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle13.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.braceSectionsDgv.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle13
        Me.braceSectionsDgv.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.braceSectionsDgv.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ETABS_Section3, Me.BraceFamilyNameColumn, Me.cboRevit_Section3})
        Me.braceSectionsDgv.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnKeystroke
        Me.braceSectionsDgv.Location = New System.Drawing.Point(17, 405)
        Me.braceSectionsDgv.Margin = New System.Windows.Forms.Padding(4)
        Me.braceSectionsDgv.Name = "braceSectionsDgv"
        Me.braceSectionsDgv.RowHeadersVisible = False
        Me.braceSectionsDgv.Size = New System.Drawing.Size(660, 159)
        Me.braceSectionsDgv.TabIndex = 18
        '
        'ETABS_Section3
        '
        DataGridViewCellStyle15.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.ETABS_Section3.DefaultCellStyle = DataGridViewCellStyle15
        Me.ETABS_Section3.HeaderText = "ETABS/SAP2000 Section"
        Me.ETABS_Section3.Name = "ETABS_Section3"
        Me.ETABS_Section3.ReadOnly = True
        Me.ETABS_Section3.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.ETABS_Section3.Width = 156
        '
        'BraceFamilyNameColumn
        '
        DataGridViewCellStyle17.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.BraceFamilyNameColumn.DefaultCellStyle = DataGridViewCellStyle17
        Me.BraceFamilyNameColumn.HeaderText = "Revit Structure Family Name"
        Me.BraceFamilyNameColumn.Name = "BraceFamilyNameColumn"
        Me.BraceFamilyNameColumn.Width = 168
        '
        'cboRevit_Section3
        '
        DataGridViewCellStyle14.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.cboRevit_Section3.DefaultCellStyle = DataGridViewCellStyle14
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
        DataGridViewCellStyle16.Alignment = System.Windows.Forms.DataGridViewContentAlignment.TopCenter
        DataGridViewCellStyle16.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle16.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle16.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle16.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle16.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle16.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.beamSectionsDgv.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle16
        Me.beamSectionsDgv.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.beamSectionsDgv.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ETABS_Section2, Me.RevitBeamFamilyColumn, Me.cboRevit_Section2})
        Me.beamSectionsDgv.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnKeystroke
        Me.beamSectionsDgv.Location = New System.Drawing.Point(17, 212)
        Me.beamSectionsDgv.Margin = New System.Windows.Forms.Padding(4)
        Me.beamSectionsDgv.Name = "beamSectionsDgv"
        Me.beamSectionsDgv.RowHeadersVisible = False
        Me.beamSectionsDgv.Size = New System.Drawing.Size(660, 159)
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
        Me.cmdCancel.Location = New System.Drawing.Point(375, 666)
        Me.cmdCancel.Margin = New System.Windows.Forms.Padding(4)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCancel.Size = New System.Drawing.Size(88, 27)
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
        Me.cmdOK.Location = New System.Drawing.Point(257, 666)
        Me.cmdOK.Margin = New System.Windows.Forms.Padding(4)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOK.Size = New System.Drawing.Size(88, 27)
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
        DataGridViewCellStyle7.Alignment = System.Windows.Forms.DataGridViewContentAlignment.TopCenter
        DataGridViewCellStyle7.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle7.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle7.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle7.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle7.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle7.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.columnSectionsDgv.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle7
        Me.columnSectionsDgv.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.columnSectionsDgv.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ETABS_Section, Me.RevitColFamilyColumn, Me.cboRevit_Section})
        Me.columnSectionsDgv.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.columnSectionsDgv.Location = New System.Drawing.Point(16, 36)
        Me.columnSectionsDgv.Margin = New System.Windows.Forms.Padding(4)
        Me.columnSectionsDgv.Name = "columnSectionsDgv"
        Me.columnSectionsDgv.RowHeadersVisible = False
        Me.columnSectionsDgv.Size = New System.Drawing.Size(660, 146)
        Me.columnSectionsDgv.TabIndex = 0
        '
        'ETABS_Section
        '
        DataGridViewCellStyle8.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.ETABS_Section.DefaultCellStyle = DataGridViewCellStyle8
        Me.ETABS_Section.HeaderText = "ETABS/SAP2000 Section"
        Me.ETABS_Section.Name = "ETABS_Section"
        Me.ETABS_Section.ReadOnly = True
        Me.ETABS_Section.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.ETABS_Section.Width = 156
        '
        'RevitColFamilyColumn
        '
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.RevitColFamilyColumn.DefaultCellStyle = DataGridViewCellStyle1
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
        'PrecastSolidFlatSlabLabel
        '
        Me.PrecastSolidFlatSlabLabel.AutoSize = True
        Me.PrecastSolidFlatSlabLabel.Location = New System.Drawing.Point(14, 570)
        Me.PrecastSolidFlatSlabLabel.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.PrecastSolidFlatSlabLabel.Name = "PrecastSolidFlatSlabLabel"
        Me.PrecastSolidFlatSlabLabel.Size = New System.Drawing.Size(208, 17)
        Me.PrecastSolidFlatSlabLabel.TabIndex = 23
        Me.PrecastSolidFlatSlabLabel.Text = "Precast Solid Flat Slab Mapping"
        '
        'PrecastSolidFlatSlabdgv
        '
        Me.PrecastSolidFlatSlabdgv.AllowUserToAddRows = False
        Me.PrecastSolidFlatSlabdgv.AllowUserToDeleteRows = False
        Me.PrecastSolidFlatSlabdgv.AllowUserToResizeColumns = False
        Me.PrecastSolidFlatSlabdgv.AllowUserToResizeRows = False
        DataGridViewCellStyle10.Alignment = System.Windows.Forms.DataGridViewContentAlignment.TopCenter
        DataGridViewCellStyle10.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle10.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle10.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle10.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle10.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle10.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.PrecastSolidFlatSlabdgv.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle10
        Me.PrecastSolidFlatSlabdgv.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.PrecastSolidFlatSlabdgv.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DataGridViewTextBoxColumn1, Me.DataGridViewComboBoxColumn1, Me.DataGridViewComboBoxColumn2})
        Me.PrecastSolidFlatSlabdgv.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnKeystroke
        Me.PrecastSolidFlatSlabdgv.Location = New System.Drawing.Point(18, 593)
        Me.PrecastSolidFlatSlabdgv.Margin = New System.Windows.Forms.Padding(4)
        Me.PrecastSolidFlatSlabdgv.Name = "PrecastSolidFlatSlabdgv"
        Me.PrecastSolidFlatSlabdgv.RowHeadersVisible = False
        Me.PrecastSolidFlatSlabdgv.Size = New System.Drawing.Size(660, 64)
        Me.PrecastSolidFlatSlabdgv.TabIndex = 22
        '
        'DataGridViewTextBoxColumn1
        '
        DataGridViewCellStyle11.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.DataGridViewTextBoxColumn1.DefaultCellStyle = DataGridViewCellStyle11
        Me.DataGridViewTextBoxColumn1.HeaderText = "ETABS/SAP2000 Section"
        Me.DataGridViewTextBoxColumn1.Name = "DataGridViewTextBoxColumn1"
        Me.DataGridViewTextBoxColumn1.ReadOnly = True
        Me.DataGridViewTextBoxColumn1.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DataGridViewTextBoxColumn1.Width = 156
        '
        'DataGridViewComboBoxColumn1
        '
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.DataGridViewComboBoxColumn1.DefaultCellStyle = DataGridViewCellStyle2
        Me.DataGridViewComboBoxColumn1.HeaderText = "Revit Structure Family Name"
        Me.DataGridViewComboBoxColumn1.Name = "DataGridViewComboBoxColumn1"
        Me.DataGridViewComboBoxColumn1.Width = 168
        '
        'DataGridViewComboBoxColumn2
        '
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.DataGridViewComboBoxColumn2.DefaultCellStyle = DataGridViewCellStyle3
        Me.DataGridViewComboBoxColumn2.DisplayStyle = System.Windows.Forms.DataGridViewComboBoxDisplayStyle.ComboBox
        Me.DataGridViewComboBoxColumn2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.DataGridViewComboBoxColumn2.HeaderText = "Revit Structure Family Type"
        Me.DataGridViewComboBoxColumn2.Name = "DataGridViewComboBoxColumn2"
        Me.DataGridViewComboBoxColumn2.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridViewComboBoxColumn2.Width = 167
        '
        'frmFrameMapping
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(711, 719)
        Me.Controls.Add(Me.grpMain)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmFrameMapping"
        Me.Text = "Frame Section Mapping"
        Me.grpMain.ResumeLayout(False)
        Me.grpMain.PerformLayout()
        CType(Me.braceSectionsDgv, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.beamSectionsDgv, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.columnSectionsDgv, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PrecastSolidFlatSlabdgv, System.ComponentModel.ISupportInitialize).EndInit()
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
    Friend WithEvents PrecastSolidFlatSlabLabel As System.Windows.Forms.Label
    Friend WithEvents PrecastSolidFlatSlabdgv As System.Windows.Forms.DataGridView
    Friend WithEvents DataGridViewTextBoxColumn1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewComboBoxColumn1 As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents DataGridViewComboBoxColumn2 As System.Windows.Forms.DataGridViewComboBoxColumn
End Class
