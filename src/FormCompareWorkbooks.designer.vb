<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormCompareWorkbooks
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormCompareWorkbooks))
        Me.ButtonCompare = New System.Windows.Forms.Button
        Me.ButtonClose = New System.Windows.Forms.Button
        Me.TextBoxBaseCase = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.ButtonBrowseBaseCase = New System.Windows.Forms.Button
        Me.ButtonBrowseScenario = New System.Windows.Forms.Button
        Me.Label2 = New System.Windows.Forms.Label
        Me.TextBoxScenario = New System.Windows.Forms.TextBox
        Me.ListBoxScenarios = New System.Windows.Forms.ListBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.ButtonAddScenario = New System.Windows.Forms.Button
        Me.ButtonRemoveScenario = New System.Windows.Forms.Button
        Me.LabelBaseCase = New System.Windows.Forms.Label
        Me.LabelScenario = New System.Windows.Forms.Label
        Me.LabelActivity = New System.Windows.Forms.Label
        Me.CheckBoxRetainDatabase = New System.Windows.Forms.CheckBox
        Me.LinkLabelBaseFromBatch = New System.Windows.Forms.LinkLabel
        Me.LinkLabelScenarioFromBatch = New System.Windows.Forms.LinkLabel
        Me.LabelExcelFileName = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'ButtonCompare
        '
        Me.ButtonCompare.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonCompare.Enabled = False
        Me.ButtonCompare.Location = New System.Drawing.Point(239, 199)
        Me.ButtonCompare.Name = "ButtonCompare"
        Me.ButtonCompare.Size = New System.Drawing.Size(95, 26)
        Me.ButtonCompare.TabIndex = 16
        Me.ButtonCompare.Text = "Compare"
        Me.ButtonCompare.UseVisualStyleBackColor = True
        '
        'ButtonClose
        '
        Me.ButtonClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonClose.Location = New System.Drawing.Point(340, 199)
        Me.ButtonClose.Name = "ButtonClose"
        Me.ButtonClose.Size = New System.Drawing.Size(72, 26)
        Me.ButtonClose.TabIndex = 15
        Me.ButtonClose.Text = "Close"
        Me.ButtonClose.UseVisualStyleBackColor = True
        '
        'TextBoxBaseCase
        '
        Me.TextBoxBaseCase.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxBaseCase.Location = New System.Drawing.Point(75, 14)
        Me.TextBoxBaseCase.Name = "TextBoxBaseCase"
        Me.TextBoxBaseCase.ReadOnly = True
        Me.TextBoxBaseCase.Size = New System.Drawing.Size(259, 20)
        Me.TextBoxBaseCase.TabIndex = 17
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 17)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(57, 13)
        Me.Label1.TabIndex = 18
        Me.Label1.Text = "Base case"
        '
        'ButtonBrowseBaseCase
        '
        Me.ButtonBrowseBaseCase.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonBrowseBaseCase.Location = New System.Drawing.Point(340, 12)
        Me.ButtonBrowseBaseCase.Name = "ButtonBrowseBaseCase"
        Me.ButtonBrowseBaseCase.Size = New System.Drawing.Size(25, 26)
        Me.ButtonBrowseBaseCase.TabIndex = 19
        Me.ButtonBrowseBaseCase.Text = "..."
        Me.ButtonBrowseBaseCase.UseVisualStyleBackColor = True
        '
        'ButtonBrowseScenario
        '
        Me.ButtonBrowseScenario.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonBrowseScenario.Location = New System.Drawing.Point(340, 55)
        Me.ButtonBrowseScenario.Name = "ButtonBrowseScenario"
        Me.ButtonBrowseScenario.Size = New System.Drawing.Size(25, 26)
        Me.ButtonBrowseScenario.TabIndex = 22
        Me.ButtonBrowseScenario.Text = "..."
        Me.ButtonBrowseScenario.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 60)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(49, 13)
        Me.Label2.TabIndex = 21
        Me.Label2.Text = "Scenario"
        '
        'TextBoxScenario
        '
        Me.TextBoxScenario.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxScenario.Location = New System.Drawing.Point(75, 57)
        Me.TextBoxScenario.Name = "TextBoxScenario"
        Me.TextBoxScenario.ReadOnly = True
        Me.TextBoxScenario.Size = New System.Drawing.Size(259, 20)
        Me.TextBoxScenario.TabIndex = 20
        '
        'ListBoxScenarios
        '
        Me.ListBoxScenarios.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ListBoxScenarios.FormattingEnabled = True
        Me.ListBoxScenarios.Location = New System.Drawing.Point(75, 106)
        Me.ListBoxScenarios.Name = "ListBoxScenarios"
        Me.ListBoxScenarios.Size = New System.Drawing.Size(259, 82)
        Me.ListBoxScenarios.TabIndex = 23
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(12, 106)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(57, 82)
        Me.Label3.TabIndex = 24
        Me.Label3.Text = "Scenarios to compare with" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Base case"
        '
        'ButtonAddScenario
        '
        Me.ButtonAddScenario.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonAddScenario.Enabled = False
        Me.ButtonAddScenario.Location = New System.Drawing.Point(371, 55)
        Me.ButtonAddScenario.Name = "ButtonAddScenario"
        Me.ButtonAddScenario.Size = New System.Drawing.Size(40, 26)
        Me.ButtonAddScenario.TabIndex = 25
        Me.ButtonAddScenario.Text = "Add"
        Me.ButtonAddScenario.UseVisualStyleBackColor = True
        '
        'ButtonRemoveScenario
        '
        Me.ButtonRemoveScenario.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonRemoveScenario.Enabled = False
        Me.ButtonRemoveScenario.Location = New System.Drawing.Point(340, 106)
        Me.ButtonRemoveScenario.Name = "ButtonRemoveScenario"
        Me.ButtonRemoveScenario.Size = New System.Drawing.Size(72, 26)
        Me.ButtonRemoveScenario.TabIndex = 26
        Me.ButtonRemoveScenario.Text = "Remove"
        Me.ButtonRemoveScenario.UseVisualStyleBackColor = True
        '
        'LabelBaseCase
        '
        Me.LabelBaseCase.AutoSize = True
        Me.LabelBaseCase.Location = New System.Drawing.Point(85, 37)
        Me.LabelBaseCase.Name = "LabelBaseCase"
        Me.LabelBaseCase.Size = New System.Drawing.Size(80, 13)
        Me.LabelBaseCase.TabIndex = 27
        Me.LabelBaseCase.Text = "Base case type"
        Me.LabelBaseCase.Visible = False
        '
        'LabelScenario
        '
        Me.LabelScenario.AutoSize = True
        Me.LabelScenario.Location = New System.Drawing.Point(85, 80)
        Me.LabelScenario.Name = "LabelScenario"
        Me.LabelScenario.Size = New System.Drawing.Size(72, 13)
        Me.LabelScenario.TabIndex = 28
        Me.LabelScenario.Text = "Scenario type"
        Me.LabelScenario.Visible = False
        '
        'LabelActivity
        '
        Me.LabelActivity.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.LabelActivity.AutoSize = True
        Me.LabelActivity.Location = New System.Drawing.Point(12, 215)
        Me.LabelActivity.Name = "LabelActivity"
        Me.LabelActivity.Size = New System.Drawing.Size(41, 13)
        Me.LabelActivity.TabIndex = 29
        Me.LabelActivity.Text = "Activity"
        Me.LabelActivity.Visible = False
        '
        'CheckBoxRetainDatabase
        '
        Me.CheckBoxRetainDatabase.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.CheckBoxRetainDatabase.AutoSize = True
        Me.CheckBoxRetainDatabase.Location = New System.Drawing.Point(15, 194)
        Me.CheckBoxRetainDatabase.Name = "CheckBoxRetainDatabase"
        Me.CheckBoxRetainDatabase.Size = New System.Drawing.Size(104, 17)
        Me.CheckBoxRetainDatabase.TabIndex = 30
        Me.CheckBoxRetainDatabase.Text = "Retain database"
        Me.CheckBoxRetainDatabase.UseVisualStyleBackColor = True
        Me.CheckBoxRetainDatabase.Visible = False
        '
        'LinkLabelBaseFromBatch
        '
        Me.LinkLabelBaseFromBatch.AutoSize = True
        Me.LinkLabelBaseFromBatch.Location = New System.Drawing.Point(339, 39)
        Me.LinkLabelBaseFromBatch.Name = "LinkLabelBaseFromBatch"
        Me.LinkLabelBaseFromBatch.Size = New System.Drawing.Size(46, 13)
        Me.LinkLabelBaseFromBatch.TabIndex = 31
        Me.LinkLabelBaseFromBatch.TabStop = True
        Me.LinkLabelBaseFromBatch.Text = "... batch"
        Me.LinkLabelBaseFromBatch.Visible = False
        '
        'LinkLabelScenarioFromBatch
        '
        Me.LinkLabelScenarioFromBatch.AutoSize = True
        Me.LinkLabelScenarioFromBatch.Location = New System.Drawing.Point(339, 84)
        Me.LinkLabelScenarioFromBatch.Name = "LinkLabelScenarioFromBatch"
        Me.LinkLabelScenarioFromBatch.Size = New System.Drawing.Size(46, 13)
        Me.LinkLabelScenarioFromBatch.TabIndex = 32
        Me.LinkLabelScenarioFromBatch.TabStop = True
        Me.LinkLabelScenarioFromBatch.Text = "... batch"
        Me.LinkLabelScenarioFromBatch.Visible = False
        '
        'LabelExcelFileName
        '
        Me.LabelExcelFileName.AutoSize = True
        Me.LabelExcelFileName.ForeColor = System.Drawing.Color.Blue
        Me.LabelExcelFileName.Location = New System.Drawing.Point(125, 195)
        Me.LabelExcelFileName.Name = "LabelExcelFileName"
        Me.LabelExcelFileName.Size = New System.Drawing.Size(83, 13)
        Me.LabelExcelFileName.TabIndex = 40
        Me.LabelExcelFileName.Text = "Excel File Name"
        Me.LabelExcelFileName.Visible = False
        '
        'FormCompareWorkbooks
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(424, 237)
        Me.Controls.Add(Me.LabelExcelFileName)
        Me.Controls.Add(Me.LinkLabelScenarioFromBatch)
        Me.Controls.Add(Me.LinkLabelBaseFromBatch)
        Me.Controls.Add(Me.CheckBoxRetainDatabase)
        Me.Controls.Add(Me.LabelActivity)
        Me.Controls.Add(Me.LabelScenario)
        Me.Controls.Add(Me.LabelBaseCase)
        Me.Controls.Add(Me.ButtonRemoveScenario)
        Me.Controls.Add(Me.ButtonAddScenario)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.ListBoxScenarios)
        Me.Controls.Add(Me.ButtonBrowseScenario)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.TextBoxScenario)
        Me.Controls.Add(Me.ButtonBrowseBaseCase)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.TextBoxBaseCase)
        Me.Controls.Add(Me.ButtonCompare)
        Me.Controls.Add(Me.ButtonClose)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormCompareWorkbooks"
        Me.Text = "Compare Workload Modeller Workbooks"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ButtonCompare As System.Windows.Forms.Button
    Friend WithEvents ButtonClose As System.Windows.Forms.Button
    Friend WithEvents TextBoxBaseCase As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ButtonBrowseBaseCase As System.Windows.Forms.Button
    Friend WithEvents ButtonBrowseScenario As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents TextBoxScenario As System.Windows.Forms.TextBox
    Friend WithEvents ListBoxScenarios As System.Windows.Forms.ListBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents ButtonAddScenario As System.Windows.Forms.Button
    Friend WithEvents ButtonRemoveScenario As System.Windows.Forms.Button
    Friend WithEvents LabelBaseCase As System.Windows.Forms.Label
    Friend WithEvents LabelScenario As System.Windows.Forms.Label
    Friend WithEvents LabelActivity As System.Windows.Forms.Label
    Friend WithEvents CheckBoxRetainDatabase As System.Windows.Forms.CheckBox
    Friend WithEvents LinkLabelBaseFromBatch As System.Windows.Forms.LinkLabel
    Friend WithEvents LinkLabelScenarioFromBatch As System.Windows.Forms.LinkLabel
    Friend WithEvents LabelExcelFileName As System.Windows.Forms.Label
End Class
