<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormVehicleClassResourceSharing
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormVehicleClassResourceSharing))
        Me.ButtonSave = New System.Windows.Forms.Button()
        Me.ButtonClose = New System.Windows.Forms.Button()
        Me.DataGridViewResourceSharing = New System.Windows.Forms.DataGridView()
        Me.ComboBoxVehicleClass = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.ComboBoxResourcedBy = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.Label1 = New System.Windows.Forms.Label()
        CType(Me.DataGridViewResourceSharing, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ButtonSave
        '
        Me.ButtonSave.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonSave.Location = New System.Drawing.Point(256, 241)
        Me.ButtonSave.Name = "ButtonSave"
        Me.ButtonSave.Size = New System.Drawing.Size(81, 27)
        Me.ButtonSave.TabIndex = 29
        Me.ButtonSave.Text = "Save"
        Me.ButtonSave.UseVisualStyleBackColor = True
        '
        'ButtonClose
        '
        Me.ButtonClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonClose.Location = New System.Drawing.Point(368, 241)
        Me.ButtonClose.Name = "ButtonClose"
        Me.ButtonClose.Size = New System.Drawing.Size(81, 26)
        Me.ButtonClose.TabIndex = 28
        Me.ButtonClose.Text = "Close"
        Me.ButtonClose.UseVisualStyleBackColor = True
        '
        'DataGridViewResourceSharing
        '
        Me.DataGridViewResourceSharing.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or (System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)), System.Windows.Forms.AnchorStyles)
        Me.DataGridViewResourceSharing.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridViewResourceSharing.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ComboBoxVehicleClass, Me.ComboBoxResourcedBy})
        Me.DataGridViewResourceSharing.Location = New System.Drawing.Point(13, 48)
        Me.DataGridViewResourceSharing.Name = "DataGridViewResourceSharing"
        Me.DataGridViewResourceSharing.Size = New System.Drawing.Size(436, 176)
        Me.DataGridViewResourceSharing.TabIndex = 30
        '
        'ComboBoxVehicleClass
        '
        Me.ComboBoxVehicleClass.HeaderText = "Vehicle with no staff"
        Me.ComboBoxVehicleClass.Name = "ComboBoxVehicleClass"
        Me.ComboBoxVehicleClass.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.ComboBoxVehicleClass.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.ComboBoxVehicleClass.Width = 180
        '
        'ComboBoxResourcedBy
        '
        Me.ComboBoxResourcedBy.HeaderText = "Staffed by"
        Me.ComboBoxResourcedBy.Name = "ComboBoxResourcedBy"
        Me.ComboBoxResourcedBy.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.ComboBoxResourcedBy.Width = 180
        '
        'Label1
        '
        Me.Label1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label1.Location = New System.Drawing.Point(12, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(437, 36)
        Me.Label1.TabIndex = 31
        Me.Label1.Text = "Define whether a vehicle class has to be resourced by the crew of another vehicle " & _
    "class"
        '
        'FormVehicleClassResourceSharing
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(461, 279)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.DataGridViewResourceSharing)
        Me.Controls.Add(Me.ButtonSave)
        Me.Controls.Add(Me.ButtonClose)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormVehicleClassResourceSharing"
        Me.Text = "Dual Staffing"
        CType(Me.DataGridViewResourceSharing, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ButtonSave As System.Windows.Forms.Button
    Friend WithEvents ButtonClose As System.Windows.Forms.Button
    Friend WithEvents DataGridViewResourceSharing As System.Windows.Forms.DataGridView
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ComboBoxVehicleClass As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents ComboBoxResourcedBy As System.Windows.Forms.DataGridViewComboBoxColumn
End Class
