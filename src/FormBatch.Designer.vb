<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormBatch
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormBatch))
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.FileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OpenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SaveToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SaveAsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CloseToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.RunToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RunBatchToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RunSelectedToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DataGridViewOperations = New System.Windows.Forms.DataGridView()
        Me.batchOperation = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.batchDetails = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.batchEdit = New System.Windows.Forms.DataGridViewButtonColumn()
        Me.ButtonRowDelete = New System.Windows.Forms.Button()
        Me.ButtonRowDemote = New System.Windows.Forms.Button()
        Me.ButtonRowPromote = New System.Windows.Forms.Button()
        Me.ComboBoxOperation = New System.Windows.Forms.ComboBox()
        Me.DataGridViewTextBoxColumn1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ButtonAddOperation = New System.Windows.Forms.Button()
        Me.LinkLabelAuditFile = New System.Windows.Forms.LinkLabel()
        Me.MenuStrip1.SuspendLayout()
        CType(Me.DataGridViewOperations, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cmdClose
        '
        Me.cmdClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdClose.Location = New System.Drawing.Point(343, 245)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(81, 26)
        Me.cmdClose.TabIndex = 3
        Me.cmdClose.Text = "Close"
        Me.cmdClose.UseVisualStyleBackColor = True
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileToolStripMenuItem, Me.RunToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(436, 24)
        Me.MenuStrip1.TabIndex = 4
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'FileToolStripMenuItem
        '
        Me.FileToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.OpenToolStripMenuItem, Me.SaveToolStripMenuItem, Me.SaveAsToolStripMenuItem, Me.CloseToolStripMenuItem, Me.ToolStripSeparator1})
        Me.FileToolStripMenuItem.Name = "FileToolStripMenuItem"
        Me.FileToolStripMenuItem.Size = New System.Drawing.Size(37, 20)
        Me.FileToolStripMenuItem.Text = "File"
        '
        'OpenToolStripMenuItem
        '
        Me.OpenToolStripMenuItem.Name = "OpenToolStripMenuItem"
        Me.OpenToolStripMenuItem.Size = New System.Drawing.Size(114, 22)
        Me.OpenToolStripMenuItem.Text = "Open"
        '
        'SaveToolStripMenuItem
        '
        Me.SaveToolStripMenuItem.Name = "SaveToolStripMenuItem"
        Me.SaveToolStripMenuItem.Size = New System.Drawing.Size(114, 22)
        Me.SaveToolStripMenuItem.Text = "Save"
        '
        'SaveAsToolStripMenuItem
        '
        Me.SaveAsToolStripMenuItem.Name = "SaveAsToolStripMenuItem"
        Me.SaveAsToolStripMenuItem.Size = New System.Drawing.Size(114, 22)
        Me.SaveAsToolStripMenuItem.Text = "Save As"
        '
        'CloseToolStripMenuItem
        '
        Me.CloseToolStripMenuItem.Name = "CloseToolStripMenuItem"
        Me.CloseToolStripMenuItem.Size = New System.Drawing.Size(114, 22)
        Me.CloseToolStripMenuItem.Text = "Close"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(111, 6)
        '
        'RunToolStripMenuItem
        '
        Me.RunToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.RunBatchToolStripMenuItem, Me.RunSelectedToolStripMenuItem})
        Me.RunToolStripMenuItem.Name = "RunToolStripMenuItem"
        Me.RunToolStripMenuItem.Size = New System.Drawing.Size(40, 20)
        Me.RunToolStripMenuItem.Text = "Run"
        '
        'RunBatchToolStripMenuItem
        '
        Me.RunBatchToolStripMenuItem.Name = "RunBatchToolStripMenuItem"
        Me.RunBatchToolStripMenuItem.Size = New System.Drawing.Size(118, 22)
        Me.RunBatchToolStripMenuItem.Text = "Batch"
        '
        'RunSelectedToolStripMenuItem
        '
        Me.RunSelectedToolStripMenuItem.Name = "RunSelectedToolStripMenuItem"
        Me.RunSelectedToolStripMenuItem.Size = New System.Drawing.Size(118, 22)
        Me.RunSelectedToolStripMenuItem.Text = "Selected"
        '
        'DataGridViewOperations
        '
        Me.DataGridViewOperations.AllowUserToAddRows = False
        Me.DataGridViewOperations.AllowUserToDeleteRows = False
        Me.DataGridViewOperations.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DataGridViewOperations.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridViewOperations.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.batchOperation, Me.batchDetails, Me.batchEdit})
        Me.DataGridViewOperations.Location = New System.Drawing.Point(12, 23)
        Me.DataGridViewOperations.MultiSelect = False
        Me.DataGridViewOperations.Name = "DataGridViewOperations"
        Me.DataGridViewOperations.RowHeadersVisible = False
        Me.DataGridViewOperations.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DataGridViewOperations.Size = New System.Drawing.Size(412, 183)
        Me.DataGridViewOperations.TabIndex = 5
        '
        'batchOperation
        '
        Me.batchOperation.HeaderText = "Operation"
        Me.batchOperation.Name = "batchOperation"
        Me.batchOperation.ReadOnly = True
        Me.batchOperation.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'batchDetails
        '
        Me.batchDetails.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.batchDetails.HeaderText = "Summary"
        Me.batchDetails.Name = "batchDetails"
        Me.batchDetails.ReadOnly = True
        Me.batchDetails.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'batchEdit
        '
        Me.batchEdit.HeaderText = "Details"
        Me.batchEdit.Name = "batchEdit"
        Me.batchEdit.ReadOnly = True
        Me.batchEdit.Text = "Edit"
        Me.batchEdit.UseColumnTextForButtonValue = True
        Me.batchEdit.Width = 60
        '
        'ButtonRowDelete
        '
        Me.ButtonRowDelete.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ButtonRowDelete.Font = New System.Drawing.Font("Segoe UI Symbol", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ButtonRowDelete.Location = New System.Drawing.Point(70, 212)
        Me.ButtonRowDelete.Name = "ButtonRowDelete"
        Me.ButtonRowDelete.Size = New System.Drawing.Size(23, 23)
        Me.ButtonRowDelete.TabIndex = 8
        Me.ButtonRowDelete.Text = "❌"
        Me.ButtonRowDelete.UseVisualStyleBackColor = True
        '
        'ButtonRowDemote
        '
        Me.ButtonRowDemote.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ButtonRowDemote.Location = New System.Drawing.Point(41, 212)
        Me.ButtonRowDemote.Name = "ButtonRowDemote"
        Me.ButtonRowDemote.Size = New System.Drawing.Size(23, 23)
        Me.ButtonRowDemote.TabIndex = 7
        Me.ButtonRowDemote.Text = "▼"
        Me.ButtonRowDemote.UseVisualStyleBackColor = True
        '
        'ButtonRowPromote
        '
        Me.ButtonRowPromote.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ButtonRowPromote.Location = New System.Drawing.Point(12, 212)
        Me.ButtonRowPromote.Name = "ButtonRowPromote"
        Me.ButtonRowPromote.Size = New System.Drawing.Size(23, 23)
        Me.ButtonRowPromote.TabIndex = 6
        Me.ButtonRowPromote.Text = "▲"
        Me.ButtonRowPromote.UseVisualStyleBackColor = True
        '
        'ComboBoxOperation
        '
        Me.ComboBoxOperation.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ComboBoxOperation.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxOperation.FormattingEnabled = True
        Me.ComboBoxOperation.Location = New System.Drawing.Point(237, 214)
        Me.ComboBoxOperation.Name = "ComboBoxOperation"
        Me.ComboBoxOperation.Size = New System.Drawing.Size(100, 21)
        Me.ComboBoxOperation.TabIndex = 9
        '
        'DataGridViewTextBoxColumn1
        '
        Me.DataGridViewTextBoxColumn1.HeaderText = "Operation"
        Me.DataGridViewTextBoxColumn1.Name = "DataGridViewTextBoxColumn1"
        Me.DataGridViewTextBoxColumn1.ReadOnly = True
        '
        'DataGridViewTextBoxColumn2
        '
        Me.DataGridViewTextBoxColumn2.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.DataGridViewTextBoxColumn2.HeaderText = "Details"
        Me.DataGridViewTextBoxColumn2.Name = "DataGridViewTextBoxColumn2"
        Me.DataGridViewTextBoxColumn2.ReadOnly = True
        '
        'ButtonAddOperation
        '
        Me.ButtonAddOperation.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonAddOperation.Location = New System.Drawing.Point(343, 212)
        Me.ButtonAddOperation.Name = "ButtonAddOperation"
        Me.ButtonAddOperation.Size = New System.Drawing.Size(81, 26)
        Me.ButtonAddOperation.TabIndex = 10
        Me.ButtonAddOperation.Text = "Add"
        Me.ButtonAddOperation.UseVisualStyleBackColor = True
        '
        'LinkLabelAuditFile
        '
        Me.LinkLabelAuditFile.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.LinkLabelAuditFile.AutoSize = True
        Me.LinkLabelAuditFile.LinkBehavior = System.Windows.Forms.LinkBehavior.AlwaysUnderline
        Me.LinkLabelAuditFile.Location = New System.Drawing.Point(9, 258)
        Me.LinkLabelAuditFile.Name = "LinkLabelAuditFile"
        Me.LinkLabelAuditFile.Size = New System.Drawing.Size(75, 13)
        Me.LinkLabelAuditFile.TabIndex = 27
        Me.LinkLabelAuditFile.TabStop = True
        Me.LinkLabelAuditFile.Text = "Open audit file"
        '
        'FormBatch
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(436, 283)
        Me.Controls.Add(Me.LinkLabelAuditFile)
        Me.Controls.Add(Me.ButtonAddOperation)
        Me.Controls.Add(Me.ComboBoxOperation)
        Me.Controls.Add(Me.ButtonRowDelete)
        Me.Controls.Add(Me.ButtonRowDemote)
        Me.Controls.Add(Me.ButtonRowPromote)
        Me.Controls.Add(Me.DataGridViewOperations)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "FormBatch"
        Me.Text = "Batch Processing"
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        CType(Me.DataGridViewOperations, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents FileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OpenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SaveToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SaveAsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CloseToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents RunToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DataGridViewOperations As System.Windows.Forms.DataGridView
    Friend WithEvents ButtonRowDelete As System.Windows.Forms.Button
    Friend WithEvents ButtonRowDemote As System.Windows.Forms.Button
    Friend WithEvents ButtonRowPromote As System.Windows.Forms.Button
    Friend WithEvents ComboBoxOperation As System.Windows.Forms.ComboBox
    Friend WithEvents DataGridViewTextBoxColumn1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ButtonAddOperation As System.Windows.Forms.Button
    Friend WithEvents RunBatchToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RunSelectedToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents batchOperation As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents batchDetails As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents batchEdit As System.Windows.Forms.DataGridViewButtonColumn
    Friend WithEvents LinkLabelAuditFile As System.Windows.Forms.LinkLabel
End Class
