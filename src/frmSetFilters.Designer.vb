<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSetFilters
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSetFilters))
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.chkIncidentOriginal = New System.Windows.Forms.CheckBox()
        Me.chkIncidentActual = New System.Windows.Forms.CheckBox()
        Me.cmdSetFilterIncidentActual = New System.Windows.Forms.Button()
        Me.txtIncidentActual = New System.Windows.Forms.TextBox()
        Me.txtIncidentOriginal = New System.Windows.Forms.TextBox()
        Me.chkStation = New System.Windows.Forms.CheckBox()
        Me.cmdSetFilterStation = New System.Windows.Forms.Button()
        Me.txtStation = New System.Windows.Forms.TextBox()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.chkVehicle = New System.Windows.Forms.CheckBox()
        Me.chkDateOnAfter = New System.Windows.Forms.CheckBox()
        Me.chkDateBefore = New System.Windows.Forms.CheckBox()
        Me.chkSpatial = New System.Windows.Forms.CheckBox()
        Me.chkLifeRisk = New System.Windows.Forms.CheckBox()
        Me.cmdSetFilterVehicle = New System.Windows.Forms.Button()
        Me.txtVehicle = New System.Windows.Forms.TextBox()
        Me.cmdSetFilterIncidentOriginal = New System.Windows.Forms.Button()
        Me.dtpOnAfter = New System.Windows.Forms.DateTimePicker()
        Me.dtpBefore = New System.Windows.Forms.DateTimePicker()
        Me.cmdCheck = New System.Windows.Forms.Button()
        Me.cmdSetSpatialFilter = New System.Windows.Forms.Button()
        Me.txtSpatial = New System.Windows.Forms.TextBox()
        Me.cmdSetFilterLifeRisk = New System.Windows.Forms.Button()
        Me.txtLifeRisk = New System.Windows.Forms.TextBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.LabelLatest = New System.Windows.Forms.Label()
        Me.LabelEarliest = New System.Windows.Forms.Label()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdClose
        '
        Me.cmdClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdClose.Location = New System.Drawing.Point(451, 415)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(62, 25)
        Me.cmdClose.TabIndex = 0
        Me.cmdClose.Text = "Close"
        Me.cmdClose.UseVisualStyleBackColor = True
        '
        'chkIncidentOriginal
        '
        Me.chkIncidentOriginal.AutoSize = True
        Me.chkIncidentOriginal.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkIncidentOriginal.Location = New System.Drawing.Point(18, 25)
        Me.chkIncidentOriginal.Name = "chkIncidentOriginal"
        Me.chkIncidentOriginal.Size = New System.Drawing.Size(129, 17)
        Me.chkIncidentOriginal.TabIndex = 6
        Me.chkIncidentOriginal.Text = "Original Incident Type"
        Me.ToolTip1.SetToolTip(Me.chkIncidentOriginal, "Check the box to apply this filter")
        Me.chkIncidentOriginal.UseVisualStyleBackColor = True
        '
        'chkIncidentActual
        '
        Me.chkIncidentActual.AutoSize = True
        Me.chkIncidentActual.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkIncidentActual.Location = New System.Drawing.Point(18, 68)
        Me.chkIncidentActual.Name = "chkIncidentActual"
        Me.chkIncidentActual.Size = New System.Drawing.Size(124, 17)
        Me.chkIncidentActual.TabIndex = 5
        Me.chkIncidentActual.Text = "Actual Incident Type"
        Me.ToolTip1.SetToolTip(Me.chkIncidentActual, "Check the box to apply this filter")
        Me.chkIncidentActual.UseVisualStyleBackColor = True
        '
        'cmdSetFilterIncidentActual
        '
        Me.cmdSetFilterIncidentActual.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdSetFilterIncidentActual.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdSetFilterIncidentActual.Location = New System.Drawing.Point(395, 64)
        Me.cmdSetFilterIncidentActual.Name = "cmdSetFilterIncidentActual"
        Me.cmdSetFilterIncidentActual.Size = New System.Drawing.Size(89, 26)
        Me.cmdSetFilterIncidentActual.TabIndex = 4
        Me.cmdSetFilterIncidentActual.TabStop = False
        Me.cmdSetFilterIncidentActual.Text = "Edit Filter"
        Me.cmdSetFilterIncidentActual.UseVisualStyleBackColor = True
        '
        'txtIncidentActual
        '
        Me.txtIncidentActual.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtIncidentActual.ForeColor = System.Drawing.SystemColors.ControlText
        Me.txtIncidentActual.Location = New System.Drawing.Point(159, 68)
        Me.txtIncidentActual.Name = "txtIncidentActual"
        Me.txtIncidentActual.ReadOnly = True
        Me.txtIncidentActual.Size = New System.Drawing.Size(218, 20)
        Me.txtIncidentActual.TabIndex = 3
        '
        'txtIncidentOriginal
        '
        Me.txtIncidentOriginal.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtIncidentOriginal.ForeColor = System.Drawing.SystemColors.ControlText
        Me.txtIncidentOriginal.Location = New System.Drawing.Point(159, 22)
        Me.txtIncidentOriginal.Name = "txtIncidentOriginal"
        Me.txtIncidentOriginal.ReadOnly = True
        Me.txtIncidentOriginal.Size = New System.Drawing.Size(218, 20)
        Me.txtIncidentOriginal.TabIndex = 2
        '
        'chkStation
        '
        Me.chkStation.AutoSize = True
        Me.chkStation.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkStation.Location = New System.Drawing.Point(18, 113)
        Me.chkStation.Name = "chkStation"
        Me.chkStation.Size = New System.Drawing.Size(97, 17)
        Me.chkStation.TabIndex = 5
        Me.chkStation.Text = "Station Ground"
        Me.ToolTip1.SetToolTip(Me.chkStation, "Check the box to apply this filter")
        Me.chkStation.UseVisualStyleBackColor = True
        '
        'cmdSetFilterStation
        '
        Me.cmdSetFilterStation.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdSetFilterStation.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdSetFilterStation.Location = New System.Drawing.Point(395, 107)
        Me.cmdSetFilterStation.Name = "cmdSetFilterStation"
        Me.cmdSetFilterStation.Size = New System.Drawing.Size(89, 26)
        Me.cmdSetFilterStation.TabIndex = 4
        Me.cmdSetFilterStation.TabStop = False
        Me.cmdSetFilterStation.Text = "Edit Filter"
        Me.cmdSetFilterStation.UseVisualStyleBackColor = True
        '
        'txtStation
        '
        Me.txtStation.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtStation.ForeColor = System.Drawing.SystemColors.ControlText
        Me.txtStation.Location = New System.Drawing.Point(159, 111)
        Me.txtStation.Name = "txtStation"
        Me.txtStation.ReadOnly = True
        Me.txtStation.Size = New System.Drawing.Size(218, 20)
        Me.txtStation.TabIndex = 2
        '
        'chkVehicle
        '
        Me.chkVehicle.AutoSize = True
        Me.chkVehicle.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkVehicle.Location = New System.Drawing.Point(18, 158)
        Me.chkVehicle.Name = "chkVehicle"
        Me.chkVehicle.Size = New System.Drawing.Size(88, 17)
        Me.chkVehicle.TabIndex = 5
        Me.chkVehicle.Text = "Vehicle Type"
        Me.ToolTip1.SetToolTip(Me.chkVehicle, "Check the box to apply this filter")
        Me.chkVehicle.UseVisualStyleBackColor = True
        '
        'chkDateOnAfter
        '
        Me.chkDateOnAfter.AutoSize = True
        Me.chkDateOnAfter.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkDateOnAfter.Location = New System.Drawing.Point(18, 198)
        Me.chkDateOnAfter.Name = "chkDateOnAfter"
        Me.chkDateOnAfter.Size = New System.Drawing.Size(77, 17)
        Me.chkDateOnAfter.TabIndex = 10
        Me.chkDateOnAfter.Text = "On or After"
        Me.ToolTip1.SetToolTip(Me.chkDateOnAfter, "Check the box to apply this filter")
        Me.chkDateOnAfter.UseVisualStyleBackColor = True
        '
        'chkDateBefore
        '
        Me.chkDateBefore.AutoSize = True
        Me.chkDateBefore.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkDateBefore.Location = New System.Drawing.Point(18, 237)
        Me.chkDateBefore.Name = "chkDateBefore"
        Me.chkDateBefore.Size = New System.Drawing.Size(57, 17)
        Me.chkDateBefore.TabIndex = 13
        Me.chkDateBefore.Text = "Before"
        Me.ToolTip1.SetToolTip(Me.chkDateBefore, "Check the box to apply this filter")
        Me.chkDateBefore.UseVisualStyleBackColor = True
        '
        'chkSpatial
        '
        Me.chkSpatial.AutoSize = True
        Me.chkSpatial.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkSpatial.Location = New System.Drawing.Point(14, 23)
        Me.chkSpatial.Name = "chkSpatial"
        Me.chkSpatial.Size = New System.Drawing.Size(87, 17)
        Me.chkSpatial.TabIndex = 18
        Me.chkSpatial.Text = "Spatial Mask"
        Me.ToolTip1.SetToolTip(Me.chkSpatial, "Check the box to apply this filter")
        Me.chkSpatial.UseVisualStyleBackColor = True
        '
        'chkLifeRisk
        '
        Me.chkLifeRisk.AutoSize = True
        Me.chkLifeRisk.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkLifeRisk.Location = New System.Drawing.Point(14, 67)
        Me.chkLifeRisk.Name = "chkLifeRisk"
        Me.chkLifeRisk.Size = New System.Drawing.Size(67, 17)
        Me.chkLifeRisk.TabIndex = 21
        Me.chkLifeRisk.Text = "Life Risk"
        Me.ToolTip1.SetToolTip(Me.chkLifeRisk, "Check the box to apply this filter")
        Me.chkLifeRisk.UseVisualStyleBackColor = True
        '
        'cmdSetFilterVehicle
        '
        Me.cmdSetFilterVehicle.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdSetFilterVehicle.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdSetFilterVehicle.Location = New System.Drawing.Point(395, 152)
        Me.cmdSetFilterVehicle.Name = "cmdSetFilterVehicle"
        Me.cmdSetFilterVehicle.Size = New System.Drawing.Size(89, 26)
        Me.cmdSetFilterVehicle.TabIndex = 4
        Me.cmdSetFilterVehicle.TabStop = False
        Me.cmdSetFilterVehicle.Text = "Edit Filter"
        Me.cmdSetFilterVehicle.UseVisualStyleBackColor = True
        '
        'txtVehicle
        '
        Me.txtVehicle.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtVehicle.ForeColor = System.Drawing.SystemColors.ControlText
        Me.txtVehicle.Location = New System.Drawing.Point(159, 156)
        Me.txtVehicle.Name = "txtVehicle"
        Me.txtVehicle.ReadOnly = True
        Me.txtVehicle.Size = New System.Drawing.Size(218, 20)
        Me.txtVehicle.TabIndex = 2
        '
        'cmdSetFilterIncidentOriginal
        '
        Me.cmdSetFilterIncidentOriginal.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdSetFilterIncidentOriginal.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdSetFilterIncidentOriginal.Location = New System.Drawing.Point(395, 19)
        Me.cmdSetFilterIncidentOriginal.Name = "cmdSetFilterIncidentOriginal"
        Me.cmdSetFilterIncidentOriginal.Size = New System.Drawing.Size(89, 26)
        Me.cmdSetFilterIncidentOriginal.TabIndex = 7
        Me.cmdSetFilterIncidentOriginal.TabStop = False
        Me.cmdSetFilterIncidentOriginal.Text = "Edit Filter"
        Me.cmdSetFilterIncidentOriginal.UseVisualStyleBackColor = True
        '
        'dtpOnAfter
        '
        Me.dtpOnAfter.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dtpOnAfter.Location = New System.Drawing.Point(159, 195)
        Me.dtpOnAfter.Name = "dtpOnAfter"
        Me.dtpOnAfter.Size = New System.Drawing.Size(218, 20)
        Me.dtpOnAfter.TabIndex = 14
        '
        'dtpBefore
        '
        Me.dtpBefore.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dtpBefore.Location = New System.Drawing.Point(159, 234)
        Me.dtpBefore.Name = "dtpBefore"
        Me.dtpBefore.Size = New System.Drawing.Size(218, 20)
        Me.dtpBefore.TabIndex = 15
        '
        'cmdCheck
        '
        Me.cmdCheck.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdCheck.Location = New System.Drawing.Point(16, 415)
        Me.cmdCheck.Name = "cmdCheck"
        Me.cmdCheck.Size = New System.Drawing.Size(90, 25)
        Me.cmdCheck.TabIndex = 16
        Me.cmdCheck.Text = "Check Filter"
        Me.cmdCheck.UseVisualStyleBackColor = True
        '
        'cmdSetSpatialFilter
        '
        Me.cmdSetSpatialFilter.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdSetSpatialFilter.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdSetSpatialFilter.Location = New System.Drawing.Point(391, 17)
        Me.cmdSetSpatialFilter.Name = "cmdSetSpatialFilter"
        Me.cmdSetSpatialFilter.Size = New System.Drawing.Size(90, 26)
        Me.cmdSetSpatialFilter.TabIndex = 19
        Me.cmdSetSpatialFilter.TabStop = False
        Me.cmdSetSpatialFilter.Text = "Set Mask"
        Me.cmdSetSpatialFilter.UseVisualStyleBackColor = True
        '
        'txtSpatial
        '
        Me.txtSpatial.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtSpatial.ForeColor = System.Drawing.SystemColors.ControlText
        Me.txtSpatial.Location = New System.Drawing.Point(154, 20)
        Me.txtSpatial.Name = "txtSpatial"
        Me.txtSpatial.ReadOnly = True
        Me.txtSpatial.Size = New System.Drawing.Size(219, 20)
        Me.txtSpatial.TabIndex = 17
        '
        'cmdSetFilterLifeRisk
        '
        Me.cmdSetFilterLifeRisk.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdSetFilterLifeRisk.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdSetFilterLifeRisk.Location = New System.Drawing.Point(391, 61)
        Me.cmdSetFilterLifeRisk.Name = "cmdSetFilterLifeRisk"
        Me.cmdSetFilterLifeRisk.Size = New System.Drawing.Size(90, 26)
        Me.cmdSetFilterLifeRisk.TabIndex = 22
        Me.cmdSetFilterLifeRisk.TabStop = False
        Me.cmdSetFilterLifeRisk.Text = "Set Life Risks"
        Me.cmdSetFilterLifeRisk.UseVisualStyleBackColor = True
        '
        'txtLifeRisk
        '
        Me.txtLifeRisk.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtLifeRisk.ForeColor = System.Drawing.SystemColors.ControlText
        Me.txtLifeRisk.Location = New System.Drawing.Point(154, 64)
        Me.txtLifeRisk.Name = "txtLifeRisk"
        Me.txtLifeRisk.ReadOnly = True
        Me.txtLifeRisk.Size = New System.Drawing.Size(219, 20)
        Me.txtLifeRisk.TabIndex = 20
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Controls.Add(Me.LabelLatest)
        Me.GroupBox1.Controls.Add(Me.LabelEarliest)
        Me.GroupBox1.Controls.Add(Me.dtpBefore)
        Me.GroupBox1.Controls.Add(Me.dtpOnAfter)
        Me.GroupBox1.Controls.Add(Me.chkDateBefore)
        Me.GroupBox1.Controls.Add(Me.chkDateOnAfter)
        Me.GroupBox1.Controls.Add(Me.cmdSetFilterIncidentOriginal)
        Me.GroupBox1.Controls.Add(Me.chkIncidentOriginal)
        Me.GroupBox1.Controls.Add(Me.chkStation)
        Me.GroupBox1.Controls.Add(Me.chkIncidentActual)
        Me.GroupBox1.Controls.Add(Me.chkVehicle)
        Me.GroupBox1.Controls.Add(Me.cmdSetFilterIncidentActual)
        Me.GroupBox1.Controls.Add(Me.txtIncidentActual)
        Me.GroupBox1.Controls.Add(Me.cmdSetFilterStation)
        Me.GroupBox1.Controls.Add(Me.txtIncidentOriginal)
        Me.GroupBox1.Controls.Add(Me.txtStation)
        Me.GroupBox1.Controls.Add(Me.cmdSetFilterVehicle)
        Me.GroupBox1.Controls.Add(Me.txtVehicle)
        Me.GroupBox1.ForeColor = System.Drawing.Color.Blue
        Me.GroupBox1.Location = New System.Drawing.Point(12, 12)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(501, 270)
        Me.GroupBox1.TabIndex = 23
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Dynamic Filters"
        '
        'LabelLatest
        '
        Me.LabelLatest.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelLatest.AutoSize = True
        Me.LabelLatest.Location = New System.Drawing.Point(392, 238)
        Me.LabelLatest.Name = "LabelLatest"
        Me.LabelLatest.Size = New System.Drawing.Size(36, 13)
        Me.LabelLatest.TabIndex = 17
        Me.LabelLatest.Text = "Latest"
        '
        'LabelEarliest
        '
        Me.LabelEarliest.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelEarliest.AutoSize = True
        Me.LabelEarliest.Location = New System.Drawing.Point(392, 199)
        Me.LabelEarliest.Name = "LabelEarliest"
        Me.LabelEarliest.Size = New System.Drawing.Size(41, 13)
        Me.LabelEarliest.TabIndex = 16
        Me.LabelEarliest.Text = "Earliest"
        '
        'GroupBox2
        '
        Me.GroupBox2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox2.Controls.Add(Me.cmdSetFilterLifeRisk)
        Me.GroupBox2.Controls.Add(Me.chkLifeRisk)
        Me.GroupBox2.Controls.Add(Me.txtLifeRisk)
        Me.GroupBox2.Controls.Add(Me.cmdSetSpatialFilter)
        Me.GroupBox2.Controls.Add(Me.chkSpatial)
        Me.GroupBox2.Controls.Add(Me.txtSpatial)
        Me.GroupBox2.ForeColor = System.Drawing.Color.Blue
        Me.GroupBox2.Location = New System.Drawing.Point(16, 298)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(497, 102)
        Me.GroupBox2.TabIndex = 24
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Static Masks"
        '
        'frmSetFilters
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.ClientSize = New System.Drawing.Size(525, 452)
        Me.ControlBox = False
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.cmdCheck)
        Me.Controls.Add(Me.cmdClose)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmSetFilters"
        Me.Text = "Set data filters"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents txtIncidentActual As System.Windows.Forms.TextBox
    Friend WithEvents txtIncidentOriginal As System.Windows.Forms.TextBox
    Friend WithEvents cmdSetFilterIncidentActual As System.Windows.Forms.Button
    Friend WithEvents cmdSetFilterStation As System.Windows.Forms.Button
    Friend WithEvents txtStation As System.Windows.Forms.TextBox
    Friend WithEvents chkStation As System.Windows.Forms.CheckBox
    Friend WithEvents chkIncidentActual As System.Windows.Forms.CheckBox
    Friend WithEvents chkIncidentOriginal As System.Windows.Forms.CheckBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents chkVehicle As System.Windows.Forms.CheckBox
    Friend WithEvents cmdSetFilterVehicle As System.Windows.Forms.Button
    Friend WithEvents txtVehicle As System.Windows.Forms.TextBox
    Friend WithEvents cmdSetFilterIncidentOriginal As System.Windows.Forms.Button
    Friend WithEvents chkDateOnAfter As System.Windows.Forms.CheckBox
    Friend WithEvents chkDateBefore As System.Windows.Forms.CheckBox
    Friend WithEvents dtpOnAfter As System.Windows.Forms.DateTimePicker
    Friend WithEvents dtpBefore As System.Windows.Forms.DateTimePicker
    Friend WithEvents cmdCheck As System.Windows.Forms.Button
    Friend WithEvents cmdSetSpatialFilter As System.Windows.Forms.Button
    Friend WithEvents chkSpatial As System.Windows.Forms.CheckBox
    Friend WithEvents txtSpatial As System.Windows.Forms.TextBox
    Friend WithEvents cmdSetFilterLifeRisk As System.Windows.Forms.Button
    Friend WithEvents chkLifeRisk As System.Windows.Forms.CheckBox
    Friend WithEvents txtLifeRisk As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents LabelLatest As System.Windows.Forms.Label
    Friend WithEvents LabelEarliest As System.Windows.Forms.Label
End Class
