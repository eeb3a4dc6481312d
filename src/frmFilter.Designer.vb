<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmFilter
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmFilter))
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdSave = New System.Windows.Forms.Button()
        Me.cmdSelectAll = New System.Windows.Forms.Button()
        Me.cmdSelectNone = New System.Windows.Forms.Button()
        Me.cmdSelectAllOB = New System.Windows.Forms.Button()
        Me.cmdSelectNoneOB = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.lvEntities = New System.Windows.Forms.ListView()
        Me.col1 = New System.Windows.Forms.ColumnHeader()
        Me.col2 = New System.Windows.Forms.ColumnHeader()
        Me.gbIncidentCategory = New System.Windows.Forms.GroupBox()
        Me.cbIncidentCategory = New System.Windows.Forms.ComboBox()
        Me.cmdSelectIncidentCategory = New System.Windows.Forms.Button()
        Me.gbIncidentCategory.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.Location = New System.Drawing.Point(336, 392)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(72, 26)
        Me.cmdCancel.TabIndex = 0
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cmdSave
        '
        Me.cmdSave.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdSave.Location = New System.Drawing.Point(258, 392)
        Me.cmdSave.Name = "cmdSave"
        Me.cmdSave.Size = New System.Drawing.Size(72, 25)
        Me.cmdSave.TabIndex = 1
        Me.cmdSave.Text = "Save"
        Me.cmdSave.UseVisualStyleBackColor = True
        '
        'cmdSelectAll
        '
        Me.cmdSelectAll.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdSelectAll.Location = New System.Drawing.Point(336, 48)
        Me.cmdSelectAll.Name = "cmdSelectAll"
        Me.cmdSelectAll.Size = New System.Drawing.Size(72, 25)
        Me.cmdSelectAll.TabIndex = 3
        Me.cmdSelectAll.Text = "Select All"
        Me.cmdSelectAll.UseVisualStyleBackColor = True
        '
        'cmdSelectNone
        '
        Me.cmdSelectNone.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdSelectNone.Location = New System.Drawing.Point(336, 79)
        Me.cmdSelectNone.Name = "cmdSelectNone"
        Me.cmdSelectNone.Size = New System.Drawing.Size(72, 25)
        Me.cmdSelectNone.TabIndex = 4
        Me.cmdSelectNone.Text = "Clear All"
        Me.cmdSelectNone.UseVisualStyleBackColor = True
        '
        'cmdSelectAllOB
        '
        Me.cmdSelectAllOB.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdSelectAllOB.Location = New System.Drawing.Point(336, 110)
        Me.cmdSelectAllOB.Name = "cmdSelectAllOB"
        Me.cmdSelectAllOB.Size = New System.Drawing.Size(72, 25)
        Me.cmdSelectAllOB.TabIndex = 5
        Me.cmdSelectAllOB.Text = "Select OB"
        Me.cmdSelectAllOB.UseVisualStyleBackColor = True
        '
        'cmdSelectNoneOB
        '
        Me.cmdSelectNoneOB.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdSelectNoneOB.Location = New System.Drawing.Point(336, 141)
        Me.cmdSelectNoneOB.Name = "cmdSelectNoneOB"
        Me.cmdSelectNoneOB.Size = New System.Drawing.Size(72, 25)
        Me.cmdSelectNoneOB.TabIndex = 6
        Me.cmdSelectNoneOB.Text = "Clear OB"
        Me.cmdSelectNoneOB.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(10, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(199, 13)
        Me.Label1.TabIndex = 7
        Me.Label1.Text = "Analysis will be limited to checked items. "
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(10, 22)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(242, 13)
        Me.Label2.TabIndex = 8
        Me.Label2.Text = "Note, if none are checked then no filter is applied."
        '
        'lvEntities
        '
        Me.lvEntities.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lvEntities.CheckBoxes = True
        Me.lvEntities.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.col1, Me.col2})
        Me.lvEntities.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.lvEntities.Location = New System.Drawing.Point(12, 48)
        Me.lvEntities.Name = "lvEntities"
        Me.lvEntities.Size = New System.Drawing.Size(318, 338)
        Me.lvEntities.TabIndex = 9
        Me.lvEntities.UseCompatibleStateImageBehavior = False
        Me.lvEntities.View = System.Windows.Forms.View.Details
        '
        'col1
        '
        Me.col1.Width = 150
        '
        'col2
        '
        Me.col2.Width = 120
        '
        'gbIncidentCategory
        '
        Me.gbIncidentCategory.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbIncidentCategory.Controls.Add(Me.cbIncidentCategory)
        Me.gbIncidentCategory.Controls.Add(Me.cmdSelectIncidentCategory)
        Me.gbIncidentCategory.Location = New System.Drawing.Point(334, 172)
        Me.gbIncidentCategory.Name = "gbIncidentCategory"
        Me.gbIncidentCategory.Size = New System.Drawing.Size(78, 75)
        Me.gbIncidentCategory.TabIndex = 10
        Me.gbIncidentCategory.TabStop = False
        Me.gbIncidentCategory.Text = "Category"
        Me.gbIncidentCategory.Visible = False
        '
        'cbIncidentCategory
        '
        Me.cbIncidentCategory.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbIncidentCategory.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbIncidentCategory.DropDownWidth = 106
        Me.cbIncidentCategory.FormattingEnabled = True
        Me.cbIncidentCategory.Location = New System.Drawing.Point(2, 19)
        Me.cbIncidentCategory.Name = "cbIncidentCategory"
        Me.cbIncidentCategory.Size = New System.Drawing.Size(68, 21)
        Me.cbIncidentCategory.TabIndex = 8
        '
        'cmdSelectIncidentCategory
        '
        Me.cmdSelectIncidentCategory.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdSelectIncidentCategory.Location = New System.Drawing.Point(2, 44)
        Me.cmdSelectIncidentCategory.Name = "cmdSelectIncidentCategory"
        Me.cmdSelectIncidentCategory.Size = New System.Drawing.Size(72, 25)
        Me.cmdSelectIncidentCategory.TabIndex = 7
        Me.cmdSelectIncidentCategory.Text = "Select"
        Me.cmdSelectIncidentCategory.UseVisualStyleBackColor = True
        '
        'frmFilter
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(416, 428)
        Me.ControlBox = False
        Me.Controls.Add(Me.gbIncidentCategory)
        Me.Controls.Add(Me.lvEntities)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.cmdSelectNoneOB)
        Me.Controls.Add(Me.cmdSelectAllOB)
        Me.Controls.Add(Me.cmdSelectNone)
        Me.Controls.Add(Me.cmdSelectAll)
        Me.Controls.Add(Me.cmdSave)
        Me.Controls.Add(Me.cmdCancel)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmFilter"
        Me.Text = "frmFilter"
        Me.gbIncidentCategory.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdSave As System.Windows.Forms.Button
    Friend WithEvents cmdSelectAll As System.Windows.Forms.Button
    Friend WithEvents cmdSelectNone As System.Windows.Forms.Button
    Friend WithEvents cmdSelectAllOB As System.Windows.Forms.Button
    Friend WithEvents cmdSelectNoneOB As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents lvEntities As System.Windows.Forms.ListView
    Friend WithEvents col1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents col2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents gbIncidentCategory As System.Windows.Forms.GroupBox
    Friend WithEvents cbIncidentCategory As System.Windows.Forms.ComboBox
    Friend WithEvents cmdSelectIncidentCategory As System.Windows.Forms.Button
End Class
