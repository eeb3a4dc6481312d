<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmIncidentsAndStations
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmIncidentsAndStations))
        Me.CheckBoxSpider = New System.Windows.Forms.CheckBox
        Me.LabelTableName = New System.Windows.Forms.Label
        Me.cbTable = New System.Windows.Forms.ComboBox
        Me.cmdClose = New System.Windows.Forms.Button
        Me.RadioButtonStationGrounds = New System.Windows.Forms.RadioButton
        Me.RadioButtonRespondingStations = New System.Windows.Forms.RadioButton
        Me.cmdCalculate = New System.Windows.Forms.Button
        Me.LabelExcelFileName = New System.Windows.Forms.Label
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.SuspendLayout()
        '
        'CheckBoxSpider
        '
        Me.CheckBoxSpider.AutoSize = True
        Me.CheckBoxSpider.Location = New System.Drawing.Point(82, 112)
        Me.CheckBoxSpider.Name = "CheckBoxSpider"
        Me.CheckBoxSpider.Size = New System.Drawing.Size(148, 17)
        Me.CheckBoxSpider.TabIndex = 3
        Me.CheckBoxSpider.Text = "Create spider visualisation"
        Me.CheckBoxSpider.UseVisualStyleBackColor = True
        '
        'LabelTableName
        '
        Me.LabelTableName.AutoSize = True
        Me.LabelTableName.Location = New System.Drawing.Point(39, 82)
        Me.LabelTableName.Name = "LabelTableName"
        Me.LabelTableName.Size = New System.Drawing.Size(37, 13)
        Me.LabelTableName.TabIndex = 7
        Me.LabelTableName.Text = "Table:"
        '
        'cbTable
        '
        Me.cbTable.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbTable.FormattingEnabled = True
        Me.cbTable.Location = New System.Drawing.Point(82, 79)
        Me.cbTable.Name = "cbTable"
        Me.cbTable.Size = New System.Drawing.Size(270, 21)
        Me.cbTable.TabIndex = 2
        '
        'cmdClose
        '
        Me.cmdClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdClose.Location = New System.Drawing.Point(328, 152)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(84, 26)
        Me.cmdClose.TabIndex = 5
        Me.cmdClose.Text = "Close"
        Me.cmdClose.UseVisualStyleBackColor = True
        '
        'RadioButtonStationGrounds
        '
        Me.RadioButtonStationGrounds.AutoSize = True
        Me.RadioButtonStationGrounds.Location = New System.Drawing.Point(21, 21)
        Me.RadioButtonStationGrounds.Name = "RadioButtonStationGrounds"
        Me.RadioButtonStationGrounds.Size = New System.Drawing.Size(385, 17)
        Me.RadioButtonStationGrounds.TabIndex = 0
        Me.RadioButtonStationGrounds.TabStop = True
        Me.RadioButtonStationGrounds.Text = "Show allocation of incidents to stations in the historic data  (Station Grounds)"
        Me.RadioButtonStationGrounds.UseVisualStyleBackColor = True
        '
        'RadioButtonRespondingStations
        '
        Me.RadioButtonRespondingStations.AutoSize = True
        Me.RadioButtonRespondingStations.Location = New System.Drawing.Point(21, 54)
        Me.RadioButtonRespondingStations.Name = "RadioButtonRespondingStations"
        Me.RadioButtonRespondingStations.Size = New System.Drawing.Size(203, 17)
        Me.RadioButtonRespondingStations.TabIndex = 1
        Me.RadioButtonRespondingStations.TabStop = True
        Me.RadioButtonRespondingStations.Text = "Show stations responding to incidents"
        Me.RadioButtonRespondingStations.UseVisualStyleBackColor = True
        '
        'cmdCalculate
        '
        Me.cmdCalculate.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCalculate.Location = New System.Drawing.Point(227, 152)
        Me.cmdCalculate.Name = "cmdCalculate"
        Me.cmdCalculate.Size = New System.Drawing.Size(95, 26)
        Me.cmdCalculate.TabIndex = 4
        Me.cmdCalculate.Text = "Calculate"
        Me.cmdCalculate.UseVisualStyleBackColor = True
        '
        'LabelExcelFileName
        '
        Me.LabelExcelFileName.AutoSize = True
        Me.LabelExcelFileName.ForeColor = System.Drawing.Color.Blue
        Me.LabelExcelFileName.Location = New System.Drawing.Point(79, 135)
        Me.LabelExcelFileName.Name = "LabelExcelFileName"
        Me.LabelExcelFileName.Size = New System.Drawing.Size(83, 13)
        Me.LabelExcelFileName.TabIndex = 33
        Me.LabelExcelFileName.Text = "Excel File Name"
        Me.LabelExcelFileName.Visible = False
        '
        'frmIncidentsAndStations
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(424, 190)
        Me.ControlBox = False
        Me.Controls.Add(Me.LabelExcelFileName)
        Me.Controls.Add(Me.CheckBoxSpider)
        Me.Controls.Add(Me.cmdCalculate)
        Me.Controls.Add(Me.LabelTableName)
        Me.Controls.Add(Me.RadioButtonRespondingStations)
        Me.Controls.Add(Me.RadioButtonStationGrounds)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.cbTable)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmIncidentsAndStations"
        Me.RightToLeftLayout = True
        Me.Text = "Incidents and Stations"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents LabelTableName As System.Windows.Forms.Label
    Friend WithEvents cbTable As System.Windows.Forms.ComboBox
    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents CheckBoxSpider As System.Windows.Forms.CheckBox
    Friend WithEvents RadioButtonStationGrounds As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButtonRespondingStations As System.Windows.Forms.RadioButton
    Friend WithEvents cmdCalculate As System.Windows.Forms.Button
    Friend WithEvents LabelExcelFileName As System.Windows.Forms.Label
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
End Class
