<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormTurnoutAdvanced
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormTurnoutAdvanced))
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.TextBoxStopIncidentNumber = New System.Windows.Forms.TextBox()
        Me.CheckBoxStopAfterIncident = New System.Windows.Forms.CheckBox()
        Me.TextBoxIncidentNo = New System.Windows.Forms.TextBox()
        Me.CheckBoxLogBefore = New System.Windows.Forms.CheckBox()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.SuspendLayout()
        '
        'cmdClose
        '
        Me.cmdClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdClose.Location = New System.Drawing.Point(165, 159)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(81, 26)
        Me.cmdClose.TabIndex = 4
        Me.cmdClose.Text = "Close"
        Me.cmdClose.UseVisualStyleBackColor = True
        '
        'TextBoxStopIncidentNumber
        '
        Me.TextBoxStopIncidentNumber.Enabled = False
        Me.TextBoxStopIncidentNumber.Location = New System.Drawing.Point(30, 32)
        Me.TextBoxStopIncidentNumber.Name = "TextBoxStopIncidentNumber"
        Me.TextBoxStopIncidentNumber.Size = New System.Drawing.Size(216, 20)
        Me.TextBoxStopIncidentNumber.TabIndex = 1
        '
        'CheckBoxStopAfterIncident
        '
        Me.CheckBoxStopAfterIncident.AutoSize = True
        Me.CheckBoxStopAfterIncident.Location = New System.Drawing.Point(12, 12)
        Me.CheckBoxStopAfterIncident.Name = "CheckBoxStopAfterIncident"
        Me.CheckBoxStopAfterIncident.Size = New System.Drawing.Size(143, 17)
        Me.CheckBoxStopAfterIncident.TabIndex = 0
        Me.CheckBoxStopAfterIncident.Text = "Stop model after incident"
        Me.CheckBoxStopAfterIncident.UseVisualStyleBackColor = True
        '
        'TextBoxIncidentNo
        '
        Me.TextBoxIncidentNo.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxIncidentNo.Enabled = False
        Me.TextBoxIncidentNo.Location = New System.Drawing.Point(30, 79)
        Me.TextBoxIncidentNo.Multiline = True
        Me.TextBoxIncidentNo.Name = "TextBoxIncidentNo"
        Me.TextBoxIncidentNo.Size = New System.Drawing.Size(216, 67)
        Me.TextBoxIncidentNo.TabIndex = 3
        Me.ToolTip1.SetToolTip(Me.TextBoxIncidentNo, "Comma separated incident numbers")
        '
        'CheckBoxLogBefore
        '
        Me.CheckBoxLogBefore.AutoSize = True
        Me.CheckBoxLogBefore.Location = New System.Drawing.Point(12, 59)
        Me.CheckBoxLogBefore.Name = "CheckBoxLogBefore"
        Me.CheckBoxLogBefore.Size = New System.Drawing.Size(218, 17)
        Me.CheckBoxLogBefore.TabIndex = 2
        Me.CheckBoxLogBefore.Text = "Log appliance status for incident callouts"
        Me.CheckBoxLogBefore.UseVisualStyleBackColor = True
        '
        'FormTurnoutAdvanced
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(258, 197)
        Me.Controls.Add(Me.TextBoxStopIncidentNumber)
        Me.Controls.Add(Me.CheckBoxStopAfterIncident)
        Me.Controls.Add(Me.TextBoxIncidentNo)
        Me.Controls.Add(Me.CheckBoxLogBefore)
        Me.Controls.Add(Me.cmdClose)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "FormTurnoutAdvanced"
        Me.Text = "Advanced Turnout Options"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents TextBoxStopIncidentNumber As System.Windows.Forms.TextBox
    Friend WithEvents CheckBoxStopAfterIncident As System.Windows.Forms.CheckBox
    Friend WithEvents TextBoxIncidentNo As System.Windows.Forms.TextBox
    Friend WithEvents CheckBoxLogBefore As System.Windows.Forms.CheckBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
End Class
