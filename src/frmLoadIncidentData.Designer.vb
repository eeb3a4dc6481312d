<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmLoadIncidentData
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

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmLoadIncidentData))
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtIncidentFile = New System.Windows.Forms.TextBox
        Me.cmdIncidentFile = New System.Windows.Forms.Button
        Me.Label2 = New System.Windows.Forms.Label
        Me.txtCalloutFile = New System.Windows.Forms.TextBox
        Me.cmdCalloutFile = New System.Windows.Forms.Button
        Me.cmdOptions = New System.Windows.Forms.Button
        Me.cmdImport = New System.Windows.Forms.Button
        Me.cmdClose = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 15)
        Me.Label1.Name = "Label1"
        Me.Label1.Text = "Incident file:"
        '
        'txtIncidentFile
        '
        Me.txtIncidentFile.Location = New System.Drawing.Point(90, 12)
        Me.txtIncidentFile.Name = "txtIncidentFile"
        Me.txtIncidentFile.Size = New System.Drawing.Size(330, 20)
        Me.txtIncidentFile.TabIndex = 0
        '
        'cmdIncidentFile
        '
        Me.cmdIncidentFile.Location = New System.Drawing.Point(426, 10)
        Me.cmdIncidentFile.Name = "cmdIncidentFile"
        Me.cmdIncidentFile.Size = New System.Drawing.Size(30, 23)
        Me.cmdIncidentFile.TabIndex = 1
        Me.cmdIncidentFile.Text = "..."
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 44)
        Me.Label2.Name = "Label2"
        Me.Label2.Text = "Callout file:"
        '
        'txtCalloutFile
        '
        Me.txtCalloutFile.Location = New System.Drawing.Point(90, 41)
        Me.txtCalloutFile.Name = "txtCalloutFile"
        Me.txtCalloutFile.Size = New System.Drawing.Size(330, 20)
        Me.txtCalloutFile.TabIndex = 2
        '
        'cmdCalloutFile
        '
        Me.cmdCalloutFile.Location = New System.Drawing.Point(426, 39)
        Me.cmdCalloutFile.Name = "cmdCalloutFile"
        Me.cmdCalloutFile.Size = New System.Drawing.Size(30, 23)
        Me.cmdCalloutFile.TabIndex = 3
        Me.cmdCalloutFile.Text = "..."
        '
        'cmdOptions
        '
        Me.cmdOptions.Location = New System.Drawing.Point(12, 78)
        Me.cmdOptions.Name = "cmdOptions"
        Me.cmdOptions.Size = New System.Drawing.Size(120, 23)
        Me.cmdOptions.TabIndex = 4
        Me.cmdOptions.Text = "Callout options..."
        '
        'cmdImport
        '
        Me.cmdImport.Location = New System.Drawing.Point(300, 78)
        Me.cmdImport.Name = "cmdImport"
        Me.cmdImport.Size = New System.Drawing.Size(75, 23)
        Me.cmdImport.TabIndex = 5
        Me.cmdImport.Text = "Import"
        '
        'cmdClose
        '
        Me.cmdClose.Location = New System.Drawing.Point(381, 78)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(75, 23)
        Me.cmdClose.TabIndex = 6
        Me.cmdClose.Text = "Close"
        '
        'frmLoadIncidentData
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(470, 115)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txtIncidentFile)
        Me.Controls.Add(Me.cmdIncidentFile)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtCalloutFile)
        Me.Controls.Add(Me.cmdCalloutFile)
        Me.Controls.Add(Me.cmdOptions)
        Me.Controls.Add(Me.cmdImport)
        Me.Controls.Add(Me.cmdClose)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmLoadIncidentData"
        Me.Text = "Import data"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtIncidentFile As System.Windows.Forms.TextBox
    Friend WithEvents cmdIncidentFile As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtCalloutFile As System.Windows.Forms.TextBox
    Friend WithEvents cmdCalloutFile As System.Windows.Forms.Button
    Friend WithEvents cmdOptions As System.Windows.Forms.Button
    Friend WithEvents cmdImport As System.Windows.Forms.Button
    Friend WithEvents cmdClose As System.Windows.Forms.Button
End Class
