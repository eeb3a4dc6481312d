<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormVehicleIncidentMapping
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
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormVehicleIncidentMapping))
        Me.ButtonSave = New System.Windows.Forms.Button()
        Me.ButtonClose = New System.Windows.Forms.Button()
        Me.DataGridViewElements = New System.Windows.Forms.DataGridView()
        Me.ComboBoxVc = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.ComboBoxIncidentCode = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.ComboBoxMustAccompany = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.ComboBoxQualifier = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.textPara1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ComboBoxNamedPeriod = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.DataGridViewTextBoxColumn1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Label1 = New System.Windows.Forms.Label()
        CType(Me.DataGridViewElements, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ButtonSave
        '
        Me.ButtonSave.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonSave.Location = New System.Drawing.Point(686, 249)
        Me.ButtonSave.Name = "ButtonSave"
        Me.ButtonSave.Size = New System.Drawing.Size(81, 27)
        Me.ButtonSave.TabIndex = 31
        Me.ButtonSave.Text = "Save"
        Me.ButtonSave.UseVisualStyleBackColor = True
        '
        'ButtonClose
        '
        Me.ButtonClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonClose.Location = New System.Drawing.Point(798, 249)
        Me.ButtonClose.Name = "ButtonClose"
        Me.ButtonClose.Size = New System.Drawing.Size(81, 26)
        Me.ButtonClose.TabIndex = 30
        Me.ButtonClose.Text = "Close"
        Me.ButtonClose.UseVisualStyleBackColor = True
        '
        'DataGridViewElements
        '
        Me.DataGridViewElements.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DataGridViewElements.ColumnHeadersHeight = 21
        Me.DataGridViewElements.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.DataGridViewElements.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ComboBoxVc, Me.ComboBoxIncidentCode, Me.ComboBoxMustAccompany, Me.ComboBoxQualifier, Me.textPara1, Me.ComboBoxNamedPeriod})
        Me.DataGridViewElements.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnKeystroke
        Me.DataGridViewElements.Location = New System.Drawing.Point(6, 35)
        Me.DataGridViewElements.MultiSelect = False
        Me.DataGridViewElements.Name = "DataGridViewElements"
        Me.DataGridViewElements.Size = New System.Drawing.Size(873, 208)
        Me.DataGridViewElements.TabIndex = 35
        '
        'ComboBoxVc
        '
        Me.ComboBoxVc.HeaderText = "Vehicle Class"
        Me.ComboBoxVc.Name = "ComboBoxVc"
        Me.ComboBoxVc.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.ComboBoxVc.Width = 180
        '
        'ComboBoxIncidentCode
        '
        Me.ComboBoxIncidentCode.DividerWidth = 5
        Me.ComboBoxIncidentCode.HeaderText = "Incident Code"
        Me.ComboBoxIncidentCode.Name = "ComboBoxIncidentCode"
        Me.ComboBoxIncidentCode.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.ComboBoxIncidentCode.Width = 150
        '
        'ComboBoxMustAccompany
        '
        Me.ComboBoxMustAccompany.HeaderText = "[ Accompany/Replace"
        Me.ComboBoxMustAccompany.Name = "ComboBoxMustAccompany"
        Me.ComboBoxMustAccompany.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.ComboBoxMustAccompany.Width = 180
        '
        'ComboBoxQualifier
        '
        Me.ComboBoxQualifier.HeaderText = "Qualifier"
        Me.ComboBoxQualifier.Name = "ComboBoxQualifier"
        Me.ComboBoxQualifier.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.ComboBoxQualifier.Width = 70
        '
        'textPara1
        '
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.textPara1.DefaultCellStyle = DataGridViewCellStyle1
        Me.textPara1.DividerWidth = 5
        Me.textPara1.HeaderText = "Parameter ]"
        Me.textPara1.MaxInputLength = 3
        Me.textPara1.Name = "textPara1"
        Me.textPara1.Width = 70
        '
        'ComboBoxNamedPeriod
        '
        Me.ComboBoxNamedPeriod.HeaderText = "[ Named Period ]"
        Me.ComboBoxNamedPeriod.Name = "ComboBoxNamedPeriod"
        Me.ComboBoxNamedPeriod.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.ComboBoxNamedPeriod.Width = 150
        '
        'DataGridViewTextBoxColumn1
        '
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle2.NullValue = "1"
        Me.DataGridViewTextBoxColumn1.DefaultCellStyle = DataGridViewCellStyle2
        Me.DataGridViewTextBoxColumn1.DividerWidth = 3
        Me.DataGridViewTextBoxColumn1.HeaderText = "Parameter"
        Me.DataGridViewTextBoxColumn1.MaxInputLength = 3
        Me.DataGridViewTextBoxColumn1.Name = "DataGridViewTextBoxColumn1"
        Me.DataGridViewTextBoxColumn1.Width = 60
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(7, 10)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(578, 13)
        Me.Label1.TabIndex = 36
        Me.Label1.Text = "Mandatory: Vehicle Class, Incident Code  [Optional: Accompany/Replace, Qualifier," &
    " Parameter]  [Optional: Named Period]"
        '
        'FormVehicleIncidentMapping
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(891, 287)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.DataGridViewElements)
        Me.Controls.Add(Me.ButtonSave)
        Me.Controls.Add(Me.ButtonClose)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormVehicleIncidentMapping"
        Me.Text = "Vehicle - Incident Mapping"
        CType(Me.DataGridViewElements, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ButtonSave As System.Windows.Forms.Button
    Friend WithEvents ButtonClose As System.Windows.Forms.Button
    Friend WithEvents DataGridViewElements As System.Windows.Forms.DataGridView
    Friend WithEvents DataGridViewTextBoxColumn1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ComboBoxVc As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents ComboBoxIncidentCode As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents ComboBoxMustAccompany As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents ComboBoxQualifier As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents textPara1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ComboBoxNamedPeriod As System.Windows.Forms.DataGridViewComboBoxColumn
End Class
