<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormNamedPeriod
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormNamedPeriod))
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TextBoxComment = New System.Windows.Forms.TextBox()
        Me.TextBoxName = New System.Windows.Forms.TextBox()
        Me.ButtonCreate = New System.Windows.Forms.Button()
        Me.ButtonClose = New System.Windows.Forms.Button()
        Me.DataGridViewElements = New System.Windows.Forms.DataGridView()
        Me.startTime = New Talbenor.WorkloadModeller.GridTimeControl()
        Me.endTime = New Talbenor.WorkloadModeller.GridTimeControl()
        Me.chkMonday = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.chkTuesday = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.chkWednesday = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.chkThursday = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.chkFriday = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.chkSaturday = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.chkSunday = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.cmdSelectAllDays = New System.Windows.Forms.DataGridViewButtonColumn()
        Me.cmdSelectNoDays = New System.Windows.Forms.DataGridViewButtonColumn()
        Me.cbFromDay = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.cbFromMonth = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.textFromYear = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.cbToDay = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.cbToMonth = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.textToYear = New System.Windows.Forms.DataGridViewTextBoxColumn()
        CType(Me.DataGridViewElements, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label2
        '
        Me.Label2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(30, 265)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(51, 13)
        Me.Label2.TabIndex = 24
        Me.Label2.Text = "Comment"
        '
        'Label1
        '
        Me.Label1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(30, 236)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(35, 13)
        Me.Label1.TabIndex = 23
        Me.Label1.Text = "Name"
        '
        'TextBoxComment
        '
        Me.TextBoxComment.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxComment.Location = New System.Drawing.Point(86, 262)
        Me.TextBoxComment.Name = "TextBoxComment"
        Me.TextBoxComment.Size = New System.Drawing.Size(683, 20)
        Me.TextBoxComment.TabIndex = 22
        '
        'TextBoxName
        '
        Me.TextBoxName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxName.Location = New System.Drawing.Point(86, 233)
        Me.TextBoxName.Name = "TextBoxName"
        Me.TextBoxName.Size = New System.Drawing.Size(200, 20)
        Me.TextBoxName.TabIndex = 21
        '
        'ButtonCreate
        '
        Me.ButtonCreate.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonCreate.Location = New System.Drawing.Point(576, 298)
        Me.ButtonCreate.Name = "ButtonCreate"
        Me.ButtonCreate.Size = New System.Drawing.Size(81, 27)
        Me.ButtonCreate.TabIndex = 20
        Me.ButtonCreate.Text = "Create"
        Me.ButtonCreate.UseVisualStyleBackColor = True
        '
        'ButtonClose
        '
        Me.ButtonClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonClose.Location = New System.Drawing.Point(688, 298)
        Me.ButtonClose.Name = "ButtonClose"
        Me.ButtonClose.Size = New System.Drawing.Size(81, 26)
        Me.ButtonClose.TabIndex = 19
        Me.ButtonClose.Text = "Close"
        Me.ButtonClose.UseVisualStyleBackColor = True
        '
        'DataGridViewElements
        '
        Me.DataGridViewElements.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DataGridViewElements.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridViewElements.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.startTime, Me.endTime, Me.chkMonday, Me.chkTuesday, Me.chkWednesday, Me.chkThursday, Me.chkFriday, Me.chkSaturday, Me.chkSunday, Me.cmdSelectAllDays, Me.cmdSelectNoDays, Me.cbFromDay, Me.cbFromMonth, Me.textFromYear, Me.cbToDay, Me.cbToMonth, Me.textToYear})
        Me.DataGridViewElements.Location = New System.Drawing.Point(12, 11)
        Me.DataGridViewElements.Name = "DataGridViewElements"
        Me.DataGridViewElements.Size = New System.Drawing.Size(757, 205)
        Me.DataGridViewElements.TabIndex = 26
        '
        'startTime
        '
        Me.startTime.HeaderText = "Start"
        Me.startTime.Name = "startTime"
        Me.startTime.Width = 70
        '
        'endTime
        '
        Me.endTime.HeaderText = "End"
        Me.endTime.Name = "endTime"
        Me.endTime.Width = 70
        '
        'chkMonday
        '
        Me.chkMonday.HeaderText = "M"
        Me.chkMonday.Name = "chkMonday"
        Me.chkMonday.ToolTipText = "Monday"
        Me.chkMonday.Width = 20
        '
        'chkTuesday
        '
        Me.chkTuesday.HeaderText = "T"
        Me.chkTuesday.Name = "chkTuesday"
        Me.chkTuesday.ToolTipText = "Tuesday"
        Me.chkTuesday.Width = 20
        '
        'chkWednesday
        '
        Me.chkWednesday.HeaderText = "W"
        Me.chkWednesday.Name = "chkWednesday"
        Me.chkWednesday.ToolTipText = "Wednesday"
        Me.chkWednesday.Width = 20
        '
        'chkThursday
        '
        Me.chkThursday.HeaderText = "T"
        Me.chkThursday.Name = "chkThursday"
        Me.chkThursday.ToolTipText = "Thursday"
        Me.chkThursday.Width = 20
        '
        'chkFriday
        '
        Me.chkFriday.HeaderText = "F"
        Me.chkFriday.Name = "chkFriday"
        Me.chkFriday.ToolTipText = "Friday"
        Me.chkFriday.Width = 20
        '
        'chkSaturday
        '
        Me.chkSaturday.HeaderText = "S"
        Me.chkSaturday.Name = "chkSaturday"
        Me.chkSaturday.ToolTipText = "Saturday"
        Me.chkSaturday.Width = 20
        '
        'chkSunday
        '
        Me.chkSunday.HeaderText = "S"
        Me.chkSunday.Name = "chkSunday"
        Me.chkSunday.ToolTipText = "Sunday"
        Me.chkSunday.Width = 20
        '
        'cmdSelectAllDays
        '
        Me.cmdSelectAllDays.HeaderText = "All"
        Me.cmdSelectAllDays.Name = "cmdSelectAllDays"
        Me.cmdSelectAllDays.Text = "All"
        Me.cmdSelectAllDays.ToolTipText = "Select all days"
        Me.cmdSelectAllDays.UseColumnTextForButtonValue = True
        Me.cmdSelectAllDays.Width = 40
        '
        'cmdSelectNoDays
        '
        Me.cmdSelectNoDays.HeaderText = "None"
        Me.cmdSelectNoDays.Name = "cmdSelectNoDays"
        Me.cmdSelectNoDays.Text = "None"
        Me.cmdSelectNoDays.ToolTipText = "De-select all days"
        Me.cmdSelectNoDays.UseColumnTextForButtonValue = True
        Me.cmdSelectNoDays.Width = 40
        '
        'cbFromDay
        '
        Me.cbFromDay.HeaderText = "F-D"
        Me.cbFromDay.Items.AddRange(New Object() {"", "1", "2", "3", "4", "5", "6", "7", "8", "9", "10", "11", "12", "13", "14", "15", "16", "17", "18", "19", "20", "21", "22", "23", "24", "25", "26", "27", "28", "29", "30", "31"})
        Me.cbFromDay.Name = "cbFromDay"
        Me.cbFromDay.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.cbFromDay.ToolTipText = "From (on/after) Day"
        Me.cbFromDay.Width = 40
        '
        'cbFromMonth
        '
        Me.cbFromMonth.HeaderText = "F-M"
        Me.cbFromMonth.Items.AddRange(New Object() {"", "January", "February", "March", "April", "May", "June", "July", "August", "September", "October", "November", "December"})
        Me.cbFromMonth.Name = "cbFromMonth"
        Me.cbFromMonth.ToolTipText = "From (in/after) Month"
        Me.cbFromMonth.Width = 80
        '
        'textFromYear
        '
        Me.textFromYear.HeaderText = "F-Y"
        Me.textFromYear.Name = "textFromYear"
        Me.textFromYear.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.textFromYear.ToolTipText = "From (in/after) Year"
        Me.textFromYear.Width = 40
        '
        'cbToDay
        '
        Me.cbToDay.HeaderText = "T-D"
        Me.cbToDay.Items.AddRange(New Object() {"", "1", "2", "3", "4", "5", "6", "7", "8", "9", "10", "11", "12", "13", "14", "15", "16", "17", "18", "19", "20", "21", "22", "23", "24", "25", "26", "27", "28", "29", "30", "31"})
        Me.cbToDay.Name = "cbToDay"
        Me.cbToDay.ToolTipText = "To (before) Day"
        Me.cbToDay.Width = 40
        '
        'cbToMonth
        '
        Me.cbToMonth.HeaderText = "T-M"
        Me.cbToMonth.Items.AddRange(New Object() {"", "January", "February", "March", "April", "May", "June", "July", "August", "September", "October", "November", "December"})
        Me.cbToMonth.Name = "cbToMonth"
        Me.cbToMonth.ToolTipText = "To (before) Month"
        Me.cbToMonth.Width = 80
        '
        'textToYear
        '
        Me.textToYear.HeaderText = "T-Y"
        Me.textToYear.Name = "textToYear"
        Me.textToYear.ToolTipText = "To (before) Year"
        Me.textToYear.Width = 40
        '
        'FormNamedPeriod
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(781, 337)
        Me.Controls.Add(Me.DataGridViewElements)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.TextBoxComment)
        Me.Controls.Add(Me.TextBoxName)
        Me.Controls.Add(Me.ButtonCreate)
        Me.Controls.Add(Me.ButtonClose)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormNamedPeriod"
        Me.Text = "FormNamedPeriod"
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
    Friend WithEvents DataGridViewElements As System.Windows.Forms.DataGridView
    Friend WithEvents startTime As Talbenor.WorkloadModeller.GridTimeControl
    Friend WithEvents endTime As Talbenor.WorkloadModeller.GridTimeControl
    Friend WithEvents chkMonday As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents chkTuesday As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents chkWednesday As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents chkThursday As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents chkFriday As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents chkSaturday As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents chkSunday As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents cmdSelectAllDays As System.Windows.Forms.DataGridViewButtonColumn
    Friend WithEvents cmdSelectNoDays As System.Windows.Forms.DataGridViewButtonColumn
    Friend WithEvents cbFromDay As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents cbFromMonth As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents textFromYear As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents cbToDay As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents cbToMonth As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents textToYear As System.Windows.Forms.DataGridViewTextBoxColumn
End Class
