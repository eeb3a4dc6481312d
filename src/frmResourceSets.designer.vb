<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmResourceSets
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
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmResourceSets))
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.dg = New System.Windows.Forms.DataGridView()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtComment = New System.Windows.Forms.TextBox()
        Me.txtTableName = New System.Windows.Forms.TextBox()
        Me.cmdCreateRSSet = New System.Windows.Forms.Button()
        Me.DataGridViewTextBoxColumn1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Vehicle = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.Shift = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.Staffing = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.Station = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.Prioritisation = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.Number = New System.Windows.Forms.DataGridViewTextBoxColumn()
        CType(Me.dg, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cmdClose
        '
        Me.cmdClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdClose.Location = New System.Drawing.Point(456, 443)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(81, 26)
        Me.cmdClose.TabIndex = 2
        Me.cmdClose.Text = "Close"
        Me.cmdClose.UseVisualStyleBackColor = True
        '
        'dg
        '
        Me.dg.AllowUserToOrderColumns = True
        Me.dg.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dg.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dg.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Vehicle, Me.Shift, Me.Staffing, Me.Station, Me.Prioritisation, Me.Number})
        Me.dg.Location = New System.Drawing.Point(13, 12)
        Me.dg.MultiSelect = False
        Me.dg.Name = "dg"
        Me.dg.Size = New System.Drawing.Size(524, 354)
        Me.dg.TabIndex = 3
        '
        'Label2
        '
        Me.Label2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(29, 410)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(51, 13)
        Me.Label2.TabIndex = 11
        Me.Label2.Text = "Comment"
        '
        'Label1
        '
        Me.Label1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(29, 381)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(35, 13)
        Me.Label1.TabIndex = 10
        Me.Label1.Text = "Name"
        '
        'txtComment
        '
        Me.txtComment.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.txtComment.Location = New System.Drawing.Point(85, 407)
        Me.txtComment.Name = "txtComment"
        Me.txtComment.Size = New System.Drawing.Size(352, 20)
        Me.txtComment.TabIndex = 9
        '
        'txtTableName
        '
        Me.txtTableName.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.txtTableName.Location = New System.Drawing.Point(85, 378)
        Me.txtTableName.Name = "txtTableName"
        Me.txtTableName.Size = New System.Drawing.Size(89, 20)
        Me.txtTableName.TabIndex = 8
        '
        'cmdCreateRSSet
        '
        Me.cmdCreateRSSet.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCreateRSSet.Location = New System.Drawing.Point(369, 443)
        Me.cmdCreateRSSet.Name = "cmdCreateRSSet"
        Me.cmdCreateRSSet.Size = New System.Drawing.Size(81, 27)
        Me.cmdCreateRSSet.TabIndex = 7
        Me.cmdCreateRSSet.Text = "Create"
        Me.cmdCreateRSSet.UseVisualStyleBackColor = True
        '
        'DataGridViewTextBoxColumn1
        '
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle4.NullValue = "1"
        Me.DataGridViewTextBoxColumn1.DefaultCellStyle = DataGridViewCellStyle4
        Me.DataGridViewTextBoxColumn1.HeaderText = "No Of"
        Me.DataGridViewTextBoxColumn1.MaxInputLength = 3
        Me.DataGridViewTextBoxColumn1.Name = "DataGridViewTextBoxColumn1"
        Me.DataGridViewTextBoxColumn1.Width = 60
        '
        'Vehicle
        '
        Me.Vehicle.HeaderText = "Vehicle"
        Me.Vehicle.Name = "Vehicle"
        Me.Vehicle.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        '
        'Shift
        '
        Me.Shift.HeaderText = "Shift"
        Me.Shift.Name = "Shift"
        Me.Shift.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        '
        'Staffing
        '
        Me.Staffing.HeaderText = "Staffing"
        Me.Staffing.Name = "Staffing"
        Me.Staffing.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.Staffing.Visible = False
        '
        'Station
        '
        Me.Station.HeaderText = "Station"
        Me.Station.Name = "Station"
        Me.Station.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        '
        'Prioritisation
        '
        Me.Prioritisation.HeaderText = "T/O Prioritisation"
        Me.Prioritisation.Name = "Prioritisation"
        Me.Prioritisation.ToolTipText = "Turnout Prioritisation"
        '
        'Number
        '
        DataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle5.NullValue = "1"
        Me.Number.DefaultCellStyle = DataGridViewCellStyle5
        Me.Number.HeaderText = "No Of"
        Me.Number.MaxInputLength = 3
        Me.Number.Name = "Number"
        Me.Number.Width = 60
        '
        'frmResourceSets
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(552, 482)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txtComment)
        Me.Controls.Add(Me.txtTableName)
        Me.Controls.Add(Me.cmdCreateRSSet)
        Me.Controls.Add(Me.dg)
        Me.Controls.Add(Me.cmdClose)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmResourceSets"
        Me.Text = "Create a Resource Set"
        CType(Me.dg, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents dg As System.Windows.Forms.DataGridView
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtComment As System.Windows.Forms.TextBox
    Friend WithEvents txtTableName As System.Windows.Forms.TextBox
    Friend WithEvents cmdCreateRSSet As System.Windows.Forms.Button
    Friend WithEvents DataGridViewTextBoxColumn1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Vehicle As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents Shift As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents Staffing As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents Station As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents Prioritisation As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents Number As System.Windows.Forms.DataGridViewTextBoxColumn
End Class
