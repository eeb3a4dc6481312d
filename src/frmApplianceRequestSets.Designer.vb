<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmApplianceRequestSets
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
        components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmApplianceRequestSets))
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtComment = New System.Windows.Forms.TextBox
        Me.txtTableName = New System.Windows.Forms.TextBox
        Me.cmdCreateARsSet = New System.Windows.Forms.Button
        Me.cmdClose = New System.Windows.Forms.Button
        Me.cmdSetFilters = New System.Windows.Forms.Button
        Me.RadioButtonHistoric = New System.Windows.Forms.RadioButton
        Me.RadioButtonPrescribed = New System.Windows.Forms.RadioButton
        Me.ComboBoxDeploymentRules = New System.Windows.Forms.ComboBox
        Me.ButtonPrescribeSettings = New System.Windows.Forms.Button
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar
        Me.SuspendLayout()
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(10, 83)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(51, 13)
        Me.Label2.TabIndex = 23
        Me.Label2.Text = "Comment"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(10, 57)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(35, 13)
        Me.Label1.TabIndex = 22
        Me.Label1.Text = "Name"
        '
        'txtComment
        '
        Me.txtComment.Location = New System.Drawing.Point(65, 80)
        Me.txtComment.Name = "txtComment"
        Me.txtComment.Size = New System.Drawing.Size(350, 20)
        Me.txtComment.TabIndex = 2
        '
        'txtTableName
        '
        Me.txtTableName.Location = New System.Drawing.Point(65, 54)
        Me.txtTableName.Name = "txtTableName"
        Me.txtTableName.Size = New System.Drawing.Size(89, 20)
        Me.txtTableName.TabIndex = 1
        '
        'cmdCreateARsSet
        '
        Me.cmdCreateARsSet.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCreateARsSet.Location = New System.Drawing.Point(265, 216)
        Me.cmdCreateARsSet.Name = "cmdCreateARsSet"
        Me.cmdCreateARsSet.Size = New System.Drawing.Size(72, 26)
        Me.cmdCreateARsSet.TabIndex = 3
        Me.cmdCreateARsSet.Text = "Create"
        Me.cmdCreateARsSet.UseVisualStyleBackColor = True
        '
        'cmdClose
        '
        Me.cmdClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdClose.Location = New System.Drawing.Point(343, 216)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(72, 26)
        Me.cmdClose.TabIndex = 5
        Me.cmdClose.TabStop = False
        Me.cmdClose.Text = "Close"
        Me.cmdClose.UseVisualStyleBackColor = True
        '
        'cmdSetFilters
        '
        Me.cmdSetFilters.Location = New System.Drawing.Point(65, 12)
        Me.cmdSetFilters.Name = "cmdSetFilters"
        Me.cmdSetFilters.Size = New System.Drawing.Size(72, 26)
        Me.cmdSetFilters.TabIndex = 4
        Me.cmdSetFilters.Text = "Set Filters"
        Me.cmdSetFilters.UseVisualStyleBackColor = True
        '
        'RadioButtonHistoric
        '
        Me.RadioButtonHistoric.AutoSize = True
        Me.RadioButtonHistoric.Location = New System.Drawing.Point(65, 106)
        Me.RadioButtonHistoric.Name = "RadioButtonHistoric"
        Me.RadioButtonHistoric.Size = New System.Drawing.Size(119, 17)
        Me.RadioButtonHistoric.TabIndex = 24
        Me.RadioButtonHistoric.Text = "Use historic callouts"
        Me.RadioButtonHistoric.UseVisualStyleBackColor = True
        '
        'RadioButtonPrescribed
        '
        Me.RadioButtonPrescribed.AutoSize = True
        Me.RadioButtonPrescribed.Location = New System.Drawing.Point(65, 129)
        Me.RadioButtonPrescribed.Name = "RadioButtonPrescribed"
        Me.RadioButtonPrescribed.Size = New System.Drawing.Size(289, 17)
        Me.RadioButtonPrescribed.TabIndex = 25
        Me.RadioButtonPrescribed.Text = "Create a prescribed appliance request set using rule set:"
        Me.RadioButtonPrescribed.UseVisualStyleBackColor = True
        '
        'ComboBoxDeploymentRules
        '
        Me.ComboBoxDeploymentRules.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ComboBoxDeploymentRules.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxDeploymentRules.FormattingEnabled = True
        Me.ComboBoxDeploymentRules.Location = New System.Drawing.Point(84, 152)
        Me.ComboBoxDeploymentRules.Name = "ComboBoxDeploymentRules"
        Me.ComboBoxDeploymentRules.Size = New System.Drawing.Size(230, 21)
        Me.ComboBoxDeploymentRules.TabIndex = 26
        '
        'ButtonPrescribeSettings
        '
        Me.ButtonPrescribeSettings.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonPrescribeSettings.Image = CType(resources.GetObject("ButtonPrescribeSettings.Image"), System.Drawing.Image)
        Me.ButtonPrescribeSettings.Location = New System.Drawing.Point(320, 149)
        Me.ButtonPrescribeSettings.Name = "ButtonPrescribeSettings"
        Me.ButtonPrescribeSettings.Size = New System.Drawing.Size(25, 25)
        Me.ButtonPrescribeSettings.TabIndex = 27
        Me.ToolTip1.SetToolTip(Me.ButtonPrescribeSettings, "Prescribed Response Settings")
        Me.ButtonPrescribeSettings.UseVisualStyleBackColor = True
        Me.ButtonPrescribeSettings.Visible = False
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ProgressBar1.Location = New System.Drawing.Point(84, 179)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(331, 25)
        Me.ProgressBar1.TabIndex = 28
        Me.ProgressBar1.Visible = False
        '
        'frmApplianceRequestSets
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(427, 252)
        Me.Controls.Add(Me.ProgressBar1)
        Me.Controls.Add(Me.ButtonPrescribeSettings)
        Me.Controls.Add(Me.ComboBoxDeploymentRules)
        Me.Controls.Add(Me.RadioButtonPrescribed)
        Me.Controls.Add(Me.RadioButtonHistoric)
        Me.Controls.Add(Me.cmdSetFilters)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txtComment)
        Me.Controls.Add(Me.txtTableName)
        Me.Controls.Add(Me.cmdCreateARsSet)
        Me.Controls.Add(Me.cmdClose)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmApplianceRequestSets"
        Me.Text = "Create an Appliance Request Set (from current filters)"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtComment As System.Windows.Forms.TextBox
    Friend WithEvents txtTableName As System.Windows.Forms.TextBox
    Friend WithEvents cmdCreateARsSet As System.Windows.Forms.Button
    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents cmdSetFilters As System.Windows.Forms.Button
    Friend WithEvents RadioButtonHistoric As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButtonPrescribed As System.Windows.Forms.RadioButton
    Friend WithEvents ComboBoxDeploymentRules As System.Windows.Forms.ComboBox
    Friend WithEvents ButtonPrescribeSettings As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
End Class
