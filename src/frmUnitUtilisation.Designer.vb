<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmUnitUtilisation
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmUnitUtilisation))
        Me.cmdClose = New System.Windows.Forms.Button
        Me.Label4 = New System.Windows.Forms.Label
        Me.txtSafetyMargin = New System.Windows.Forms.TextBox
        Me.rbCalcInstant = New System.Windows.Forms.RadioButton
        Me.rbCalcDuration = New System.Windows.Forms.RadioButton
        Me.Label2 = New System.Windows.Forms.Label
        Me.cbTable = New System.Windows.Forms.ComboBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.cbGranularity = New System.Windows.Forms.ComboBox
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog
        Me.CheckBoxVehicleInfo = New System.Windows.Forms.CheckBox
        Me.ButtonCompare = New System.Windows.Forms.Button
        Me.RadioButtonWeekdayGraphs = New System.Windows.Forms.RadioButton
        Me.RadioButtonStationCharts = New System.Windows.Forms.RadioButton
        Me.PanelWeekday = New System.Windows.Forms.Panel
        Me.chkCreateOverlays = New System.Windows.Forms.CheckBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.cmdCalculate = New System.Windows.Forms.Button
        Me.LabelExcelFileName = New System.Windows.Forms.Label
        Me.RadioButtonDayChart = New System.Windows.Forms.RadioButton
        Me.DateTimePickerDayChart = New System.Windows.Forms.DateTimePicker
        Me.CheckBoxNotMobilised = New System.Windows.Forms.CheckBox
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.PanelWeekday.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdClose
        '
        Me.cmdClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdClose.Location = New System.Drawing.Point(239, 344)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(81, 26)
        Me.cmdClose.TabIndex = 0
        Me.cmdClose.Text = "Close"
        Me.cmdClose.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(86, 95)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(93, 13)
        Me.Label4.TabIndex = 9
        Me.Label4.Text = "'Safety' Margin (%)"
        '
        'txtSafetyMargin
        '
        Me.txtSafetyMargin.Location = New System.Drawing.Point(185, 92)
        Me.txtSafetyMargin.Name = "txtSafetyMargin"
        Me.txtSafetyMargin.Size = New System.Drawing.Size(32, 20)
        Me.txtSafetyMargin.TabIndex = 8
        Me.txtSafetyMargin.TabStop = False
        '
        'rbCalcInstant
        '
        Me.rbCalcInstant.AutoSize = True
        Me.rbCalcInstant.Location = New System.Drawing.Point(64, 66)
        Me.rbCalcInstant.Name = "rbCalcInstant"
        Me.rbCalcInstant.Size = New System.Drawing.Size(153, 17)
        Me.rbCalcInstant.TabIndex = 5
        Me.rbCalcInstant.TabStop = True
        Me.rbCalcInstant.Text = "Calculation is instant-based"
        Me.rbCalcInstant.UseVisualStyleBackColor = True
        '
        'rbCalcDuration
        '
        Me.rbCalcDuration.AutoSize = True
        Me.rbCalcDuration.Location = New System.Drawing.Point(64, 42)
        Me.rbCalcDuration.Name = "rbCalcDuration"
        Me.rbCalcDuration.Size = New System.Drawing.Size(160, 17)
        Me.rbCalcDuration.TabIndex = 4
        Me.rbCalcDuration.TabStop = True
        Me.rbCalcDuration.Text = "Calculation is duration-based"
        Me.rbCalcDuration.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(7, 14)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(0, 13)
        Me.Label2.TabIndex = 5
        '
        'cbTable
        '
        Me.cbTable.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbTable.FormattingEnabled = True
        Me.cbTable.Location = New System.Drawing.Point(46, 13)
        Me.cbTable.Name = "cbTable"
        Me.cbTable.Size = New System.Drawing.Size(276, 21)
        Me.cbTable.TabIndex = 2
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(1, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(60, 13)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "Granularity:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cbGranularity
        '
        Me.cbGranularity.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbGranularity.FormattingEnabled = True
        Me.cbGranularity.Items.AddRange(New Object() {"1 minute (10,080 queries)", "5 minutes (2016 queries)", "10 minutes (1008 queries)", "15 minutes (672 queries)", "20 minutes (504 queries)", "30 minutes (336 queries)", "1 hour (168 queries)"})
        Me.cbGranularity.Location = New System.Drawing.Point(64, 6)
        Me.cbGranularity.Name = "cbGranularity"
        Me.cbGranularity.Size = New System.Drawing.Size(150, 21)
        Me.cbGranularity.TabIndex = 3
        '
        'CheckBoxVehicleInfo
        '
        Me.CheckBoxVehicleInfo.AutoSize = True
        Me.CheckBoxVehicleInfo.Location = New System.Drawing.Point(73, 228)
        Me.CheckBoxVehicleInfo.Name = "CheckBoxVehicleInfo"
        Me.CheckBoxVehicleInfo.Size = New System.Drawing.Size(152, 17)
        Me.CheckBoxVehicleInfo.TabIndex = 6
        Me.CheckBoxVehicleInfo.Text = "Include vehicle information"
        Me.CheckBoxVehicleInfo.UseVisualStyleBackColor = True
        '
        'ButtonCompare
        '
        Me.ButtonCompare.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ButtonCompare.Location = New System.Drawing.Point(16, 344)
        Me.ButtonCompare.Name = "ButtonCompare"
        Me.ButtonCompare.Size = New System.Drawing.Size(72, 26)
        Me.ButtonCompare.TabIndex = 32
        Me.ButtonCompare.Text = "Compare"
        Me.ButtonCompare.UseVisualStyleBackColor = True
        '
        'RadioButtonWeekdayGraphs
        '
        Me.RadioButtonWeekdayGraphs.AutoSize = True
        Me.RadioButtonWeekdayGraphs.Location = New System.Drawing.Point(46, 42)
        Me.RadioButtonWeekdayGraphs.Name = "RadioButtonWeekdayGraphs"
        Me.RadioButtonWeekdayGraphs.Size = New System.Drawing.Size(108, 17)
        Me.RadioButtonWeekdayGraphs.TabIndex = 0
        Me.RadioButtonWeekdayGraphs.TabStop = True
        Me.RadioButtonWeekdayGraphs.Text = "Weekday Graphs"
        Me.RadioButtonWeekdayGraphs.UseVisualStyleBackColor = True
        '
        'RadioButtonStationCharts
        '
        Me.RadioButtonStationCharts.AutoSize = True
        Me.RadioButtonStationCharts.Location = New System.Drawing.Point(46, 205)
        Me.RadioButtonStationCharts.Name = "RadioButtonStationCharts"
        Me.RadioButtonStationCharts.Size = New System.Drawing.Size(91, 17)
        Me.RadioButtonStationCharts.TabIndex = 34
        Me.RadioButtonStationCharts.TabStop = True
        Me.RadioButtonStationCharts.Text = "Station Charts"
        Me.RadioButtonStationCharts.UseVisualStyleBackColor = True
        '
        'PanelWeekday
        '
        Me.PanelWeekday.Controls.Add(Me.chkCreateOverlays)
        Me.PanelWeekday.Controls.Add(Me.Label4)
        Me.PanelWeekday.Controls.Add(Me.txtSafetyMargin)
        Me.PanelWeekday.Controls.Add(Me.cbGranularity)
        Me.PanelWeekday.Controls.Add(Me.rbCalcInstant)
        Me.PanelWeekday.Controls.Add(Me.Label1)
        Me.PanelWeekday.Controls.Add(Me.rbCalcDuration)
        Me.PanelWeekday.Controls.Add(Me.Label2)
        Me.PanelWeekday.Location = New System.Drawing.Point(69, 62)
        Me.PanelWeekday.Name = "PanelWeekday"
        Me.PanelWeekday.Size = New System.Drawing.Size(235, 140)
        Me.PanelWeekday.TabIndex = 35
        '
        'chkCreateOverlays
        '
        Me.chkCreateOverlays.AutoSize = True
        Me.chkCreateOverlays.Location = New System.Drawing.Point(64, 115)
        Me.chkCreateOverlays.Name = "chkCreateOverlays"
        Me.chkCreateOverlays.Size = New System.Drawing.Size(164, 17)
        Me.chkCreateOverlays.TabIndex = 10
        Me.chkCreateOverlays.Text = "Create an overlay for theming"
        Me.chkCreateOverlays.UseVisualStyleBackColor = True
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(6, 16)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(37, 13)
        Me.Label5.TabIndex = 37
        Me.Label5.Text = "Table:"
        '
        'cmdCalculate
        '
        Me.cmdCalculate.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCalculate.Location = New System.Drawing.Point(131, 344)
        Me.cmdCalculate.Name = "cmdCalculate"
        Me.cmdCalculate.Size = New System.Drawing.Size(95, 26)
        Me.cmdCalculate.TabIndex = 38
        Me.cmdCalculate.Text = "Calculate"
        Me.cmdCalculate.UseVisualStyleBackColor = True
        '
        'LabelExcelFileName
        '
        Me.LabelExcelFileName.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.LabelExcelFileName.AutoSize = True
        Me.LabelExcelFileName.ForeColor = System.Drawing.Color.Blue
        Me.LabelExcelFileName.Location = New System.Drawing.Point(13, 325)
        Me.LabelExcelFileName.Name = "LabelExcelFileName"
        Me.LabelExcelFileName.Size = New System.Drawing.Size(83, 13)
        Me.LabelExcelFileName.TabIndex = 39
        Me.LabelExcelFileName.Text = "Excel File Name"
        Me.LabelExcelFileName.Visible = False
        '
        'RadioButtonDayChart
        '
        Me.RadioButtonDayChart.AutoSize = True
        Me.RadioButtonDayChart.Location = New System.Drawing.Point(46, 252)
        Me.RadioButtonDayChart.Name = "RadioButtonDayChart"
        Me.RadioButtonDayChart.Size = New System.Drawing.Size(72, 17)
        Me.RadioButtonDayChart.TabIndex = 40
        Me.RadioButtonDayChart.TabStop = True
        Me.RadioButtonDayChart.Text = "Day Chart"
        Me.RadioButtonDayChart.UseVisualStyleBackColor = True
        '
        'DateTimePickerDayChart
        '
        Me.DateTimePickerDayChart.Location = New System.Drawing.Point(69, 276)
        Me.DateTimePickerDayChart.Name = "DateTimePickerDayChart"
        Me.DateTimePickerDayChart.Size = New System.Drawing.Size(131, 20)
        Me.DateTimePickerDayChart.TabIndex = 41
        '
        'CheckBoxNotMobilised
        '
        Me.CheckBoxNotMobilised.AutoSize = True
        Me.CheckBoxNotMobilised.Location = New System.Drawing.Point(69, 302)
        Me.CheckBoxNotMobilised.Name = "CheckBoxNotMobilised"
        Me.CheckBoxNotMobilised.Size = New System.Drawing.Size(244, 17)
        Me.CheckBoxNotMobilised.TabIndex = 42
        Me.CheckBoxNotMobilised.Text = "Include appliances which were NOT mobilised"
        Me.CheckBoxNotMobilised.UseVisualStyleBackColor = True
        '
        'frmUnitUtilisation
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(332, 382)
        Me.ControlBox = False
        Me.Controls.Add(Me.CheckBoxNotMobilised)
        Me.Controls.Add(Me.DateTimePickerDayChart)
        Me.Controls.Add(Me.RadioButtonDayChart)
        Me.Controls.Add(Me.LabelExcelFileName)
        Me.Controls.Add(Me.CheckBoxVehicleInfo)
        Me.Controls.Add(Me.cmdCalculate)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.cbTable)
        Me.Controls.Add(Me.PanelWeekday)
        Me.Controls.Add(Me.RadioButtonStationCharts)
        Me.Controls.Add(Me.RadioButtonWeekdayGraphs)
        Me.Controls.Add(Me.ButtonCompare)
        Me.Controls.Add(Me.cmdClose)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmUnitUtilisation"
        Me.Text = "Unit Utilisation"
        Me.PanelWeekday.ResumeLayout(False)
        Me.PanelWeekday.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cbGranularity As System.Windows.Forms.ComboBox
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cbTable As System.Windows.Forms.ComboBox
    Friend WithEvents rbCalcInstant As System.Windows.Forms.RadioButton
    Friend WithEvents rbCalcDuration As System.Windows.Forms.RadioButton
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtSafetyMargin As System.Windows.Forms.TextBox
    Friend WithEvents ButtonCompare As System.Windows.Forms.Button
    Friend WithEvents CheckBoxVehicleInfo As System.Windows.Forms.CheckBox
    Friend WithEvents RadioButtonWeekdayGraphs As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButtonStationCharts As System.Windows.Forms.RadioButton
    Friend WithEvents PanelWeekday As System.Windows.Forms.Panel
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents cmdCalculate As System.Windows.Forms.Button
    Friend WithEvents chkCreateOverlays As System.Windows.Forms.CheckBox
    Friend WithEvents LabelExcelFileName As System.Windows.Forms.Label
    Friend WithEvents RadioButtonDayChart As System.Windows.Forms.RadioButton
    Friend WithEvents DateTimePickerDayChart As System.Windows.Forms.DateTimePicker
    Friend WithEvents CheckBoxNotMobilised As System.Windows.Forms.CheckBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
End Class
