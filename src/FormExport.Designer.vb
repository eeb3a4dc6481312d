<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormExport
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormExport))
        Me.Label2 = New System.Windows.Forms.Label()
        Me.cbTable = New System.Windows.Forms.ComboBox()
        Me.ButtonExport = New System.Windows.Forms.Button()
        Me.ButtonClose = New System.Windows.Forms.Button()
        Me.LabelExcelFileName = New System.Windows.Forms.Label()
        Me.GroupBoxScope = New System.Windows.Forms.GroupBox()
        Me.RadioButtonUseFilters = New System.Windows.Forms.RadioButton()
        Me.RadioButtonAllCallouts = New System.Windows.Forms.RadioButton()
        Me.PanelAttendanceOption = New System.Windows.Forms.Panel()
        Me.RadioButtonLifeRisk = New System.Windows.Forms.RadioButton()
        Me.RadioButtonIncidentCategories = New System.Windows.Forms.RadioButton()
        Me.GroupBoxSpatialContainers = New System.Windows.Forms.GroupBox()
        Me.DataGridView1 = New System.Windows.Forms.DataGridView()
        Me.Overlay = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.Attribute = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.DataGridViewTextBoxColumn1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.GroupBoxType = New System.Windows.Forms.GroupBox()
        Me.RadioButtonExportAttendanceAnalysis = New System.Windows.Forms.RadioButton()
        Me.RadioButtonExportCallouts = New System.Windows.Forms.RadioButton()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.LinkLabelDatasetWarning = New System.Windows.Forms.LinkLabel()
        Me.GroupBoxScope.SuspendLayout()
        Me.PanelAttendanceOption.SuspendLayout()
        Me.GroupBoxSpatialContainers.SuspendLayout()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBoxType.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(6, 15)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(37, 13)
        Me.Label2.TabIndex = 15
        Me.Label2.Text = "Table:"
        '
        'cbTable
        '
        Me.cbTable.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbTable.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbTable.FormattingEnabled = True
        Me.cbTable.Location = New System.Drawing.Point(47, 12)
        Me.cbTable.Name = "cbTable"
        Me.cbTable.Size = New System.Drawing.Size(273, 21)
        Me.cbTable.TabIndex = 14
        '
        'ButtonExport
        '
        Me.ButtonExport.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonExport.Location = New System.Drawing.Point(147, 407)
        Me.ButtonExport.Name = "ButtonExport"
        Me.ButtonExport.Size = New System.Drawing.Size(95, 26)
        Me.ButtonExport.TabIndex = 17
        Me.ButtonExport.Text = "Export"
        Me.ButtonExport.UseVisualStyleBackColor = True
        '
        'ButtonClose
        '
        Me.ButtonClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonClose.Location = New System.Drawing.Point(248, 407)
        Me.ButtonClose.Name = "ButtonClose"
        Me.ButtonClose.Size = New System.Drawing.Size(72, 26)
        Me.ButtonClose.TabIndex = 16
        Me.ButtonClose.Text = "Close"
        Me.ButtonClose.UseVisualStyleBackColor = True
        '
        'LabelExcelFileName
        '
        Me.LabelExcelFileName.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.LabelExcelFileName.AutoSize = True
        Me.LabelExcelFileName.ForeColor = System.Drawing.Color.Blue
        Me.LabelExcelFileName.Location = New System.Drawing.Point(225, 0)
        Me.LabelExcelFileName.Name = "LabelExcelFileName"
        Me.LabelExcelFileName.Size = New System.Drawing.Size(83, 13)
        Me.LabelExcelFileName.TabIndex = 33
        Me.LabelExcelFileName.Text = "Excel File Name"
        Me.LabelExcelFileName.Visible = False
        '
        'GroupBoxScope
        '
        Me.GroupBoxScope.Controls.Add(Me.RadioButtonUseFilters)
        Me.GroupBoxScope.Controls.Add(Me.RadioButtonAllCallouts)
        Me.GroupBoxScope.Location = New System.Drawing.Point(9, 161)
        Me.GroupBoxScope.Name = "GroupBoxScope"
        Me.GroupBoxScope.Size = New System.Drawing.Size(310, 68)
        Me.GroupBoxScope.TabIndex = 34
        Me.GroupBoxScope.TabStop = False
        Me.GroupBoxScope.Text = "Scope of export"
        '
        'RadioButtonUseFilters
        '
        Me.RadioButtonUseFilters.AutoSize = True
        Me.RadioButtonUseFilters.Location = New System.Drawing.Point(7, 43)
        Me.RadioButtonUseFilters.Name = "RadioButtonUseFilters"
        Me.RadioButtonUseFilters.Size = New System.Drawing.Size(199, 17)
        Me.RadioButtonUseFilters.TabIndex = 1
        Me.RadioButtonUseFilters.TabStop = True
        Me.RadioButtonUseFilters.Text = "Limit to callouts passing current filters"
        Me.RadioButtonUseFilters.UseVisualStyleBackColor = True
        '
        'RadioButtonAllCallouts
        '
        Me.RadioButtonAllCallouts.AutoSize = True
        Me.RadioButtonAllCallouts.Location = New System.Drawing.Point(7, 20)
        Me.RadioButtonAllCallouts.Name = "RadioButtonAllCallouts"
        Me.RadioButtonAllCallouts.Size = New System.Drawing.Size(75, 17)
        Me.RadioButtonAllCallouts.TabIndex = 0
        Me.RadioButtonAllCallouts.TabStop = True
        Me.RadioButtonAllCallouts.Text = "All callouts"
        Me.RadioButtonAllCallouts.UseVisualStyleBackColor = True
        '
        'PanelAttendanceOption
        '
        Me.PanelAttendanceOption.Controls.Add(Me.RadioButtonLifeRisk)
        Me.PanelAttendanceOption.Controls.Add(Me.RadioButtonIncidentCategories)
        Me.PanelAttendanceOption.Enabled = False
        Me.PanelAttendanceOption.Location = New System.Drawing.Point(38, 61)
        Me.PanelAttendanceOption.Name = "PanelAttendanceOption"
        Me.PanelAttendanceOption.Size = New System.Drawing.Size(255, 49)
        Me.PanelAttendanceOption.TabIndex = 36
        '
        'RadioButtonLifeRisk
        '
        Me.RadioButtonLifeRisk.AutoSize = True
        Me.RadioButtonLifeRisk.Location = New System.Drawing.Point(3, 26)
        Me.RadioButtonLifeRisk.Name = "RadioButtonLifeRisk"
        Me.RadioButtonLifeRisk.Size = New System.Drawing.Size(194, 17)
        Me.RadioButtonLifeRisk.TabIndex = 1
        Me.RadioButtonLifeRisk.TabStop = True
        Me.RadioButtonLifeRisk.Text = "Against Life Risk Response Targets"
        Me.RadioButtonLifeRisk.UseVisualStyleBackColor = True
        '
        'RadioButtonIncidentCategories
        '
        Me.RadioButtonIncidentCategories.AutoSize = True
        Me.RadioButtonIncidentCategories.Location = New System.Drawing.Point(3, 3)
        Me.RadioButtonIncidentCategories.Name = "RadioButtonIncidentCategories"
        Me.RadioButtonIncidentCategories.Size = New System.Drawing.Size(236, 17)
        Me.RadioButtonIncidentCategories.TabIndex = 0
        Me.RadioButtonIncidentCategories.TabStop = True
        Me.RadioButtonIncidentCategories.Text = "Against Incident Category Response Targets"
        Me.RadioButtonIncidentCategories.UseVisualStyleBackColor = True
        '
        'GroupBoxSpatialContainers
        '
        Me.GroupBoxSpatialContainers.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBoxSpatialContainers.Controls.Add(Me.DataGridView1)
        Me.GroupBoxSpatialContainers.Location = New System.Drawing.Point(9, 234)
        Me.GroupBoxSpatialContainers.Name = "GroupBoxSpatialContainers"
        Me.GroupBoxSpatialContainers.Size = New System.Drawing.Size(310, 167)
        Me.GroupBoxSpatialContainers.TabIndex = 37
        Me.GroupBoxSpatialContainers.TabStop = False
        Me.GroupBoxSpatialContainers.Text = "Add spatial container(s)"
        '
        'DataGridView1
        '
        Me.DataGridView1.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.DataGridView1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridView1.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Overlay, Me.Attribute})
        Me.DataGridView1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DataGridView1.Location = New System.Drawing.Point(3, 16)
        Me.DataGridView1.MultiSelect = False
        Me.DataGridView1.Name = "DataGridView1"
        Me.DataGridView1.Size = New System.Drawing.Size(304, 148)
        Me.DataGridView1.TabIndex = 0
        '
        'Overlay
        '
        Me.Overlay.HeaderText = "Overlay"
        Me.Overlay.Name = "Overlay"
        Me.Overlay.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        '
        'Attribute
        '
        Me.Attribute.HeaderText = "Attribute"
        Me.Attribute.Name = "Attribute"
        '
        'DataGridViewTextBoxColumn1
        '
        Me.DataGridViewTextBoxColumn1.HeaderText = "Attribute"
        Me.DataGridViewTextBoxColumn1.Name = "DataGridViewTextBoxColumn1"
        Me.DataGridViewTextBoxColumn1.Width = 130
        '
        'GroupBoxType
        '
        Me.GroupBoxType.Controls.Add(Me.RadioButtonExportAttendanceAnalysis)
        Me.GroupBoxType.Controls.Add(Me.RadioButtonExportCallouts)
        Me.GroupBoxType.Controls.Add(Me.PanelAttendanceOption)
        Me.GroupBoxType.Controls.Add(Me.LabelExcelFileName)
        Me.GroupBoxType.Location = New System.Drawing.Point(9, 41)
        Me.GroupBoxType.Name = "GroupBoxType"
        Me.GroupBoxType.Size = New System.Drawing.Size(306, 115)
        Me.GroupBoxType.TabIndex = 38
        Me.GroupBoxType.TabStop = False
        Me.GroupBoxType.Text = "Type of export"
        '
        'RadioButtonExportAttendanceAnalysis
        '
        Me.RadioButtonExportAttendanceAnalysis.AutoSize = True
        Me.RadioButtonExportAttendanceAnalysis.Location = New System.Drawing.Point(7, 41)
        Me.RadioButtonExportAttendanceAnalysis.Name = "RadioButtonExportAttendanceAnalysis"
        Me.RadioButtonExportAttendanceAnalysis.Size = New System.Drawing.Size(167, 17)
        Me.RadioButtonExportAttendanceAnalysis.TabIndex = 1
        Me.RadioButtonExportAttendanceAnalysis.TabStop = True
        Me.RadioButtonExportAttendanceAnalysis.Text = "Based on attendance analysis"
        Me.RadioButtonExportAttendanceAnalysis.UseVisualStyleBackColor = True
        '
        'RadioButtonExportCallouts
        '
        Me.RadioButtonExportCallouts.AutoSize = True
        Me.RadioButtonExportCallouts.Location = New System.Drawing.Point(7, 19)
        Me.RadioButtonExportCallouts.Name = "RadioButtonExportCallouts"
        Me.RadioButtonExportCallouts.Size = New System.Drawing.Size(137, 17)
        Me.RadioButtonExportCallouts.TabIndex = 0
        Me.RadioButtonExportCallouts.TabStop = True
        Me.RadioButtonExportCallouts.Text = "Based on callout details"
        Me.RadioButtonExportCallouts.UseVisualStyleBackColor = True
        '
        'LinkLabelDatasetWarning
        '
        Me.LinkLabelDatasetWarning.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.LinkLabelDatasetWarning.AutoSize = True
        Me.LinkLabelDatasetWarning.Location = New System.Drawing.Point(13, 414)
        Me.LinkLabelDatasetWarning.Name = "LinkLabelDatasetWarning"
        Me.LinkLabelDatasetWarning.Size = New System.Drawing.Size(69, 13)
        Me.LinkLabelDatasetWarning.TabIndex = 39
        Me.LinkLabelDatasetWarning.TabStop = True
        Me.LinkLabelDatasetWarning.Text = "Slow Export?"
        Me.LinkLabelDatasetWarning.Visible = False
        '
        'FormExport
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(332, 445)
        Me.Controls.Add(Me.LinkLabelDatasetWarning)
        Me.Controls.Add(Me.GroupBoxType)
        Me.Controls.Add(Me.GroupBoxSpatialContainers)
        Me.Controls.Add(Me.GroupBoxScope)
        Me.Controls.Add(Me.ButtonExport)
        Me.Controls.Add(Me.ButtonClose)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.cbTable)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormExport"
        Me.Text = "Export"
        Me.GroupBoxScope.ResumeLayout(False)
        Me.GroupBoxScope.PerformLayout()
        Me.PanelAttendanceOption.ResumeLayout(False)
        Me.PanelAttendanceOption.PerformLayout()
        Me.GroupBoxSpatialContainers.ResumeLayout(False)
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBoxType.ResumeLayout(False)
        Me.GroupBoxType.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cbTable As System.Windows.Forms.ComboBox
    Friend WithEvents ButtonExport As System.Windows.Forms.Button
    Friend WithEvents ButtonClose As System.Windows.Forms.Button
    Friend WithEvents LabelExcelFileName As System.Windows.Forms.Label
    Friend WithEvents GroupBoxScope As System.Windows.Forms.GroupBox
    Friend WithEvents RadioButtonUseFilters As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButtonAllCallouts As System.Windows.Forms.RadioButton
    Friend WithEvents PanelAttendanceOption As System.Windows.Forms.Panel
    Friend WithEvents RadioButtonLifeRisk As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButtonIncidentCategories As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBoxSpatialContainers As System.Windows.Forms.GroupBox
    Friend WithEvents DataGridView1 As System.Windows.Forms.DataGridView
    Friend WithEvents Overlay As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents Attribute As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents GroupBoxType As System.Windows.Forms.GroupBox
    Friend WithEvents RadioButtonExportAttendanceAnalysis As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButtonExportCallouts As System.Windows.Forms.RadioButton
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents LinkLabelDatasetWarning As System.Windows.Forms.LinkLabel
End Class
