<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmStoredCostsProgress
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmStoredCostsProgress))
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.LabelExplanation = New System.Windows.Forms.Label
        Me.LabelEstimatedCompletion = New System.Windows.Forms.Label
        Me.LabelCurrentFormula = New System.Windows.Forms.Label
        Me.LabelCurrentStation = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.LabelNetwork = New System.Windows.Forms.Label
        Me.LabelStations = New System.Windows.Forms.Label
        Me.LabelIncidents = New System.Windows.Forms.Label
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(13, 13)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(50, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Network:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(13, 40)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(48, 13)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Stations:"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(13, 69)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(70, 13)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "Route points:"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.LabelExplanation)
        Me.GroupBox1.Controls.Add(Me.LabelEstimatedCompletion)
        Me.GroupBox1.Controls.Add(Me.LabelCurrentFormula)
        Me.GroupBox1.Controls.Add(Me.LabelCurrentStation)
        Me.GroupBox1.Controls.Add(Me.Label7)
        Me.GroupBox1.Controls.Add(Me.ProgressBar1)
        Me.GroupBox1.Controls.Add(Me.Label6)
        Me.GroupBox1.Controls.Add(Me.Label5)
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Location = New System.Drawing.Point(16, 99)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(366, 204)
        Me.GroupBox1.TabIndex = 3
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Route calculation"
        '
        'LabelExplanation
        '
        Me.LabelExplanation.AutoSize = True
        Me.LabelExplanation.Location = New System.Drawing.Point(15, 156)
        Me.LabelExplanation.Name = "LabelExplanation"
        Me.LabelExplanation.Size = New System.Drawing.Size(13, 13)
        Me.LabelExplanation.TabIndex = 10
        Me.LabelExplanation.Text = "--"
        '
        'LabelEstimatedCompletion
        '
        Me.LabelEstimatedCompletion.AutoSize = True
        Me.LabelEstimatedCompletion.Location = New System.Drawing.Point(153, 133)
        Me.LabelEstimatedCompletion.Name = "LabelEstimatedCompletion"
        Me.LabelEstimatedCompletion.Size = New System.Drawing.Size(13, 13)
        Me.LabelEstimatedCompletion.TabIndex = 9
        Me.LabelEstimatedCompletion.Text = "--"
        '
        'LabelCurrentFormula
        '
        Me.LabelCurrentFormula.AutoSize = True
        Me.LabelCurrentFormula.Location = New System.Drawing.Point(110, 22)
        Me.LabelCurrentFormula.Name = "LabelCurrentFormula"
        Me.LabelCurrentFormula.Size = New System.Drawing.Size(13, 13)
        Me.LabelCurrentFormula.TabIndex = 8
        Me.LabelCurrentFormula.Text = "--"
        '
        'LabelCurrentStation
        '
        Me.LabelCurrentStation.AutoSize = True
        Me.LabelCurrentStation.Location = New System.Drawing.Point(110, 43)
        Me.LabelCurrentStation.Name = "LabelCurrentStation"
        Me.LabelCurrentStation.Size = New System.Drawing.Size(13, 13)
        Me.LabelCurrentStation.TabIndex = 7
        Me.LabelCurrentStation.Text = "--"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(15, 133)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(132, 13)
        Me.Label7.TabIndex = 4
        Me.Label7.Text = "Estimated completion time:"
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(10, 91)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(343, 27)
        Me.ProgressBar1.Step = 1
        Me.ProgressBar1.TabIndex = 3
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(8, 66)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(83, 13)
        Me.Label6.TabIndex = 2
        Me.Label6.Text = "Overall progress"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(7, 22)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(97, 13)
        Me.Label5.TabIndex = 1
        Me.Label5.Text = "Current expression:"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(8, 43)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(78, 13)
        Me.Label4.TabIndex = 0
        Me.Label4.Text = "Current station:"
        '
        'LabelNetwork
        '
        Me.LabelNetwork.AutoSize = True
        Me.LabelNetwork.Location = New System.Drawing.Point(88, 13)
        Me.LabelNetwork.Name = "LabelNetwork"
        Me.LabelNetwork.Size = New System.Drawing.Size(13, 13)
        Me.LabelNetwork.TabIndex = 4
        Me.LabelNetwork.Text = "--"
        '
        'LabelStations
        '
        Me.LabelStations.AutoSize = True
        Me.LabelStations.Location = New System.Drawing.Point(88, 40)
        Me.LabelStations.Name = "LabelStations"
        Me.LabelStations.Size = New System.Drawing.Size(13, 13)
        Me.LabelStations.TabIndex = 5
        Me.LabelStations.Text = "--"
        '
        'LabelIncidents
        '
        Me.LabelIncidents.AutoSize = True
        Me.LabelIncidents.Location = New System.Drawing.Point(88, 69)
        Me.LabelIncidents.Name = "LabelIncidents"
        Me.LabelIncidents.Size = New System.Drawing.Size(13, 13)
        Me.LabelIncidents.TabIndex = 6
        Me.LabelIncidents.Text = "--"
        '
        'frmStoredCostsProgress
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(394, 317)
        Me.ControlBox = False
        Me.Controls.Add(Me.LabelIncidents)
        Me.Controls.Add(Me.LabelStations)
        Me.Controls.Add(Me.LabelNetwork)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmStoredCostsProgress"
        Me.Text = "Route Cost Calculation Progress"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents LabelExplanation As System.Windows.Forms.Label
    Friend WithEvents LabelEstimatedCompletion As System.Windows.Forms.Label
    Friend WithEvents LabelCurrentFormula As System.Windows.Forms.Label
    Friend WithEvents LabelCurrentStation As System.Windows.Forms.Label
    Friend WithEvents LabelNetwork As System.Windows.Forms.Label
    Friend WithEvents LabelStations As System.Windows.Forms.Label
    Friend WithEvents LabelIncidents As System.Windows.Forms.Label
End Class
