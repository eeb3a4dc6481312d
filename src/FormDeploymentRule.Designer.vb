<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormDeploymentRule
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
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormDeploymentRule))
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TextBoxComment = New System.Windows.Forms.TextBox()
        Me.TextBoxName = New System.Windows.Forms.TextBox()
        Me.ButtonCreate = New System.Windows.Forms.Button()
        Me.ButtonClose = New System.Windows.Forms.Button()
        Me.ComboBoxIncidentColumn = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.DataGridViewElements = New System.Windows.Forms.DataGridView()
        Me.cbIncidentType = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.ColumnIncidentWildcard = New System.Windows.Forms.DataGridViewButtonColumn()
        Me.cbPropertyType = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.ColumnPropertyWildcard = New System.Windows.Forms.DataGridViewButtonColumn()
        Me.cbNamedPeriod = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.cbApplianceClass = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.textNumberAppliances = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ButtonTest = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        CType(Me.DataGridViewElements, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label2
        '
        Me.Label2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(30, 265)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(51, 13)
        Me.Label2.TabIndex = 31
        Me.Label2.Text = "Comment"
        '
        'Label1
        '
        Me.Label1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(30, 236)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(35, 13)
        Me.Label1.TabIndex = 30
        Me.Label1.Text = "Name"
        '
        'TextBoxComment
        '
        Me.TextBoxComment.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxComment.Location = New System.Drawing.Point(86, 262)
        Me.TextBoxComment.Name = "TextBoxComment"
        Me.TextBoxComment.Size = New System.Drawing.Size(716, 20)
        Me.TextBoxComment.TabIndex = 29
        '
        'TextBoxName
        '
        Me.TextBoxName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxName.Location = New System.Drawing.Point(86, 233)
        Me.TextBoxName.Name = "TextBoxName"
        Me.TextBoxName.Size = New System.Drawing.Size(233, 20)
        Me.TextBoxName.TabIndex = 28
        '
        'ButtonCreate
        '
        Me.ButtonCreate.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonCreate.Location = New System.Drawing.Point(609, 298)
        Me.ButtonCreate.Name = "ButtonCreate"
        Me.ButtonCreate.Size = New System.Drawing.Size(81, 27)
        Me.ButtonCreate.TabIndex = 27
        Me.ButtonCreate.Text = "Create"
        Me.ButtonCreate.UseVisualStyleBackColor = True
        '
        'ButtonClose
        '
        Me.ButtonClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonClose.Location = New System.Drawing.Point(721, 298)
        Me.ButtonClose.Name = "ButtonClose"
        Me.ButtonClose.Size = New System.Drawing.Size(81, 26)
        Me.ButtonClose.TabIndex = 26
        Me.ButtonClose.Text = "Close"
        Me.ButtonClose.UseVisualStyleBackColor = True
        '
        'ComboBoxIncidentColumn
        '
        Me.ComboBoxIncidentColumn.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxIncidentColumn.FormattingEnabled = True
        Me.ComboBoxIncidentColumn.Location = New System.Drawing.Point(130, 12)
        Me.ComboBoxIncidentColumn.Name = "ComboBoxIncidentColumn"
        Me.ComboBoxIncidentColumn.Size = New System.Drawing.Size(200, 21)
        Me.ComboBoxIncidentColumn.Sorted = True
        Me.ComboBoxIncidentColumn.TabIndex = 32
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(10, 15)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(114, 13)
        Me.Label3.TabIndex = 33
        Me.Label3.Text = "Base Incident Type on"
        '
        'DataGridViewElements
        '
        Me.DataGridViewElements.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DataGridViewElements.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridViewElements.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.cbIncidentType, Me.ColumnIncidentWildcard, Me.cbPropertyType, Me.ColumnPropertyWildcard, Me.cbNamedPeriod, Me.cbApplianceClass, Me.textNumberAppliances})
        Me.DataGridViewElements.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnKeystroke
        Me.DataGridViewElements.Location = New System.Drawing.Point(12, 49)
        Me.DataGridViewElements.MultiSelect = False
        Me.DataGridViewElements.Name = "DataGridViewElements"
        Me.DataGridViewElements.Size = New System.Drawing.Size(790, 168)
        Me.DataGridViewElements.TabIndex = 34
        '
        'cbIncidentType
        '
        Me.cbIncidentType.DisplayStyle = System.Windows.Forms.DataGridViewComboBoxDisplayStyle.ComboBox
        Me.cbIncidentType.HeaderText = "Incident Type"
        Me.cbIncidentType.Name = "cbIncidentType"
        Me.cbIncidentType.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.cbIncidentType.Width = 150
        '
        'ColumnIncidentWildcard
        '
        Me.ColumnIncidentWildcard.HeaderText = "**"
        Me.ColumnIncidentWildcard.Name = "ColumnIncidentWildcard"
        Me.ColumnIncidentWildcard.Text = "**"
        Me.ColumnIncidentWildcard.ToolTipText = "Add Incident Type wildcard"
        Me.ColumnIncidentWildcard.UseColumnTextForButtonValue = True
        Me.ColumnIncidentWildcard.Width = 30
        '
        'cbPropertyType
        '
        Me.cbPropertyType.DisplayStyle = System.Windows.Forms.DataGridViewComboBoxDisplayStyle.ComboBox
        Me.cbPropertyType.HeaderText = "Property Type"
        Me.cbPropertyType.Name = "cbPropertyType"
        Me.cbPropertyType.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.cbPropertyType.Width = 150
        '
        'ColumnPropertyWildcard
        '
        Me.ColumnPropertyWildcard.HeaderText = "**"
        Me.ColumnPropertyWildcard.Name = "ColumnPropertyWildcard"
        Me.ColumnPropertyWildcard.Text = "**"
        Me.ColumnPropertyWildcard.ToolTipText = "Add Property Type wildcard"
        Me.ColumnPropertyWildcard.UseColumnTextForButtonValue = True
        Me.ColumnPropertyWildcard.Width = 30
        '
        'cbNamedPeriod
        '
        Me.cbNamedPeriod.HeaderText = "Named Period"
        Me.cbNamedPeriod.Name = "cbNamedPeriod"
        Me.cbNamedPeriod.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.cbNamedPeriod.Width = 150
        '
        'cbApplianceClass
        '
        Me.cbApplianceClass.HeaderText = "Appliance Class"
        Me.cbApplianceClass.Name = "cbApplianceClass"
        Me.cbApplianceClass.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.cbApplianceClass.Width = 150
        '
        'textNumberAppliances
        '
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle1.NullValue = "1"
        Me.textNumberAppliances.DefaultCellStyle = DataGridViewCellStyle1
        Me.textNumberAppliances.HeaderText = "No Of"
        Me.textNumberAppliances.MaxInputLength = 3
        Me.textNumberAppliances.Name = "textNumberAppliances"
        Me.textNumberAppliances.Width = 60
        '
        'ButtonTest
        '
        Me.ButtonTest.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ButtonTest.Location = New System.Drawing.Point(12, 298)
        Me.ButtonTest.Name = "ButtonTest"
        Me.ButtonTest.Size = New System.Drawing.Size(81, 27)
        Me.ButtonTest.TabIndex = 35
        Me.ButtonTest.TabStop = False
        Me.ButtonTest.Text = "Test"
        Me.ToolTip1.SetToolTip(Me.ButtonTest, "Check whether incidents passing the current filters are covered by the deployment" & _
        " rules in the grid")
        Me.ButtonTest.UseVisualStyleBackColor = True
        '
        'FormDeploymentRule
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(814, 337)
        Me.Controls.Add(Me.ButtonTest)
        Me.Controls.Add(Me.DataGridViewElements)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.ComboBoxIncidentColumn)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.TextBoxComment)
        Me.Controls.Add(Me.TextBoxName)
        Me.Controls.Add(Me.ButtonCreate)
        Me.Controls.Add(Me.ButtonClose)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormDeploymentRule"
        Me.Text = "FormDeploymentRule"
        CType(Me.DataGridViewElements, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TextBoxComment As System.Windows.Forms.TextBox
    Friend WithEvents TextBoxName As System.Windows.Forms.TextBox
    Friend WithEvents ButtonCreate As System.Windows.Forms.Button
    Friend WithEvents ButtonClose As System.Windows.Forms.Button
    Friend WithEvents ComboBoxIncidentColumn As System.Windows.Forms.ComboBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents DataGridViewElements As System.Windows.Forms.DataGridView
    Friend WithEvents cbIncidentType As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents ColumnIncidentWildcard As System.Windows.Forms.DataGridViewButtonColumn
    Friend WithEvents cbPropertyType As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents ColumnPropertyWildcard As System.Windows.Forms.DataGridViewButtonColumn
    Friend WithEvents cbNamedPeriod As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents cbApplianceClass As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents textNumberAppliances As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ButtonTest As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
End Class
