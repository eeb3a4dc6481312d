<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSetLifeRisk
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSetLifeRisk))
        Me.cmdClose = New System.Windows.Forms.Button
        Me.Label1 = New System.Windows.Forms.Label
        Me.lblAttributeLabel = New System.Windows.Forms.Label
        Me.cbOverlays = New System.Windows.Forms.ComboBox
        Me.cbProperties = New System.Windows.Forms.ComboBox
        Me.rbCategoryInOverlay = New System.Windows.Forms.RadioButton
        Me.rbCategoryInDatabase = New System.Windows.Forms.RadioButton
        Me.cmdSetLifeRisks = New System.Windows.Forms.Button
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.prgBar1 = New System.Windows.Forms.ProgressBar
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.cmdSave = New System.Windows.Forms.Button
        Me.lvEntities = New System.Windows.Forms.ListView
        Me.col1 = New System.Windows.Forms.ColumnHeader
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdClose
        '
        Me.cmdClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdClose.Location = New System.Drawing.Point(467, 388)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(62, 25)
        Me.cmdClose.TabIndex = 1
        Me.cmdClose.Text = "Close"
        Me.cmdClose.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(29, 77)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(90, 13)
        Me.Label1.TabIndex = 8
        Me.Label1.Text = "Life Risk Overlay:"
        '
        'lblAttributeLabel
        '
        Me.lblAttributeLabel.AutoSize = True
        Me.lblAttributeLabel.Location = New System.Drawing.Point(29, 104)
        Me.lblAttributeLabel.Name = "lblAttributeLabel"
        Me.lblAttributeLabel.Size = New System.Drawing.Size(78, 13)
        Me.lblAttributeLabel.TabIndex = 9
        Me.lblAttributeLabel.Text = "Property name:"
        '
        'cbOverlays
        '
        Me.cbOverlays.FormattingEnabled = True
        Me.cbOverlays.Location = New System.Drawing.Point(125, 74)
        Me.cbOverlays.Name = "cbOverlays"
        Me.cbOverlays.Size = New System.Drawing.Size(173, 21)
        Me.cbOverlays.TabIndex = 10
        '
        'cbProperties
        '
        Me.cbProperties.FormattingEnabled = True
        Me.cbProperties.Location = New System.Drawing.Point(125, 101)
        Me.cbProperties.Name = "cbProperties"
        Me.cbProperties.Size = New System.Drawing.Size(173, 21)
        Me.cbProperties.TabIndex = 11
        '
        'rbCategoryInOverlay
        '
        Me.rbCategoryInOverlay.AutoSize = True
        Me.rbCategoryInOverlay.Location = New System.Drawing.Point(9, 22)
        Me.rbCategoryInOverlay.Name = "rbCategoryInOverlay"
        Me.rbCategoryInOverlay.Size = New System.Drawing.Size(380, 17)
        Me.rbCategoryInOverlay.TabIndex = 12
        Me.rbCategoryInOverlay.TabStop = True
        Me.rbCategoryInOverlay.Text = "Take Life Risk category directly from the spatial item containing the incident"
        Me.rbCategoryInOverlay.UseVisualStyleBackColor = True
        '
        'rbCategoryInDatabase
        '
        Me.rbCategoryInDatabase.AutoSize = True
        Me.rbCategoryInDatabase.Location = New System.Drawing.Point(9, 45)
        Me.rbCategoryInDatabase.Name = "rbCategoryInDatabase"
        Me.rbCategoryInDatabase.Size = New System.Drawing.Size(499, 17)
        Me.rbCategoryInDatabase.TabIndex = 13
        Me.rbCategoryInDatabase.TabStop = True
        Me.rbCategoryInDatabase.Text = "Take Life Risk category from the database by matching the 'name' of the item cont" & _
            "aining the incident"
        Me.rbCategoryInDatabase.UseVisualStyleBackColor = True
        '
        'cmdSetLifeRisks
        '
        Me.cmdSetLifeRisks.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdSetLifeRisks.Location = New System.Drawing.Point(125, 128)
        Me.cmdSetLifeRisks.Name = "cmdSetLifeRisks"
        Me.cmdSetLifeRisks.Size = New System.Drawing.Size(173, 25)
        Me.cmdSetLifeRisks.TabIndex = 14
        Me.cmdSetLifeRisks.Text = "Set Life Risk Categories"
        Me.cmdSetLifeRisks.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.prgBar1)
        Me.GroupBox1.Controls.Add(Me.cbOverlays)
        Me.GroupBox1.Controls.Add(Me.cmdSetLifeRisks)
        Me.GroupBox1.Controls.Add(Me.lblAttributeLabel)
        Me.GroupBox1.Controls.Add(Me.rbCategoryInDatabase)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.rbCategoryInOverlay)
        Me.GroupBox1.Controls.Add(Me.cbProperties)
        Me.GroupBox1.Location = New System.Drawing.Point(6, 6)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(522, 165)
        Me.GroupBox1.TabIndex = 15
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Set Life Risk on Incidents"
        '
        'prgBar1
        '
        Me.prgBar1.Location = New System.Drawing.Point(308, 128)
        Me.prgBar1.Name = "prgBar1"
        Me.prgBar1.Size = New System.Drawing.Size(208, 24)
        Me.prgBar1.TabIndex = 16
        Me.prgBar1.Visible = False
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.cmdSave)
        Me.GroupBox2.Controls.Add(Me.lvEntities)
        Me.GroupBox2.Location = New System.Drawing.Point(6, 189)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(522, 192)
        Me.GroupBox2.TabIndex = 17
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Set Life Risk Analysis Filter"
        '
        'cmdSave
        '
        Me.cmdSave.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdSave.Location = New System.Drawing.Point(454, 150)
        Me.cmdSave.Name = "cmdSave"
        Me.cmdSave.Size = New System.Drawing.Size(62, 25)
        Me.cmdSave.TabIndex = 18
        Me.cmdSave.Text = "Save"
        Me.cmdSave.UseVisualStyleBackColor = True
        '
        'lvEntities
        '
        Me.lvEntities.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lvEntities.CheckBoxes = True
        Me.lvEntities.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.col1})
        Me.lvEntities.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.lvEntities.Location = New System.Drawing.Point(9, 19)
        Me.lvEntities.Name = "lvEntities"
        Me.lvEntities.Size = New System.Drawing.Size(439, 156)
        Me.lvEntities.TabIndex = 10
        Me.lvEntities.UseCompatibleStateImageBehavior = False
        Me.lvEntities.View = System.Windows.Forms.View.Details
        '
        'col1
        '
        Me.col1.Width = 355
        '
        'frmSetLifeRisk
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(541, 425)
        Me.ControlBox = False
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.cmdClose)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmSetLifeRisk"
        Me.Text = "Incident Life Risks"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lblAttributeLabel As System.Windows.Forms.Label
    Friend WithEvents cbOverlays As System.Windows.Forms.ComboBox
    Friend WithEvents cbProperties As System.Windows.Forms.ComboBox
    Friend WithEvents rbCategoryInOverlay As System.Windows.Forms.RadioButton
    Friend WithEvents rbCategoryInDatabase As System.Windows.Forms.RadioButton
    Friend WithEvents cmdSetLifeRisks As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents prgBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents lvEntities As System.Windows.Forms.ListView
    Friend WithEvents col1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents cmdSave As System.Windows.Forms.Button
End Class
