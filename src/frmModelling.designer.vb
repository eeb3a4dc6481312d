<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmModelling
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmModelling))
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txtRSName = New System.Windows.Forms.TextBox()
        Me.cmdOptions = New System.Windows.Forms.Button()
        Me.cmdModelTurnout = New System.Windows.Forms.Button()
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.GroupBoxLogAppliances = New System.Windows.Forms.GroupBox()
        Me.CheckBoxLogAfter = New System.Windows.Forms.CheckBox()
        Me.CheckBoxLogBefore = New System.Windows.Forms.CheckBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TextBoxIncidentNo = New System.Windows.Forms.TextBox()
        Me.PanelDeploymentRules = New System.Windows.Forms.Panel()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.ComboBoxDeploymentRules = New System.Windows.Forms.ComboBox()
        Me.CheckBoxEnforceDeployment = New System.Windows.Forms.CheckBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cbStationTables = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.cbRSTables = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.cbARTables = New System.Windows.Forms.ComboBox()
        Me.RadioButtonFavourClass = New System.Windows.Forms.RadioButton()
        Me.RadioButtonFavourStation = New System.Windows.Forms.RadioButton()
        Me.LinkLabelAuditFile = New System.Windows.Forms.LinkLabel()
        Me.CheckBoxIncludeReaction = New System.Windows.Forms.CheckBox()
        Me.ButtonAdvanced = New System.Windows.Forms.Button()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBoxLogAppliances.SuspendLayout()
        Me.PanelDeploymentRules.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdClose
        '
        Me.cmdClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdClose.Location = New System.Drawing.Point(434, 315)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(114, 27)
        Me.cmdClose.TabIndex = 11
        Me.cmdClose.Text = "Close"
        Me.cmdClose.UseVisualStyleBackColor = True
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(19, 255)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(72, 13)
        Me.Label7.TabIndex = 16
        Me.Label7.Text = "Results Table"
        '
        'txtRSName
        '
        Me.txtRSName.Location = New System.Drawing.Point(97, 252)
        Me.txtRSName.Name = "txtRSName"
        Me.txtRSName.Size = New System.Drawing.Size(228, 20)
        Me.txtRSName.TabIndex = 8
        '
        'cmdOptions
        '
        Me.cmdOptions.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdOptions.Location = New System.Drawing.Point(21, 315)
        Me.cmdOptions.Name = "cmdOptions"
        Me.cmdOptions.Size = New System.Drawing.Size(114, 27)
        Me.cmdOptions.TabIndex = 9
        Me.cmdOptions.Text = "Options..."
        Me.cmdOptions.UseVisualStyleBackColor = True
        '
        'cmdModelTurnout
        '
        Me.cmdModelTurnout.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdModelTurnout.Location = New System.Drawing.Point(297, 315)
        Me.cmdModelTurnout.Name = "cmdModelTurnout"
        Me.cmdModelTurnout.Size = New System.Drawing.Size(114, 27)
        Me.cmdModelTurnout.TabIndex = 10
        Me.cmdModelTurnout.Text = "Run Model"
        Me.cmdModelTurnout.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Controls.Add(Me.GroupBoxLogAppliances)
        Me.GroupBox1.Controls.Add(Me.PanelDeploymentRules)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.cbStationTables)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.cbRSTables)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.cbARTables)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 12)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(536, 167)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Resource Tables"
        '
        'GroupBoxLogAppliances
        '
        Me.GroupBoxLogAppliances.Controls.Add(Me.CheckBoxLogAfter)
        Me.GroupBoxLogAppliances.Controls.Add(Me.CheckBoxLogBefore)
        Me.GroupBoxLogAppliances.Controls.Add(Me.Label4)
        Me.GroupBoxLogAppliances.Controls.Add(Me.TextBoxIncidentNo)
        Me.GroupBoxLogAppliances.Location = New System.Drawing.Point(341, 166)
        Me.GroupBoxLogAppliances.Name = "GroupBoxLogAppliances"
        Me.GroupBoxLogAppliances.Size = New System.Drawing.Size(195, 82)
        Me.GroupBoxLogAppliances.TabIndex = 27
        Me.GroupBoxLogAppliances.TabStop = False
        Me.GroupBoxLogAppliances.Text = "Log Appliances"
        Me.GroupBoxLogAppliances.Visible = False
        '
        'CheckBoxLogAfter
        '
        Me.CheckBoxLogAfter.AutoSize = True
        Me.CheckBoxLogAfter.Location = New System.Drawing.Point(16, 58)
        Me.CheckBoxLogAfter.Name = "CheckBoxLogAfter"
        Me.CheckBoxLogAfter.Size = New System.Drawing.Size(48, 17)
        Me.CheckBoxLogAfter.TabIndex = 3
        Me.CheckBoxLogAfter.Text = "After"
        Me.CheckBoxLogAfter.UseVisualStyleBackColor = True
        '
        'CheckBoxLogBefore
        '
        Me.CheckBoxLogBefore.AutoSize = True
        Me.CheckBoxLogBefore.Location = New System.Drawing.Point(16, 18)
        Me.CheckBoxLogBefore.Name = "CheckBoxLogBefore"
        Me.CheckBoxLogBefore.Size = New System.Drawing.Size(57, 17)
        Me.CheckBoxLogBefore.TabIndex = 2
        Me.CheckBoxLogBefore.Text = "Before"
        Me.CheckBoxLogBefore.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(11, 38)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(67, 13)
        Me.Label4.TabIndex = 1
        Me.Label4.Text = "Incident Nos"
        '
        'TextBoxIncidentNo
        '
        Me.TextBoxIncidentNo.Location = New System.Drawing.Point(81, 35)
        Me.TextBoxIncidentNo.Name = "TextBoxIncidentNo"
        Me.TextBoxIncidentNo.Size = New System.Drawing.Size(108, 20)
        Me.TextBoxIncidentNo.TabIndex = 0
        '
        'PanelDeploymentRules
        '
        Me.PanelDeploymentRules.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PanelDeploymentRules.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PanelDeploymentRules.Controls.Add(Me.Label5)
        Me.PanelDeploymentRules.Controls.Add(Me.ComboBoxDeploymentRules)
        Me.PanelDeploymentRules.Controls.Add(Me.CheckBoxEnforceDeployment)
        Me.PanelDeploymentRules.Location = New System.Drawing.Point(10, 108)
        Me.PanelDeploymentRules.Name = "PanelDeploymentRules"
        Me.PanelDeploymentRules.Size = New System.Drawing.Size(520, 52)
        Me.PanelDeploymentRules.TabIndex = 20
        Me.PanelDeploymentRules.Visible = False
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(3, 4)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(96, 13)
        Me.Label5.TabIndex = 22
        Me.Label5.Text = "Prescribed callouts"
        '
        'ComboBoxDeploymentRules
        '
        Me.ComboBoxDeploymentRules.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxDeploymentRules.Enabled = False
        Me.ComboBoxDeploymentRules.FormattingEnabled = True
        Me.ComboBoxDeploymentRules.Location = New System.Drawing.Point(125, 24)
        Me.ComboBoxDeploymentRules.Name = "ComboBoxDeploymentRules"
        Me.ComboBoxDeploymentRules.Size = New System.Drawing.Size(230, 21)
        Me.ComboBoxDeploymentRules.TabIndex = 4
        '
        'CheckBoxEnforceDeployment
        '
        Me.CheckBoxEnforceDeployment.AutoSize = True
        Me.CheckBoxEnforceDeployment.Location = New System.Drawing.Point(105, 3)
        Me.CheckBoxEnforceDeployment.Name = "CheckBoxEnforceDeployment"
        Me.CheckBoxEnforceDeployment.Size = New System.Drawing.Size(388, 17)
        Me.CheckBoxEnforceDeployment.TabIndex = 3
        Me.CheckBoxEnforceDeployment.Text = "Make specialised appliances in 'any applicable' comply with deployment rules"
        Me.CheckBoxEnforceDeployment.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(7, 82)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(45, 13)
        Me.Label1.TabIndex = 18
        Me.Label1.Text = "Stations"
        '
        'cbStationTables
        '
        Me.cbStationTables.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbStationTables.FormattingEnabled = True
        Me.cbStationTables.Location = New System.Drawing.Point(85, 79)
        Me.cbStationTables.Name = "cbStationTables"
        Me.cbStationTables.Size = New System.Drawing.Size(445, 21)
        Me.cbStationTables.TabIndex = 2
        Me.cbStationTables.Text = " - select Stations table -"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(7, 52)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(59, 13)
        Me.Label2.TabIndex = 13
        Me.Label2.Text = "Appliances"
        '
        'cbRSTables
        '
        Me.cbRSTables.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbRSTables.FormattingEnabled = True
        Me.cbRSTables.Location = New System.Drawing.Point(85, 49)
        Me.cbRSTables.Name = "cbRSTables"
        Me.cbRSTables.Size = New System.Drawing.Size(445, 21)
        Me.cbRSTables.TabIndex = 1
        Me.cbRSTables.Text = " - select Resources table -"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(7, 22)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(44, 13)
        Me.Label3.TabIndex = 10
        Me.Label3.Text = "Callouts"
        '
        'cbARTables
        '
        Me.cbARTables.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbARTables.FormattingEnabled = True
        Me.cbARTables.Location = New System.Drawing.Point(85, 19)
        Me.cbARTables.Name = "cbARTables"
        Me.cbARTables.Size = New System.Drawing.Size(445, 21)
        Me.cbARTables.TabIndex = 0
        Me.cbARTables.Text = " - select Appliance Request table -"
        '
        'RadioButtonFavourClass
        '
        Me.RadioButtonFavourClass.AutoSize = True
        Me.RadioButtonFavourClass.Location = New System.Drawing.Point(97, 184)
        Me.RadioButtonFavourClass.Name = "RadioButtonFavourClass"
        Me.RadioButtonFavourClass.Size = New System.Drawing.Size(122, 17)
        Me.RadioButtonFavourClass.TabIndex = 5
        Me.RadioButtonFavourClass.TabStop = True
        Me.RadioButtonFavourClass.Text = "Favour vehicle class"
        Me.RadioButtonFavourClass.UseVisualStyleBackColor = True
        '
        'RadioButtonFavourStation
        '
        Me.RadioButtonFavourStation.AutoSize = True
        Me.RadioButtonFavourStation.Location = New System.Drawing.Point(97, 207)
        Me.RadioButtonFavourStation.Name = "RadioButtonFavourStation"
        Me.RadioButtonFavourStation.Size = New System.Drawing.Size(132, 17)
        Me.RadioButtonFavourStation.TabIndex = 6
        Me.RadioButtonFavourStation.TabStop = True
        Me.RadioButtonFavourStation.Text = "Favour station location"
        Me.RadioButtonFavourStation.UseVisualStyleBackColor = True
        '
        'LinkLabelAuditFile
        '
        Me.LinkLabelAuditFile.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.LinkLabelAuditFile.AutoSize = True
        Me.LinkLabelAuditFile.LinkBehavior = System.Windows.Forms.LinkBehavior.AlwaysUnderline
        Me.LinkLabelAuditFile.Location = New System.Drawing.Point(163, 322)
        Me.LinkLabelAuditFile.Name = "LinkLabelAuditFile"
        Me.LinkLabelAuditFile.Size = New System.Drawing.Size(75, 13)
        Me.LinkLabelAuditFile.TabIndex = 26
        Me.LinkLabelAuditFile.Text = "Open audit file"
        '
        'CheckBoxIncludeReaction
        '
        Me.CheckBoxIncludeReaction.AutoSize = True
        Me.CheckBoxIncludeReaction.Location = New System.Drawing.Point(97, 230)
        Me.CheckBoxIncludeReaction.Name = "CheckBoxIncludeReaction"
        Me.CheckBoxIncludeReaction.Size = New System.Drawing.Size(338, 17)
        Me.CheckBoxIncludeReaction.TabIndex = 7
        Me.CheckBoxIncludeReaction.Text = "Include reaction time in determination of 'closest' station/appliance"
        Me.CheckBoxIncludeReaction.UseVisualStyleBackColor = True
        '
        'ButtonAdvanced
        '
        Me.ButtonAdvanced.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ButtonAdvanced.Location = New System.Drawing.Point(22, 282)
        Me.ButtonAdvanced.Name = "ButtonAdvanced"
        Me.ButtonAdvanced.Size = New System.Drawing.Size(114, 27)
        Me.ButtonAdvanced.TabIndex = 27
        Me.ButtonAdvanced.TabStop = False
        Me.ButtonAdvanced.Text = "Advanced..."
        Me.ButtonAdvanced.UseVisualStyleBackColor = True
        '
        'frmModelling
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(561, 354)
        Me.ControlBox = False
        Me.Controls.Add(Me.ButtonAdvanced)
        Me.Controls.Add(Me.CheckBoxIncludeReaction)
        Me.Controls.Add(Me.LinkLabelAuditFile)
        Me.Controls.Add(Me.RadioButtonFavourClass)
        Me.Controls.Add(Me.RadioButtonFavourStation)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.txtRSName)
        Me.Controls.Add(Me.cmdModelTurnout)
        Me.Controls.Add(Me.cmdOptions)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmModelling"
        Me.Text = "Run Turnout Model"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBoxLogAppliances.ResumeLayout(False)
        Me.GroupBoxLogAppliances.PerformLayout()
        Me.PanelDeploymentRules.ResumeLayout(False)
        Me.PanelDeploymentRules.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents cmdModelTurnout As System.Windows.Forms.Button
    Friend WithEvents cmdOptions As System.Windows.Forms.Button
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents txtRSName As System.Windows.Forms.TextBox
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cbStationTables As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cbRSTables As System.Windows.Forms.ComboBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents cbARTables As System.Windows.Forms.ComboBox
    Friend WithEvents PanelDeploymentRules As System.Windows.Forms.Panel
    Friend WithEvents ComboBoxDeploymentRules As System.Windows.Forms.ComboBox
    Friend WithEvents CheckBoxEnforceDeployment As System.Windows.Forms.CheckBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents RadioButtonFavourClass As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButtonFavourStation As System.Windows.Forms.RadioButton
    Friend WithEvents LinkLabelAuditFile As System.Windows.Forms.LinkLabel
    Friend WithEvents GroupBoxLogAppliances As System.Windows.Forms.GroupBox
    Friend WithEvents CheckBoxLogAfter As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxLogBefore As System.Windows.Forms.CheckBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents TextBoxIncidentNo As System.Windows.Forms.TextBox
    Friend WithEvents CheckBoxIncludeReaction As System.Windows.Forms.CheckBox
    Friend WithEvents ButtonAdvanced As System.Windows.Forms.Button
End Class
