<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormSelectModellingSet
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormSelectModellingSet))
        Me.RadioButtonAppliances = New System.Windows.Forms.RadioButton()
        Me.RadioButtonCallouts = New System.Windows.Forms.RadioButton()
        Me.RadioButtonStations = New System.Windows.Forms.RadioButton()
        Me.RadioButtonRouteCosts = New System.Windows.Forms.RadioButton()
        Me.ButtonSelect = New System.Windows.Forms.Button()
        Me.ButtonClose = New System.Windows.Forms.Button()
        Me.RadioButtonShifts = New System.Windows.Forms.RadioButton()
        Me.RadioButtonBatch = New System.Windows.Forms.RadioButton()
        Me.SuspendLayout()
        'RadioButtonAppliances
        Me.RadioButtonAppliances.AutoSize = True
        Me.RadioButtonAppliances.Location = New System.Drawing.Point(12, 12)
        Me.RadioButtonAppliances.Name = "RadioButtonAppliances"
        Me.RadioButtonAppliances.Size = New System.Drawing.Size(77, 17)
        Me.RadioButtonAppliances.TabIndex = 0
        Me.RadioButtonAppliances.TabStop = True
        Me.RadioButtonAppliances.Text = "Appliances"
        Me.RadioButtonAppliances.UseVisualStyleBackColor = True
        'RadioButtonCallouts
        Me.RadioButtonCallouts.AutoSize = True
        Me.RadioButtonCallouts.Location = New System.Drawing.Point(12, 35)
        Me.RadioButtonCallouts.Name = "RadioButtonCallouts"
        Me.RadioButtonCallouts.Size = New System.Drawing.Size(62, 17)
        Me.RadioButtonCallouts.TabIndex = 1
        Me.RadioButtonCallouts.TabStop = True
        Me.RadioButtonCallouts.Text = "Callouts"
        Me.RadioButtonCallouts.UseVisualStyleBackColor = True
        'RadioButtonStations
        Me.RadioButtonStations.AutoSize = True
        Me.RadioButtonStations.Location = New System.Drawing.Point(12, 58)
        Me.RadioButtonStations.Name = "RadioButtonStations"
        Me.RadioButtonStations.Size = New System.Drawing.Size(63, 17)
        Me.RadioButtonStations.TabIndex = 2
        Me.RadioButtonStations.TabStop = True
        Me.RadioButtonStations.Text = "Stations"
        Me.RadioButtonStations.UseVisualStyleBackColor = True
        'RadioButtonRouteCosts
        Me.RadioButtonRouteCosts.AutoSize = True
        Me.RadioButtonRouteCosts.Location = New System.Drawing.Point(12, 81)
        Me.RadioButtonRouteCosts.Name = "RadioButtonRouteCosts"
        Me.RadioButtonRouteCosts.Size = New System.Drawing.Size(82, 17)
        Me.RadioButtonRouteCosts.TabIndex = 3
        Me.RadioButtonRouteCosts.TabStop = True
        Me.RadioButtonRouteCosts.Text = "Route costs"
        Me.RadioButtonRouteCosts.UseVisualStyleBackColor = True
        'ButtonSelect
        Me.ButtonSelect.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonSelect.Location = New System.Drawing.Point(9, 157)
        Me.ButtonSelect.Name = "ButtonSelect"
        Me.ButtonSelect.Size = New System.Drawing.Size(76, 28)
        Me.ButtonSelect.TabIndex = 4
        Me.ButtonSelect.Text = "Select"
        Me.ButtonSelect.UseVisualStyleBackColor = True
        'ButtonClose
        Me.ButtonClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonClose.Location = New System.Drawing.Point(91, 157)
        Me.ButtonClose.Name = "ButtonClose"
        Me.ButtonClose.Size = New System.Drawing.Size(77, 27)
        Me.ButtonClose.TabIndex = 5
        Me.ButtonClose.Text = "Close"
        Me.ButtonClose.UseVisualStyleBackColor = True
        'RadioButtonShifts
        Me.RadioButtonShifts.AutoSize = True
        Me.RadioButtonShifts.Location = New System.Drawing.Point(12, 104)
        Me.RadioButtonShifts.Name = "RadioButtonShifts"
        Me.RadioButtonShifts.Size = New System.Drawing.Size(51, 17)
        Me.RadioButtonShifts.TabIndex = 6
        Me.RadioButtonShifts.TabStop = True
        Me.RadioButtonShifts.Text = "Shifts"
        Me.RadioButtonShifts.UseVisualStyleBackColor = True
        'RadioButtonBatch
        Me.RadioButtonBatch.AutoSize = True
        Me.RadioButtonBatch.Location = New System.Drawing.Point(12, 127)
        Me.RadioButtonBatch.Name = "RadioButtonBatch"
        Me.RadioButtonBatch.Size = New System.Drawing.Size(53, 17)
        Me.RadioButtonBatch.TabIndex = 7
        Me.RadioButtonBatch.TabStop = True
        Me.RadioButtonBatch.Text = "Batch"
        Me.RadioButtonBatch.UseVisualStyleBackColor = True
        'FormSelectModellingSet
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(180, 196)
        Me.ControlBox = False
        Me.Controls.Add(Me.RadioButtonBatch)
        Me.Controls.Add(Me.RadioButtonShifts)
        Me.Controls.Add(Me.ButtonClose)
        Me.Controls.Add(Me.ButtonSelect)
        Me.Controls.Add(Me.RadioButtonRouteCosts)
        Me.Controls.Add(Me.RadioButtonStations)
        Me.Controls.Add(Me.RadioButtonCallouts)
        Me.Controls.Add(Me.RadioButtonAppliances)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormSelectModellingSet"
        Me.Text = "Set up modelling data"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents RadioButtonAppliances As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButtonCallouts As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButtonStations As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButtonRouteCosts As System.Windows.Forms.RadioButton
    Friend WithEvents ButtonSelect As System.Windows.Forms.Button
    Friend WithEvents ButtonClose As System.Windows.Forms.Button
    Friend WithEvents RadioButtonShifts As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButtonBatch As System.Windows.Forms.RadioButton
End Class
