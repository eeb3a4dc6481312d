<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmManageModellingSet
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmManageModellingSet))
        Me.gb1 = New System.Windows.Forms.GroupBox()
        Me.cmdExtra4 = New System.Windows.Forms.Button()
        Me.cmdExtra3 = New System.Windows.Forms.Button()
        Me.cmdExtra2 = New System.Windows.Forms.Button()
        Me.cmdExtra = New System.Windows.Forms.Button()
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.lbl1 = New System.Windows.Forms.Label()
        Me.lv = New System.Windows.Forms.ListView()
        Me.cmdDeleteTable = New System.Windows.Forms.Button()
        Me.cmdCreateTable = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdExtra5 = New System.Windows.Forms.Button()
        Me.gb1.SuspendLayout()
        Me.SuspendLayout()
        '
        'gb1
        '
        Me.gb1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.gb1.Controls.Add(Me.cmdExtra5)
        Me.gb1.Controls.Add(Me.cmdExtra4)
        Me.gb1.Controls.Add(Me.cmdExtra3)
        Me.gb1.Controls.Add(Me.cmdExtra2)
        Me.gb1.Controls.Add(Me.cmdExtra)
        Me.gb1.Controls.Add(Me.cmdClose)
        Me.gb1.Controls.Add(Me.lbl1)
        Me.gb1.Controls.Add(Me.lv)
        Me.gb1.Controls.Add(Me.cmdDeleteTable)
        Me.gb1.Controls.Add(Me.cmdCreateTable)
        Me.gb1.Location = New System.Drawing.Point(12, 12)
        Me.gb1.Name = "gb1"
        Me.gb1.Size = New System.Drawing.Size(571, 304)
        Me.gb1.TabIndex = 6
        Me.gb1.TabStop = False
        Me.gb1.Text = "Resource Set Tables"
        '
        'cmdExtra4
        '
        Me.cmdExtra4.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdExtra4.Location = New System.Drawing.Point(456, 184)
        Me.cmdExtra4.Name = "cmdExtra4"
        Me.cmdExtra4.Size = New System.Drawing.Size(109, 27)
        Me.cmdExtra4.TabIndex = 17
        Me.cmdExtra4.Text = "Extra4"
        Me.cmdExtra4.UseVisualStyleBackColor = True
        Me.cmdExtra4.Visible = False
        '
        'cmdExtra3
        '
        Me.cmdExtra3.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdExtra3.Location = New System.Drawing.Point(456, 151)
        Me.cmdExtra3.Name = "cmdExtra3"
        Me.cmdExtra3.Size = New System.Drawing.Size(109, 27)
        Me.cmdExtra3.TabIndex = 16
        Me.cmdExtra3.Text = "Extra3"
        Me.cmdExtra3.UseVisualStyleBackColor = True
        Me.cmdExtra3.Visible = False
        '
        'cmdExtra2
        '
        Me.cmdExtra2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdExtra2.Location = New System.Drawing.Point(456, 118)
        Me.cmdExtra2.Name = "cmdExtra2"
        Me.cmdExtra2.Size = New System.Drawing.Size(109, 27)
        Me.cmdExtra2.TabIndex = 15
        Me.cmdExtra2.Text = "Extra2"
        Me.cmdExtra2.UseVisualStyleBackColor = True
        Me.cmdExtra2.Visible = False
        '
        'cmdExtra
        '
        Me.cmdExtra.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdExtra.Location = New System.Drawing.Point(456, 85)
        Me.cmdExtra.Name = "cmdExtra"
        Me.cmdExtra.Size = New System.Drawing.Size(109, 27)
        Me.cmdExtra.TabIndex = 14
        Me.cmdExtra.Text = "Extra"
        Me.cmdExtra.UseVisualStyleBackColor = True
        Me.cmdExtra.Visible = False
        '
        'cmdClose
        '
        Me.cmdClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdClose.Location = New System.Drawing.Point(456, 271)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(109, 27)
        Me.cmdClose.TabIndex = 13
        Me.cmdClose.Text = "Close"
        Me.cmdClose.UseVisualStyleBackColor = True
        '
        'lbl1
        '
        Me.lbl1.AutoSize = True
        Me.lbl1.Location = New System.Drawing.Point(4, 19)
        Me.lbl1.Name = "lbl1"
        Me.lbl1.Size = New System.Drawing.Size(0, 13)
        Me.lbl1.TabIndex = 12
        '
        'lv
        '
        Me.lv.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lv.FullRowSelect = True
        Me.lv.Location = New System.Drawing.Point(10, 19)
        Me.lv.MultiSelect = False
        Me.lv.Name = "lv"
        Me.lv.Size = New System.Drawing.Size(436, 279)
        Me.lv.TabIndex = 11
        Me.lv.UseCompatibleStateImageBehavior = False
        Me.lv.View = System.Windows.Forms.View.Details
        '
        'cmdDeleteTable
        '
        Me.cmdDeleteTable.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdDeleteTable.Location = New System.Drawing.Point(456, 52)
        Me.cmdDeleteTable.Name = "cmdDeleteTable"
        Me.cmdDeleteTable.Size = New System.Drawing.Size(109, 27)
        Me.cmdDeleteTable.TabIndex = 10
        Me.cmdDeleteTable.Text = "Delete"
        Me.cmdDeleteTable.UseVisualStyleBackColor = True
        '
        'cmdCreateTable
        '
        Me.cmdCreateTable.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCreateTable.Location = New System.Drawing.Point(456, 19)
        Me.cmdCreateTable.Name = "cmdCreateTable"
        Me.cmdCreateTable.Size = New System.Drawing.Size(109, 27)
        Me.cmdCreateTable.TabIndex = 3
        Me.cmdCreateTable.Text = "Create"
        Me.cmdCreateTable.UseVisualStyleBackColor = True
        '
        'cmdExtra5
        '
        Me.cmdExtra5.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdExtra5.Location = New System.Drawing.Point(456, 217)
        Me.cmdExtra5.Name = "cmdExtra5"
        Me.cmdExtra5.Size = New System.Drawing.Size(109, 27)
        Me.cmdExtra5.TabIndex = 18
        Me.cmdExtra5.Text = "Extra5"
        Me.cmdExtra5.UseVisualStyleBackColor = True
        Me.cmdExtra5.Visible = False
        '
        'frmManageModellingSet
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(595, 322)
        Me.ControlBox = False
        Me.Controls.Add(Me.gb1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmManageModellingSet"
        Me.Text = "frmManageModellingSet"
        Me.gb1.ResumeLayout(False)
        Me.gb1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents gb1 As System.Windows.Forms.GroupBox
    Friend WithEvents lbl1 As System.Windows.Forms.Label
    Friend WithEvents lv As System.Windows.Forms.ListView
    Friend WithEvents cmdDeleteTable As System.Windows.Forms.Button
    Friend WithEvents cmdCreateTable As System.Windows.Forms.Button
    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents cmdExtra As System.Windows.Forms.Button
    Friend WithEvents cmdExtra2 As System.Windows.Forms.Button
    Friend WithEvents cmdExtra3 As System.Windows.Forms.Button
    Friend WithEvents cmdExtra4 As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents cmdExtra5 As System.Windows.Forms.Button
End Class
