<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPredictStations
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmPredictStations))
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.cbStationTables = New System.Windows.Forms.ComboBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.cbRSTables = New System.Windows.Forms.ComboBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.cbARTables = New System.Windows.Forms.ComboBox()
        Me.cmdModelLocations = New System.Windows.Forms.Button()
        Me.cmdOptions = New System.Windows.Forms.Button()
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog()
        Me.chkCreateViews = New System.Windows.Forms.CheckBox()
        Me.txtViewPrefix = New System.Windows.Forms.TextBox()
        Me.chk12hoursOnly = New System.Windows.Forms.CheckBox()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.chkAuditAssignments = New System.Windows.Forms.CheckBox()
        Me.chkUnresourced = New System.Windows.Forms.CheckBox()
        Me.LinkLabelAuditFile = New System.Windows.Forms.LinkLabel()
        Me.LabelExcelFileName = New System.Windows.Forms.Label()
        Me.chkSeed = New System.Windows.Forms.CheckBox()
        Me.lblThreshold = New System.Windows.Forms.Label()
        Me.txtPercentThreshold = New System.Windows.Forms.TextBox()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdClose
        '
        Me.cmdClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdClose.Location = New System.Drawing.Point(376, 258)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(114, 27)
        Me.cmdClose.TabIndex = 28
        Me.cmdClose.Text = "Close"
        Me.cmdClose.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox2.Controls.Add(Me.Label9)
        Me.GroupBox2.Controls.Add(Me.cbStationTables)
        Me.GroupBox2.Controls.Add(Me.Label6)
        Me.GroupBox2.Controls.Add(Me.cbRSTables)
        Me.GroupBox2.Controls.Add(Me.Label4)
        Me.GroupBox2.Controls.Add(Me.cbARTables)
        Me.GroupBox2.Location = New System.Drawing.Point(12, 12)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(481, 111)
        Me.GroupBox2.TabIndex = 4
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Resource Tables"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(7, 82)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(45, 13)
        Me.Label9.TabIndex = 18
        Me.Label9.Text = "Stations"
        '
        'cbStationTables
        '
        Me.cbStationTables.FormattingEnabled = True
        Me.cbStationTables.Location = New System.Drawing.Point(85, 79)
        Me.cbStationTables.Name = "cbStationTables"
        Me.cbStationTables.Size = New System.Drawing.Size(385, 21)
        Me.cbStationTables.TabIndex = 17
        Me.cbStationTables.Text = " - select Stations table -"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(7, 52)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(59, 13)
        Me.Label6.TabIndex = 13
        Me.Label6.Text = "Appliances"
        '
        'cbRSTables
        '
        Me.cbRSTables.FormattingEnabled = True
        Me.cbRSTables.Location = New System.Drawing.Point(85, 49)
        Me.cbRSTables.Name = "cbRSTables"
        Me.cbRSTables.Size = New System.Drawing.Size(385, 21)
        Me.cbRSTables.TabIndex = 12
        Me.cbRSTables.Text = " - select Resources table -"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(7, 22)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(44, 13)
        Me.Label4.TabIndex = 10
        Me.Label4.Text = "Callouts"
        '
        'cbARTables
        '
        Me.cbARTables.FormattingEnabled = True
        Me.cbARTables.Location = New System.Drawing.Point(85, 19)
        Me.cbARTables.Name = "cbARTables"
        Me.cbARTables.Size = New System.Drawing.Size(385, 21)
        Me.cbARTables.TabIndex = 0
        Me.cbARTables.Text = " - select Appliance Request table -"
        '
        'cmdModelLocations
        '
        Me.cmdModelLocations.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdModelLocations.Location = New System.Drawing.Point(236, 258)
        Me.cmdModelLocations.Name = "cmdModelLocations"
        Me.cmdModelLocations.Size = New System.Drawing.Size(114, 27)
        Me.cmdModelLocations.TabIndex = 27
        Me.cmdModelLocations.Text = "Predict Demand"
        Me.cmdModelLocations.UseVisualStyleBackColor = True
        '
        'cmdOptions
        '
        Me.cmdOptions.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdOptions.Location = New System.Drawing.Point(22, 258)
        Me.cmdOptions.Name = "cmdOptions"
        Me.cmdOptions.Size = New System.Drawing.Size(114, 27)
        Me.cmdOptions.TabIndex = 26
        Me.cmdOptions.Text = "Options..."
        Me.cmdOptions.UseVisualStyleBackColor = True
        '
        'chkCreateViews
        '
        Me.chkCreateViews.AutoSize = True
        Me.chkCreateViews.Location = New System.Drawing.Point(22, 156)
        Me.chkCreateViews.Name = "chkCreateViews"
        Me.chkCreateViews.Size = New System.Drawing.Size(223, 17)
        Me.chkCreateViews.TabIndex = 20
        Me.chkCreateViews.Text = "Save hourly views in database with prefix:"
        Me.chkCreateViews.UseVisualStyleBackColor = True
        '
        'txtViewPrefix
        '
        Me.txtViewPrefix.Enabled = False
        Me.txtViewPrefix.Location = New System.Drawing.Point(252, 156)
        Me.txtViewPrefix.Name = "txtViewPrefix"
        Me.txtViewPrefix.Size = New System.Drawing.Size(100, 20)
        Me.txtViewPrefix.TabIndex = 21
        '
        'chk12hoursOnly
        '
        Me.chk12hoursOnly.AutoSize = True
        Me.chk12hoursOnly.Location = New System.Drawing.Point(22, 225)
        Me.chk12hoursOnly.Name = "chk12hoursOnly"
        Me.chk12hoursOnly.Size = New System.Drawing.Size(140, 17)
        Me.chk12hoursOnly.TabIndex = 25
        Me.chk12hoursOnly.TabStop = False
        Me.chk12hoursOnly.Text = "Model first 12 hours only"
        Me.ToolTip1.SetToolTip(Me.chk12hoursOnly, "Preview by limiting model to first 12 hours only")
        Me.chk12hoursOnly.UseVisualStyleBackColor = True
        '
        'chkAuditAssignments
        '
        Me.chkAuditAssignments.AutoSize = True
        Me.chkAuditAssignments.Location = New System.Drawing.Point(22, 179)
        Me.chkAuditAssignments.Name = "chkAuditAssignments"
        Me.chkAuditAssignments.Size = New System.Drawing.Size(175, 17)
        Me.chkAuditAssignments.TabIndex = 23
        Me.chkAuditAssignments.TabStop = False
        Me.chkAuditAssignments.Text = "Record assignments in audit file"
        Me.chkAuditAssignments.UseVisualStyleBackColor = True
        '
        'chkUnresourced
        '
        Me.chkUnresourced.AutoSize = True
        Me.chkUnresourced.Location = New System.Drawing.Point(22, 202)
        Me.chkUnresourced.Name = "chkUnresourced"
        Me.chkUnresourced.Size = New System.Drawing.Size(231, 17)
        Me.chkUnresourced.TabIndex = 24
        Me.chkUnresourced.TabStop = False
        Me.chkUnresourced.Text = "Create overlay of any unresourced requests"
        Me.chkUnresourced.UseVisualStyleBackColor = True
        '
        'LinkLabelAuditFile
        '
        Me.LinkLabelAuditFile.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.LinkLabelAuditFile.AutoSize = True
        Me.LinkLabelAuditFile.LinkBehavior = System.Windows.Forms.LinkBehavior.AlwaysUnderline
        Me.LinkLabelAuditFile.Location = New System.Drawing.Point(148, 265)
        Me.LinkLabelAuditFile.Name = "LinkLabelAuditFile"
        Me.LinkLabelAuditFile.Size = New System.Drawing.Size(75, 13)
        Me.LinkLabelAuditFile.TabIndex = 25
        Me.LinkLabelAuditFile.TabStop = True
        Me.LinkLabelAuditFile.Text = "Open audit file"
        '
        'LabelExcelFileName
        '
        Me.LabelExcelFileName.AutoSize = True
        Me.LabelExcelFileName.ForeColor = System.Drawing.Color.Blue
        Me.LabelExcelFileName.Location = New System.Drawing.Point(233, 229)
        Me.LabelExcelFileName.Name = "LabelExcelFileName"
        Me.LabelExcelFileName.Size = New System.Drawing.Size(83, 13)
        Me.LabelExcelFileName.TabIndex = 26
        Me.LabelExcelFileName.Text = "Excel File Name"
        Me.LabelExcelFileName.Visible = False
        '
        'chkSeed
        '
        Me.chkSeed.AutoSize = True
        Me.chkSeed.Location = New System.Drawing.Point(22, 133)
        Me.chkSeed.Name = "chkSeed"
        Me.chkSeed.Size = New System.Drawing.Size(105, 17)
        Me.chkSeed.TabIndex = 18
        Me.chkSeed.Text = "Seed appliances"
        Me.chkSeed.UseVisualStyleBackColor = True
        '
        'lblThreshold
        '
        Me.lblThreshold.AutoSize = True
        Me.lblThreshold.Enabled = False
        Me.lblThreshold.Location = New System.Drawing.Point(181, 134)
        Me.lblThreshold.Name = "lblThreshold"
        Me.lblThreshold.Size = New System.Drawing.Size(65, 13)
        Me.lblThreshold.TabIndex = 29
        Me.lblThreshold.Text = "Threshold %"
        '
        'txtPercentThreshold
        '
        Me.txtPercentThreshold.Enabled = False
        Me.txtPercentThreshold.Location = New System.Drawing.Point(252, 131)
        Me.txtPercentThreshold.Name = "txtPercentThreshold"
        Me.txtPercentThreshold.Size = New System.Drawing.Size(55, 20)
        Me.txtPercentThreshold.TabIndex = 19
        '
        'frmPredictStations
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(502, 296)
        Me.ControlBox = False
        Me.Controls.Add(Me.chkSeed)
        Me.Controls.Add(Me.lblThreshold)
        Me.Controls.Add(Me.txtPercentThreshold)
        Me.Controls.Add(Me.LabelExcelFileName)
        Me.Controls.Add(Me.LinkLabelAuditFile)
        Me.Controls.Add(Me.chkUnresourced)
        Me.Controls.Add(Me.chkAuditAssignments)
        Me.Controls.Add(Me.chk12hoursOnly)
        Me.Controls.Add(Me.txtViewPrefix)
        Me.Controls.Add(Me.chkCreateViews)
        Me.Controls.Add(Me.cmdModelLocations)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.cmdOptions)
        Me.Controls.Add(Me.cmdClose)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmPredictStations"
        Me.Text = "Predict Station Demand"
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents cbARTables As System.Windows.Forms.ComboBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents cbRSTables As System.Windows.Forms.ComboBox
    Friend WithEvents cmdOptions As System.Windows.Forms.Button
    Friend WithEvents cmdModelLocations As System.Windows.Forms.Button
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents cbStationTables As System.Windows.Forms.ComboBox
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents chkCreateViews As System.Windows.Forms.CheckBox
    Friend WithEvents txtViewPrefix As System.Windows.Forms.TextBox
    Friend WithEvents chk12hoursOnly As System.Windows.Forms.CheckBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents chkAuditAssignments As System.Windows.Forms.CheckBox
    Friend WithEvents chkUnresourced As System.Windows.Forms.CheckBox
    Friend WithEvents LinkLabelAuditFile As System.Windows.Forms.LinkLabel
    Friend WithEvents LabelExcelFileName As System.Windows.Forms.Label
    Friend WithEvents chkSeed As System.Windows.Forms.CheckBox
    Friend WithEvents lblThreshold As System.Windows.Forms.Label
    Friend WithEvents txtPercentThreshold As System.Windows.Forms.TextBox
End Class
