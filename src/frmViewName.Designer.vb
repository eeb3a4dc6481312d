<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmViewName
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmViewName))
        Me.txtViewName = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cmdSave = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.chkAddOverlay = New System.Windows.Forms.CheckBox()
        Me.chkIncidents = New System.Windows.Forms.CheckBox()
        Me.chkCallouts = New System.Windows.Forms.CheckBox()
        Me.chkAddCalloutsOverlay = New System.Windows.Forms.CheckBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtCalloutsViewName = New System.Windows.Forms.TextBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.CheckBoxAddHotspotsIncidents = New System.Windows.Forms.CheckBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.CheckBoxAddHotspoCallouts = New System.Windows.Forms.CheckBox()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'txtViewName
        '
        Me.txtViewName.Location = New System.Drawing.Point(174, 19)
        Me.txtViewName.Name = "txtViewName"
        Me.txtViewName.Size = New System.Drawing.Size(233, 20)
        Me.txtViewName.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(109, 22)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(63, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Table name"
        '
        'cmdSave
        '
        Me.cmdSave.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdSave.Location = New System.Drawing.Point(383, 157)
        Me.cmdSave.Name = "cmdSave"
        Me.cmdSave.Size = New System.Drawing.Size(82, 23)
        Me.cmdSave.TabIndex = 2
        Me.cmdSave.Text = "Save"
        Me.cmdSave.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.Location = New System.Drawing.Point(482, 157)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(82, 23)
        Me.cmdCancel.TabIndex = 3
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'chkAddOverlay
        '
        Me.chkAddOverlay.AutoSize = True
        Me.chkAddOverlay.Location = New System.Drawing.Point(420, 21)
        Me.chkAddOverlay.Name = "chkAddOverlay"
        Me.chkAddOverlay.Size = New System.Drawing.Size(124, 17)
        Me.chkAddOverlay.TabIndex = 4
        Me.chkAddOverlay.Text = "..and load as overlay"
        Me.chkAddOverlay.UseVisualStyleBackColor = True
        '
        'chkIncidents
        '
        Me.chkIncidents.AutoSize = True
        Me.chkIncidents.Location = New System.Drawing.Point(14, 21)
        Me.chkIncidents.Name = "chkIncidents"
        Me.chkIncidents.Size = New System.Drawing.Size(87, 17)
        Me.chkIncidents.TabIndex = 0
        Me.chkIncidents.Text = "Create Table"
        Me.chkIncidents.UseVisualStyleBackColor = True
        '
        'chkCallouts
        '
        Me.chkCallouts.AutoSize = True
        Me.chkCallouts.Location = New System.Drawing.Point(12, 21)
        Me.chkCallouts.Name = "chkCallouts"
        Me.chkCallouts.Size = New System.Drawing.Size(87, 17)
        Me.chkCallouts.TabIndex = 6
        Me.chkCallouts.Text = "Create Table"
        Me.chkCallouts.UseVisualStyleBackColor = True
        '
        'chkAddCalloutsOverlay
        '
        Me.chkAddCalloutsOverlay.AutoSize = True
        Me.chkAddCalloutsOverlay.Location = New System.Drawing.Point(420, 21)
        Me.chkAddCalloutsOverlay.Name = "chkAddCalloutsOverlay"
        Me.chkAddCalloutsOverlay.Size = New System.Drawing.Size(124, 17)
        Me.chkAddCalloutsOverlay.TabIndex = 8
        Me.chkAddCalloutsOverlay.Text = "..and load as overlay"
        Me.chkAddCalloutsOverlay.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(109, 22)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(63, 13)
        Me.Label2.TabIndex = 7
        Me.Label2.Text = "Table name"
        '
        'txtCalloutsViewName
        '
        Me.txtCalloutsViewName.Location = New System.Drawing.Point(174, 19)
        Me.txtCalloutsViewName.Name = "txtCalloutsViewName"
        Me.txtCalloutsViewName.Size = New System.Drawing.Size(233, 20)
        Me.txtCalloutsViewName.TabIndex = 5
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.CheckBoxAddHotspotsIncidents)
        Me.GroupBox1.Controls.Add(Me.txtViewName)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.chkAddOverlay)
        Me.GroupBox1.Controls.Add(Me.chkIncidents)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 6)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(548, 70)
        Me.GroupBox1.TabIndex = 9
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Incidents"
        '
        'CheckBoxAddHotspotsIncidents
        '
        Me.CheckBoxAddHotspotsIncidents.AutoSize = True
        Me.CheckBoxAddHotspotsIncidents.Location = New System.Drawing.Point(420, 44)
        Me.CheckBoxAddHotspotsIncidents.Name = "CheckBoxAddHotspotsIncidents"
        Me.CheckBoxAddHotspotsIncidents.Size = New System.Drawing.Size(122, 17)
        Me.CheckBoxAddHotspotsIncidents.TabIndex = 5
        Me.CheckBoxAddHotspotsIncidents.Text = ".. ..and KDE hotspot"
        Me.CheckBoxAddHotspotsIncidents.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.CheckBoxAddHotspoCallouts)
        Me.GroupBox2.Controls.Add(Me.txtCalloutsViewName)
        Me.GroupBox2.Controls.Add(Me.Label2)
        Me.GroupBox2.Controls.Add(Me.chkCallouts)
        Me.GroupBox2.Controls.Add(Me.chkAddCalloutsOverlay)
        Me.GroupBox2.Location = New System.Drawing.Point(12, 80)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(548, 70)
        Me.GroupBox2.TabIndex = 10
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Callouts"
        '
        'CheckBoxAddHotspoCallouts
        '
        Me.CheckBoxAddHotspoCallouts.AutoSize = True
        Me.CheckBoxAddHotspoCallouts.Location = New System.Drawing.Point(420, 44)
        Me.CheckBoxAddHotspoCallouts.Name = "CheckBoxAddHotspoCallouts"
        Me.CheckBoxAddHotspoCallouts.Size = New System.Drawing.Size(122, 17)
        Me.CheckBoxAddHotspoCallouts.TabIndex = 9
        Me.CheckBoxAddHotspoCallouts.Text = ".. ..and KDE hotspot"
        Me.CheckBoxAddHotspoCallouts.UseVisualStyleBackColor = True
        '
        'frmViewName
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(576, 192)
        Me.ControlBox = False
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdSave)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmViewName"
        Me.Text = "Create Incident and/or Callout subsets for current filter(s)"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents txtViewName As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cmdSave As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents chkAddOverlay As System.Windows.Forms.CheckBox
    Friend WithEvents chkIncidents As System.Windows.Forms.CheckBox
    Friend WithEvents chkCallouts As System.Windows.Forms.CheckBox
    Friend WithEvents chkAddCalloutsOverlay As System.Windows.Forms.CheckBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtCalloutsViewName As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents CheckBoxAddHotspotsIncidents As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxAddHotspoCallouts As System.Windows.Forms.CheckBox
End Class
