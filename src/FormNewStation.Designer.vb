<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormNewStation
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
        Me.cmdSave = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.TextBoxId = New System.Windows.Forms.TextBox()
        Me.LabelId = New System.Windows.Forms.Label()
        Me.LabelName = New System.Windows.Forms.Label()
        Me.TextBoxName = New System.Windows.Forms.TextBox()
        Me.LabelX = New System.Windows.Forms.Label()
        Me.TextBoxEasting = New System.Windows.Forms.TextBox()
        Me.LabelY = New System.Windows.Forms.Label()
        Me.TextBoxNorthing = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ComboBoxOverBorder = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TextBoxMaxAppliances = New System.Windows.Forms.TextBox()
        Me.ComboBoxStaffingSystem = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'cmdSave
        '
        Me.cmdSave.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdSave.Location = New System.Drawing.Point(172, 212)
        Me.cmdSave.Name = "cmdSave"
        Me.cmdSave.Size = New System.Drawing.Size(72, 25)
        Me.cmdSave.TabIndex = 3
        Me.cmdSave.Text = "Save"
        Me.cmdSave.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.Location = New System.Drawing.Point(250, 212)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(72, 26)
        Me.cmdCancel.TabIndex = 2
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'TextBoxId
        '
        Me.TextBoxId.Location = New System.Drawing.Point(100, 12)
        Me.TextBoxId.Name = "TextBoxId"
        Me.TextBoxId.Size = New System.Drawing.Size(200, 20)
        Me.TextBoxId.TabIndex = 4
        '
        'LabelId
        '
        Me.LabelId.AutoSize = True
        Me.LabelId.Location = New System.Drawing.Point(12, 15)
        Me.LabelId.Name = "LabelId"
        Me.LabelId.Size = New System.Drawing.Size(18, 13)
        Me.LabelId.TabIndex = 5
        Me.LabelId.Text = "ID"
        '
        'LabelName
        '
        Me.LabelName.AutoSize = True
        Me.LabelName.Location = New System.Drawing.Point(12, 41)
        Me.LabelName.Name = "LabelName"
        Me.LabelName.Size = New System.Drawing.Size(35, 13)
        Me.LabelName.TabIndex = 7
        Me.LabelName.Text = "Name"
        '
        'TextBoxName
        '
        Me.TextBoxName.Location = New System.Drawing.Point(100, 38)
        Me.TextBoxName.Name = "TextBoxName"
        Me.TextBoxName.Size = New System.Drawing.Size(200, 20)
        Me.TextBoxName.TabIndex = 6
        '
        'LabelX
        '
        Me.LabelX.AutoSize = True
        Me.LabelX.Location = New System.Drawing.Point(12, 67)
        Me.LabelX.Name = "LabelX"
        Me.LabelX.Size = New System.Drawing.Size(42, 13)
        Me.LabelX.TabIndex = 9
        Me.LabelX.Text = "Easting"
        '
        'TextBoxEasting
        '
        Me.TextBoxEasting.Location = New System.Drawing.Point(100, 64)
        Me.TextBoxEasting.Name = "TextBoxEasting"
        Me.TextBoxEasting.Size = New System.Drawing.Size(200, 20)
        Me.TextBoxEasting.TabIndex = 8
        '
        'LabelY
        '
        Me.LabelY.AutoSize = True
        Me.LabelY.Location = New System.Drawing.Point(12, 93)
        Me.LabelY.Name = "LabelY"
        Me.LabelY.Size = New System.Drawing.Size(47, 13)
        Me.LabelY.TabIndex = 11
        Me.LabelY.Text = "Northing"
        '
        'TextBoxNorthing
        '
        Me.TextBoxNorthing.Location = New System.Drawing.Point(100, 90)
        Me.TextBoxNorthing.Name = "TextBoxNorthing"
        Me.TextBoxNorthing.Size = New System.Drawing.Size(200, 20)
        Me.TextBoxNorthing.TabIndex = 10
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 120)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(64, 13)
        Me.Label1.TabIndex = 12
        Me.Label1.Text = "Over Border"
        '
        'ComboBoxOverBorder
        '
        Me.ComboBoxOverBorder.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxOverBorder.FormattingEnabled = True
        Me.ComboBoxOverBorder.Items.AddRange(New Object() {"Yes", "No"})
        Me.ComboBoxOverBorder.Location = New System.Drawing.Point(100, 116)
        Me.ComboBoxOverBorder.Name = "ComboBoxOverBorder"
        Me.ComboBoxOverBorder.Size = New System.Drawing.Size(73, 21)
        Me.ComboBoxOverBorder.TabIndex = 13
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 146)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(82, 13)
        Me.Label2.TabIndex = 15
        Me.Label2.Text = "Max Appliances"
        '
        'TextBoxMaxAppliances
        '
        Me.TextBoxMaxAppliances.Location = New System.Drawing.Point(100, 143)
        Me.TextBoxMaxAppliances.Name = "TextBoxMaxAppliances"
        Me.TextBoxMaxAppliances.Size = New System.Drawing.Size(73, 20)
        Me.TextBoxMaxAppliances.TabIndex = 14
        '
        'ComboBoxStaffingSystem
        '
        Me.ComboBoxStaffingSystem.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxStaffingSystem.FormattingEnabled = True
        Me.ComboBoxStaffingSystem.Location = New System.Drawing.Point(100, 169)
        Me.ComboBoxStaffingSystem.Name = "ComboBoxStaffingSystem"
        Me.ComboBoxStaffingSystem.Size = New System.Drawing.Size(200, 21)
        Me.ComboBoxStaffingSystem.TabIndex = 17
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 173)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(80, 13)
        Me.Label3.TabIndex = 16
        Me.Label3.Text = "Staffing System"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(306, 15)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(11, 13)
        Me.Label4.TabIndex = 18
        Me.Label4.Text = "*"
        Me.ToolTip1.SetToolTip(Me.Label4, "Mandatory field")
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(306, 67)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(11, 13)
        Me.Label5.TabIndex = 19
        Me.Label5.Text = "*"
        Me.ToolTip1.SetToolTip(Me.Label5, "Mandatory field")
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(306, 93)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(11, 13)
        Me.Label6.TabIndex = 20
        Me.Label6.Text = "*"
        Me.ToolTip1.SetToolTip(Me.Label6, "Mandatory field")
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(179, 120)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(11, 13)
        Me.Label7.TabIndex = 21
        Me.Label7.Text = "*"
        Me.ToolTip1.SetToolTip(Me.Label7, "Mandatory field")
        '
        'FormNewStation
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(334, 250)
        Me.ControlBox = False
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.ComboBoxStaffingSystem)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.TextBoxMaxAppliances)
        Me.Controls.Add(Me.ComboBoxOverBorder)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.LabelY)
        Me.Controls.Add(Me.TextBoxNorthing)
        Me.Controls.Add(Me.LabelX)
        Me.Controls.Add(Me.TextBoxEasting)
        Me.Controls.Add(Me.LabelName)
        Me.Controls.Add(Me.TextBoxName)
        Me.Controls.Add(Me.LabelId)
        Me.Controls.Add(Me.TextBoxId)
        Me.Controls.Add(Me.cmdSave)
        Me.Controls.Add(Me.cmdCancel)
        Me.Name = "FormNewStation"
        Me.Text = "New Station"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents cmdSave As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents TextBoxId As System.Windows.Forms.TextBox
    Friend WithEvents LabelId As System.Windows.Forms.Label
    Friend WithEvents LabelName As System.Windows.Forms.Label
    Friend WithEvents TextBoxName As System.Windows.Forms.TextBox
    Friend WithEvents LabelX As System.Windows.Forms.Label
    Friend WithEvents TextBoxEasting As System.Windows.Forms.TextBox
    Friend WithEvents LabelY As System.Windows.Forms.Label
    Friend WithEvents TextBoxNorthing As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ComboBoxOverBorder As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents TextBoxMaxAppliances As System.Windows.Forms.TextBox
    Friend WithEvents ComboBoxStaffingSystem As System.Windows.Forms.ComboBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
End Class
