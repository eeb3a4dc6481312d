<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAttendance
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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAttendance))
        Me.cmdClose = New System.Windows.Forms.Button
        Me.cmdCalculate = New System.Windows.Forms.Button
        Me.Label2 = New System.Windows.Forms.Label
        Me.cbTable = New System.Windows.Forms.ComboBox
        Me.rbStandard = New System.Windows.Forms.RadioButton
        Me.rbIncidentType = New System.Windows.Forms.RadioButton
        Me.rbLifeRisk = New System.Windows.Forms.RadioButton
        Me.chkCreateOverlay = New System.Windows.Forms.CheckBox
        Me.PanelCategoryBasedAnalysis = New System.Windows.Forms.Panel
        Me.LabelCoalesce = New System.Windows.Forms.Label
        Me.RadioButtonCalloutTargets = New System.Windows.Forms.RadioButton
        Me.ComboBoxIncidentStart = New System.Windows.Forms.ComboBox
        Me.RadioButtonIncidentTargets = New System.Windows.Forms.RadioButton
        Me.CheckBoxKdeHotSpotFailures = New System.Windows.Forms.CheckBox
        Me.CheckBoxKdeHotSpot = New System.Windows.Forms.CheckBox
        Me.CheckBoxAppliance = New System.Windows.Forms.CheckBox
        Me.CheckBoxVehicleClass = New System.Windows.Forms.CheckBox
        Me.CheckBoxStation = New System.Windows.Forms.CheckBox
        Me.CheckBoxBrigade = New System.Windows.Forms.CheckBox
        Me.LabelCalloutTargets = New System.Windows.Forms.Label
        Me.ButtonCompare = New System.Windows.Forms.Button
        Me.LabelExcelFileName = New System.Windows.Forms.Label
        Me.CheckBoxIgnoreLag = New System.Windows.Forms.CheckBox
        Me.TextBoxLag = New System.Windows.Forms.TextBox
        Me.LabelLagHours = New System.Windows.Forms.Label
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.PanelCategoryBasedAnalysis.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdClose
        '
        Me.cmdClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdClose.Location = New System.Drawing.Point(248, 400)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(72, 26)
        Me.cmdClose.TabIndex = 11
        Me.cmdClose.Text = "Close"
        Me.cmdClose.UseVisualStyleBackColor = True
        '
        'cmdCalculate
        '
        Me.cmdCalculate.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCalculate.Location = New System.Drawing.Point(147, 400)
        Me.cmdCalculate.Name = "cmdCalculate"
        Me.cmdCalculate.Size = New System.Drawing.Size(95, 26)
        Me.cmdCalculate.TabIndex = 14
        Me.cmdCalculate.Text = "Calculate"
        Me.cmdCalculate.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(6, 16)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(37, 13)
        Me.Label2.TabIndex = 13
        Me.Label2.Text = "Table:"
        '
        'cbTable
        '
        Me.cbTable.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbTable.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbTable.FormattingEnabled = True
        Me.cbTable.Location = New System.Drawing.Point(47, 13)
        Me.cbTable.Name = "cbTable"
        Me.cbTable.Size = New System.Drawing.Size(273, 21)
        Me.cbTable.TabIndex = 12
        '
        'rbStandard
        '
        Me.rbStandard.AutoSize = True
        Me.rbStandard.Location = New System.Drawing.Point(47, 41)
        Me.rbStandard.Name = "rbStandard"
        Me.rbStandard.Size = New System.Drawing.Size(109, 17)
        Me.rbStandard.TabIndex = 26
        Me.rbStandard.TabStop = True
        Me.rbStandard.Text = "Standard Analysis"
        Me.rbStandard.UseVisualStyleBackColor = True
        '
        'rbIncidentType
        '
        Me.rbIncidentType.AutoSize = True
        Me.rbIncidentType.Location = New System.Drawing.Point(47, 86)
        Me.rbIncidentType.Name = "rbIncidentType"
        Me.rbIncidentType.Size = New System.Drawing.Size(236, 17)
        Me.rbIncidentType.TabIndex = 27
        Me.rbIncidentType.TabStop = True
        Me.rbIncidentType.Text = "Against Incident Category Response Targets"
        Me.rbIncidentType.UseVisualStyleBackColor = True
        '
        'rbLifeRisk
        '
        Me.rbLifeRisk.AutoSize = True
        Me.rbLifeRisk.Location = New System.Drawing.Point(47, 109)
        Me.rbLifeRisk.Name = "rbLifeRisk"
        Me.rbLifeRisk.Size = New System.Drawing.Size(194, 17)
        Me.rbLifeRisk.TabIndex = 28
        Me.rbLifeRisk.TabStop = True
        Me.rbLifeRisk.Text = "Against Life Risk Response Targets"
        Me.rbLifeRisk.UseVisualStyleBackColor = True
        '
        'chkCreateOverlay
        '
        Me.chkCreateOverlay.AutoSize = True
        Me.chkCreateOverlay.Location = New System.Drawing.Point(33, 191)
        Me.chkCreateOverlay.Name = "chkCreateOverlay"
        Me.chkCreateOverlay.Size = New System.Drawing.Size(254, 17)
        Me.chkCreateOverlay.TabIndex = 29
        Me.chkCreateOverlay.Text = "Create overlay of Response Target Performance"
        Me.chkCreateOverlay.UseVisualStyleBackColor = True
        '
        'PanelCategoryBasedAnalysis
        '
        Me.PanelCategoryBasedAnalysis.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PanelCategoryBasedAnalysis.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PanelCategoryBasedAnalysis.Controls.Add(Me.LabelCoalesce)
        Me.PanelCategoryBasedAnalysis.Controls.Add(Me.RadioButtonCalloutTargets)
        Me.PanelCategoryBasedAnalysis.Controls.Add(Me.ComboBoxIncidentStart)
        Me.PanelCategoryBasedAnalysis.Controls.Add(Me.RadioButtonIncidentTargets)
        Me.PanelCategoryBasedAnalysis.Controls.Add(Me.CheckBoxKdeHotSpotFailures)
        Me.PanelCategoryBasedAnalysis.Controls.Add(Me.CheckBoxKdeHotSpot)
        Me.PanelCategoryBasedAnalysis.Controls.Add(Me.CheckBoxAppliance)
        Me.PanelCategoryBasedAnalysis.Controls.Add(Me.CheckBoxVehicleClass)
        Me.PanelCategoryBasedAnalysis.Controls.Add(Me.CheckBoxStation)
        Me.PanelCategoryBasedAnalysis.Controls.Add(Me.CheckBoxBrigade)
        Me.PanelCategoryBasedAnalysis.Controls.Add(Me.LabelCalloutTargets)
        Me.PanelCategoryBasedAnalysis.Controls.Add(Me.chkCreateOverlay)
        Me.PanelCategoryBasedAnalysis.Location = New System.Drawing.Point(13, 132)
        Me.PanelCategoryBasedAnalysis.Name = "PanelCategoryBasedAnalysis"
        Me.PanelCategoryBasedAnalysis.Size = New System.Drawing.Size(307, 259)
        Me.PanelCategoryBasedAnalysis.TabIndex = 30
        '
        'LabelCoalesce
        '
        Me.LabelCoalesce.AutoSize = True
        Me.LabelCoalesce.Location = New System.Drawing.Point(55, 34)
        Me.LabelCoalesce.Name = "LabelCoalesce"
        Me.LabelCoalesce.Size = New System.Drawing.Size(46, 13)
        Me.LabelCoalesce.TabIndex = 40
        Me.LabelCoalesce.Text = "Base on"
        '
        'RadioButtonCalloutTargets
        '
        Me.RadioButtonCalloutTargets.AutoSize = True
        Me.RadioButtonCalloutTargets.Location = New System.Drawing.Point(33, 58)
        Me.RadioButtonCalloutTargets.Name = "RadioButtonCalloutTargets"
        Me.RadioButtonCalloutTargets.Size = New System.Drawing.Size(191, 17)
        Me.RadioButtonCalloutTargets.TabIndex = 39
        Me.RadioButtonCalloutTargets.TabStop = True
        Me.RadioButtonCalloutTargets.Text = "Apply targets to callouts individually"
        Me.RadioButtonCalloutTargets.UseVisualStyleBackColor = True
        '
        'ComboBoxIncidentStart
        '
        Me.ComboBoxIncidentStart.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxIncidentStart.FormattingEnabled = True
        Me.ComboBoxIncidentStart.Items.AddRange(New Object() {"Incident start time", "Time of earliest appliance assigned", "Time actual appliance assigned"})
        Me.ComboBoxIncidentStart.Location = New System.Drawing.Point(106, 31)
        Me.ComboBoxIncidentStart.Name = "ComboBoxIncidentStart"
        Me.ComboBoxIncidentStart.Size = New System.Drawing.Size(191, 21)
        Me.ComboBoxIncidentStart.TabIndex = 38
        '
        'RadioButtonIncidentTargets
        '
        Me.RadioButtonIncidentTargets.AutoSize = True
        Me.RadioButtonIncidentTargets.Location = New System.Drawing.Point(33, 8)
        Me.RadioButtonIncidentTargets.Name = "RadioButtonIncidentTargets"
        Me.RadioButtonIncidentTargets.Size = New System.Drawing.Size(210, 17)
        Me.RadioButtonIncidentTargets.TabIndex = 37
        Me.RadioButtonIncidentTargets.TabStop = True
        Me.RadioButtonIncidentTargets.Text = "Coalesce targets and apply to incidents"
        Me.RadioButtonIncidentTargets.UseVisualStyleBackColor = True
        '
        'CheckBoxKdeHotSpotFailures
        '
        Me.CheckBoxKdeHotSpotFailures.AutoSize = True
        Me.CheckBoxKdeHotSpotFailures.Enabled = False
        Me.CheckBoxKdeHotSpotFailures.Location = New System.Drawing.Point(79, 236)
        Me.CheckBoxKdeHotSpotFailures.Name = "CheckBoxKdeHotSpotFailures"
        Me.CheckBoxKdeHotSpotFailures.Size = New System.Drawing.Size(204, 17)
        Me.CheckBoxKdeHotSpotFailures.TabIndex = 36
        Me.CheckBoxKdeHotSpotFailures.Text = "...and KDE hot spot overlay of failures"
        Me.CheckBoxKdeHotSpotFailures.UseVisualStyleBackColor = True
        '
        'CheckBoxKdeHotSpot
        '
        Me.CheckBoxKdeHotSpot.AutoSize = True
        Me.CheckBoxKdeHotSpot.Enabled = False
        Me.CheckBoxKdeHotSpot.Location = New System.Drawing.Point(79, 213)
        Me.CheckBoxKdeHotSpot.Name = "CheckBoxKdeHotSpot"
        Me.CheckBoxKdeHotSpot.Size = New System.Drawing.Size(204, 17)
        Me.CheckBoxKdeHotSpot.TabIndex = 35
        Me.CheckBoxKdeHotSpot.Text = "...and KDE hot spot overlay of passes"
        Me.CheckBoxKdeHotSpot.UseVisualStyleBackColor = True
        '
        'CheckBoxAppliance
        '
        Me.CheckBoxAppliance.AutoSize = True
        Me.CheckBoxAppliance.Location = New System.Drawing.Point(79, 168)
        Me.CheckBoxAppliance.Name = "CheckBoxAppliance"
        Me.CheckBoxAppliance.Size = New System.Drawing.Size(121, 17)
        Me.CheckBoxAppliance.TabIndex = 34
        Me.CheckBoxAppliance.Text = "Individual Appliance"
        Me.CheckBoxAppliance.UseVisualStyleBackColor = True
        '
        'CheckBoxVehicleClass
        '
        Me.CheckBoxVehicleClass.AutoSize = True
        Me.CheckBoxVehicleClass.Location = New System.Drawing.Point(79, 145)
        Me.CheckBoxVehicleClass.Name = "CheckBoxVehicleClass"
        Me.CheckBoxVehicleClass.Size = New System.Drawing.Size(89, 17)
        Me.CheckBoxVehicleClass.TabIndex = 33
        Me.CheckBoxVehicleClass.Text = "Vehicle Class"
        Me.CheckBoxVehicleClass.UseVisualStyleBackColor = True
        '
        'CheckBoxStation
        '
        Me.CheckBoxStation.AutoSize = True
        Me.CheckBoxStation.Location = New System.Drawing.Point(79, 122)
        Me.CheckBoxStation.Name = "CheckBoxStation"
        Me.CheckBoxStation.Size = New System.Drawing.Size(59, 17)
        Me.CheckBoxStation.TabIndex = 32
        Me.CheckBoxStation.Text = "Station"
        Me.CheckBoxStation.UseVisualStyleBackColor = True
        '
        'CheckBoxBrigade
        '
        Me.CheckBoxBrigade.AutoSize = True
        Me.CheckBoxBrigade.Location = New System.Drawing.Point(79, 99)
        Me.CheckBoxBrigade.Name = "CheckBoxBrigade"
        Me.CheckBoxBrigade.Size = New System.Drawing.Size(62, 17)
        Me.CheckBoxBrigade.TabIndex = 31
        Me.CheckBoxBrigade.Text = "Brigade"
        Me.CheckBoxBrigade.UseVisualStyleBackColor = True
        '
        'LabelCalloutTargets
        '
        Me.LabelCalloutTargets.AutoSize = True
        Me.LabelCalloutTargets.Location = New System.Drawing.Point(55, 81)
        Me.LabelCalloutTargets.Name = "LabelCalloutTargets"
        Me.LabelCalloutTargets.Size = New System.Drawing.Size(192, 13)
        Me.LabelCalloutTargets.TabIndex = 30
        Me.LabelCalloutTargets.Text = "In the spreadsheet, include analysis by:"
        '
        'ButtonCompare
        '
        Me.ButtonCompare.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ButtonCompare.Location = New System.Drawing.Point(13, 400)
        Me.ButtonCompare.Name = "ButtonCompare"
        Me.ButtonCompare.Size = New System.Drawing.Size(72, 26)
        Me.ButtonCompare.TabIndex = 31
        Me.ButtonCompare.Text = "Compare"
        Me.ButtonCompare.UseVisualStyleBackColor = True
        '
        'LabelExcelFileName
        '
        Me.LabelExcelFileName.AutoSize = True
        Me.LabelExcelFileName.ForeColor = System.Drawing.Color.Blue
        Me.LabelExcelFileName.Location = New System.Drawing.Point(237, 43)
        Me.LabelExcelFileName.Name = "LabelExcelFileName"
        Me.LabelExcelFileName.Size = New System.Drawing.Size(83, 13)
        Me.LabelExcelFileName.TabIndex = 32
        Me.LabelExcelFileName.Text = "Excel File Name"
        Me.LabelExcelFileName.Visible = False
        '
        'CheckBoxIgnoreLag
        '
        Me.CheckBoxIgnoreLag.AutoSize = True
        Me.CheckBoxIgnoreLag.Enabled = False
        Me.CheckBoxIgnoreLag.Location = New System.Drawing.Point(68, 64)
        Me.CheckBoxIgnoreLag.Name = "CheckBoxIgnoreLag"
        Me.CheckBoxIgnoreLag.Size = New System.Drawing.Size(160, 17)
        Me.CheckBoxIgnoreLag.TabIndex = 33
        Me.CheckBoxIgnoreLag.Text = "Ignore 2nd appliance if lag >"
        Me.CheckBoxIgnoreLag.UseVisualStyleBackColor = True
        '
        'TextBoxLag
        '
        Me.TextBoxLag.Enabled = False
        Me.TextBoxLag.Location = New System.Drawing.Point(232, 62)
        Me.TextBoxLag.Name = "TextBoxLag"
        Me.TextBoxLag.Size = New System.Drawing.Size(25, 20)
        Me.TextBoxLag.TabIndex = 34
        '
        'LabelLagHours
        '
        Me.LabelLagHours.AutoSize = True
        Me.LabelLagHours.Enabled = False
        Me.LabelLagHours.Location = New System.Drawing.Point(263, 65)
        Me.LabelLagHours.Name = "LabelLagHours"
        Me.LabelLagHours.Size = New System.Drawing.Size(33, 13)
        Me.LabelLagHours.TabIndex = 35
        Me.LabelLagHours.Text = "hours"
        '
        'frmAttendance
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(332, 438)
        Me.ControlBox = False
        Me.Controls.Add(Me.LabelLagHours)
        Me.Controls.Add(Me.TextBoxLag)
        Me.Controls.Add(Me.CheckBoxIgnoreLag)
        Me.Controls.Add(Me.LabelExcelFileName)
        Me.Controls.Add(Me.ButtonCompare)
        Me.Controls.Add(Me.PanelCategoryBasedAnalysis)
        Me.Controls.Add(Me.rbLifeRisk)
        Me.Controls.Add(Me.rbIncidentType)
        Me.Controls.Add(Me.rbStandard)
        Me.Controls.Add(Me.cmdCalculate)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.cbTable)
        Me.Controls.Add(Me.cmdClose)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmAttendance"
        Me.Text = "Attendance"
        Me.PanelCategoryBasedAnalysis.ResumeLayout(False)
        Me.PanelCategoryBasedAnalysis.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents cmdCalculate As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cbTable As System.Windows.Forms.ComboBox
    Friend WithEvents rbStandard As System.Windows.Forms.RadioButton
    Friend WithEvents rbIncidentType As System.Windows.Forms.RadioButton
    Friend WithEvents rbLifeRisk As System.Windows.Forms.RadioButton
    Friend WithEvents chkCreateOverlay As System.Windows.Forms.CheckBox
    Friend WithEvents PanelCategoryBasedAnalysis As System.Windows.Forms.Panel
    Friend WithEvents CheckBoxAppliance As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxVehicleClass As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxStation As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxBrigade As System.Windows.Forms.CheckBox
    Friend WithEvents LabelCalloutTargets As System.Windows.Forms.Label
    Friend WithEvents CheckBoxKdeHotSpot As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxKdeHotSpotFailures As System.Windows.Forms.CheckBox
    Friend WithEvents ButtonCompare As System.Windows.Forms.Button
    Friend WithEvents RadioButtonCalloutTargets As System.Windows.Forms.RadioButton
    Friend WithEvents ComboBoxIncidentStart As System.Windows.Forms.ComboBox
    Friend WithEvents RadioButtonIncidentTargets As System.Windows.Forms.RadioButton
    Friend WithEvents LabelCoalesce As System.Windows.Forms.Label
    Friend WithEvents LabelExcelFileName As System.Windows.Forms.Label
    Friend WithEvents CheckBoxIgnoreLag As System.Windows.Forms.CheckBox
    Friend WithEvents TextBoxLag As System.Windows.Forms.TextBox
    Friend WithEvents LabelLagHours As System.Windows.Forms.Label
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
End Class
