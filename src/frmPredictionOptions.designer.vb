<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPredictionOptions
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmPredictionOptions))
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.cmdBrowse = New System.Windows.Forms.Button()
        Me.txtPrecalcDatabase = New System.Windows.Forms.TextBox()
        Me.rbPreCalcNetwork = New System.Windows.Forms.RadioButton()
        Me.chkCreateAllocationOverlay = New System.Windows.Forms.CheckBox()
        Me.cbOverlaysBreakLine = New System.Windows.Forms.ComboBox()
        Me.LabelBreakLines = New System.Windows.Forms.Label()
        Me.rbNearestStation = New System.Windows.Forms.RadioButton()
        Me.cbProperties = New System.Windows.Forms.ComboBox()
        Me.cbOverlays = New System.Windows.Forms.ComboBox()
        Me.LabelSgStationId = New System.Windows.Forms.Label()
        Me.LabelSgOverlays = New System.Windows.Forms.Label()
        Me.rbStationGround = New System.Windows.Forms.RadioButton()
        Me.ChkLimitN = New System.Windows.Forms.CheckBox()
        Me.LabelNearestN = New System.Windows.Forms.Label()
        Me.txtNearestN = New System.Windows.Forms.TextBox()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.chkLimitTargetTime = New System.Windows.Forms.CheckBox()
        Me.LabelVehicleTargetTime = New System.Windows.Forms.Label()
        Me.txtTargetTimeFactor = New System.Windows.Forms.TextBox()
        Me.chkLimitByIncidentType = New System.Windows.Forms.CheckBox()
        Me.chkLimitByLifeRisk = New System.Windows.Forms.CheckBox()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.GroupBoxAvailability = New System.Windows.Forms.GroupBox()
        Me.LabelSeedExp = New System.Windows.Forms.Label()
        Me.ButtonRandom = New System.Windows.Forms.Button()
        Me.TextBoxOwnSeed = New System.Windows.Forms.TextBox()
        Me.CheckBoxOwnSeed = New System.Windows.Forms.CheckBox()
        Me.CheckBoxAvailability = New System.Windows.Forms.CheckBox()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBoxAvailability.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdClose
        '
        Me.cmdClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdClose.Location = New System.Drawing.Point(531, 318)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(81, 26)
        Me.cmdClose.TabIndex = 15
        Me.cmdClose.Text = "Close"
        Me.cmdClose.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.cmdBrowse)
        Me.GroupBox1.Controls.Add(Me.txtPrecalcDatabase)
        Me.GroupBox1.Controls.Add(Me.rbPreCalcNetwork)
        Me.GroupBox1.Controls.Add(Me.chkCreateAllocationOverlay)
        Me.GroupBox1.Controls.Add(Me.cbOverlaysBreakLine)
        Me.GroupBox1.Controls.Add(Me.LabelBreakLines)
        Me.GroupBox1.Controls.Add(Me.rbNearestStation)
        Me.GroupBox1.Controls.Add(Me.cbProperties)
        Me.GroupBox1.Controls.Add(Me.cbOverlays)
        Me.GroupBox1.Controls.Add(Me.LabelSgStationId)
        Me.GroupBox1.Controls.Add(Me.LabelSgOverlays)
        Me.GroupBox1.Controls.Add(Me.rbStationGround)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 12)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(600, 136)
        Me.GroupBox1.TabIndex = 3
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Allocation of Appliance Requests to Stations"
        '
        'cmdBrowse
        '
        Me.cmdBrowse.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdBrowse.Location = New System.Drawing.Point(563, 49)
        Me.cmdBrowse.Name = "cmdBrowse"
        Me.cmdBrowse.Size = New System.Drawing.Size(31, 20)
        Me.cmdBrowse.TabIndex = 3
        Me.cmdBrowse.Text = "..."
        Me.cmdBrowse.UseVisualStyleBackColor = True
        '
        'txtPrecalcDatabase
        '
        Me.txtPrecalcDatabase.Enabled = False
        Me.txtPrecalcDatabase.Location = New System.Drawing.Point(195, 50)
        Me.txtPrecalcDatabase.Name = "txtPrecalcDatabase"
        Me.txtPrecalcDatabase.Size = New System.Drawing.Size(362, 20)
        Me.txtPrecalcDatabase.TabIndex = 14
        '
        'rbPreCalcNetwork
        '
        Me.rbPreCalcNetwork.AutoSize = True
        Me.rbPreCalcNetwork.Location = New System.Drawing.Point(6, 51)
        Me.rbPreCalcNetwork.Name = "rbPreCalcNetwork"
        Me.rbPreCalcNetwork.Size = New System.Drawing.Size(147, 17)
        Me.rbPreCalcNetwork.TabIndex = 2
        Me.rbPreCalcNetwork.TabStop = True
        Me.rbPreCalcNetwork.Text = "SIS Route Cost Database"
        Me.rbPreCalcNetwork.UseVisualStyleBackColor = True
        '
        'chkCreateAllocationOverlay
        '
        Me.chkCreateAllocationOverlay.AutoSize = True
        Me.chkCreateAllocationOverlay.Location = New System.Drawing.Point(6, 110)
        Me.chkCreateAllocationOverlay.Name = "chkCreateAllocationOverlay"
        Me.chkCreateAllocationOverlay.Size = New System.Drawing.Size(220, 17)
        Me.chkCreateAllocationOverlay.TabIndex = 11
        Me.chkCreateAllocationOverlay.Text = "Create overlay showing model allocations"
        Me.chkCreateAllocationOverlay.UseVisualStyleBackColor = True
        '
        'cbOverlaysBreakLine
        '
        Me.cbOverlaysBreakLine.FormattingEnabled = True
        Me.cbOverlaysBreakLine.Location = New System.Drawing.Point(195, 24)
        Me.cbOverlaysBreakLine.Name = "cbOverlaysBreakLine"
        Me.cbOverlaysBreakLine.Size = New System.Drawing.Size(173, 21)
        Me.cbOverlaysBreakLine.TabIndex = 1
        '
        'LabelBreakLines
        '
        Me.LabelBreakLines.AutoSize = True
        Me.LabelBreakLines.Location = New System.Drawing.Point(128, 26)
        Me.LabelBreakLines.Name = "LabelBreakLines"
        Me.LabelBreakLines.Size = New System.Drawing.Size(62, 13)
        Me.LabelBreakLines.TabIndex = 13
        Me.LabelBreakLines.Text = "Break lines:"
        '
        'rbNearestStation
        '
        Me.rbNearestStation.AutoSize = True
        Me.rbNearestStation.Location = New System.Drawing.Point(6, 25)
        Me.rbNearestStation.Name = "rbNearestStation"
        Me.rbNearestStation.Size = New System.Drawing.Size(84, 17)
        Me.rbNearestStation.TabIndex = 0
        Me.rbNearestStation.TabStop = True
        Me.rbNearestStation.Text = "Straight Line"
        Me.rbNearestStation.UseVisualStyleBackColor = True
        '
        'cbProperties
        '
        Me.cbProperties.FormattingEnabled = True
        Me.cbProperties.Location = New System.Drawing.Point(452, 75)
        Me.cbProperties.Name = "cbProperties"
        Me.cbProperties.Size = New System.Drawing.Size(105, 21)
        Me.cbProperties.TabIndex = 6
        '
        'cbOverlays
        '
        Me.cbOverlays.FormattingEnabled = True
        Me.cbOverlays.Location = New System.Drawing.Point(195, 75)
        Me.cbOverlays.Name = "cbOverlays"
        Me.cbOverlays.Size = New System.Drawing.Size(173, 21)
        Me.cbOverlays.TabIndex = 5
        '
        'LabelSgStationId
        '
        Me.LabelSgStationId.AutoSize = True
        Me.LabelSgStationId.Location = New System.Drawing.Point(381, 78)
        Me.LabelSgStationId.Name = "LabelSgStationId"
        Me.LabelSgStationId.Size = New System.Drawing.Size(55, 13)
        Me.LabelSgStationId.TabIndex = 5
        Me.LabelSgStationId.Text = "Station Id:"
        '
        'LabelSgOverlays
        '
        Me.LabelSgOverlays.AutoSize = True
        Me.LabelSgOverlays.Location = New System.Drawing.Point(128, 78)
        Me.LabelSgOverlays.Name = "LabelSgOverlays"
        Me.LabelSgOverlays.Size = New System.Drawing.Size(46, 13)
        Me.LabelSgOverlays.TabIndex = 4
        Me.LabelSgOverlays.Text = "Overlay:"
        '
        'rbStationGround
        '
        Me.rbStationGround.AutoSize = True
        Me.rbStationGround.Location = New System.Drawing.Point(6, 76)
        Me.rbStationGround.Name = "rbStationGround"
        Me.rbStationGround.Size = New System.Drawing.Size(96, 17)
        Me.rbStationGround.TabIndex = 4
        Me.rbStationGround.TabStop = True
        Me.rbStationGround.Text = "Station Ground"
        Me.rbStationGround.UseVisualStyleBackColor = True
        '
        'ChkLimitN
        '
        Me.ChkLimitN.AutoSize = True
        Me.ChkLimitN.Location = New System.Drawing.Point(12, 241)
        Me.ChkLimitN.Name = "ChkLimitN"
        Me.ChkLimitN.Size = New System.Drawing.Size(163, 17)
        Me.ChkLimitN.TabIndex = 7
        Me.ChkLimitN.Text = "Limit neighbours to nearest N"
        Me.ChkLimitN.UseVisualStyleBackColor = True
        '
        'LabelNearestN
        '
        Me.LabelNearestN.AutoSize = True
        Me.LabelNearestN.Location = New System.Drawing.Point(198, 242)
        Me.LabelNearestN.Name = "LabelNearestN"
        Me.LabelNearestN.Size = New System.Drawing.Size(58, 13)
        Me.LabelNearestN.TabIndex = 16
        Me.LabelNearestN.Text = "Nearest N:"
        '
        'txtNearestN
        '
        Me.txtNearestN.Location = New System.Drawing.Point(267, 239)
        Me.txtNearestN.Name = "txtNearestN"
        Me.txtNearestN.Size = New System.Drawing.Size(55, 20)
        Me.txtNearestN.TabIndex = 8
        '
        'chkLimitTargetTime
        '
        Me.chkLimitTargetTime.AutoSize = True
        Me.chkLimitTargetTime.Location = New System.Drawing.Point(12, 269)
        Me.chkLimitTargetTime.Name = "chkLimitTargetTime"
        Me.chkLimitTargetTime.Size = New System.Drawing.Size(173, 17)
        Me.chkLimitTargetTime.TabIndex = 9
        Me.chkLimitTargetTime.Text = "Limit neighbours to those within"
        Me.chkLimitTargetTime.UseVisualStyleBackColor = True
        '
        'LabelVehicleTargetTime
        '
        Me.LabelVehicleTargetTime.AutoSize = True
        Me.LabelVehicleTargetTime.Location = New System.Drawing.Point(262, 270)
        Me.LabelVehicleTargetTime.Name = "LabelVehicleTargetTime"
        Me.LabelVehicleTargetTime.Size = New System.Drawing.Size(101, 13)
        Me.LabelVehicleTargetTime.TabIndex = 20
        Me.LabelVehicleTargetTime.Text = "x vehicle target time"
        '
        'txtTargetTimeFactor
        '
        Me.txtTargetTimeFactor.Location = New System.Drawing.Point(201, 264)
        Me.txtTargetTimeFactor.Name = "txtTargetTimeFactor"
        Me.txtTargetTimeFactor.Size = New System.Drawing.Size(55, 20)
        Me.txtTargetTimeFactor.TabIndex = 10
        Me.txtTargetTimeFactor.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'chkLimitByIncidentType
        '
        Me.chkLimitByIncidentType.AutoSize = True
        Me.chkLimitByIncidentType.Location = New System.Drawing.Point(12, 295)
        Me.chkLimitByIncidentType.Name = "chkLimitByIncidentType"
        Me.chkLimitByIncidentType.Size = New System.Drawing.Size(318, 17)
        Me.chkLimitByIncidentType.TabIndex = 11
        Me.chkLimitByIncidentType.Text = "Limit neighbours to those within Incident Type Response Time"
        Me.chkLimitByIncidentType.UseVisualStyleBackColor = True
        '
        'chkLimitByLifeRisk
        '
        Me.chkLimitByLifeRisk.AutoSize = True
        Me.chkLimitByLifeRisk.Location = New System.Drawing.Point(12, 323)
        Me.chkLimitByLifeRisk.Name = "chkLimitByLifeRisk"
        Me.chkLimitByLifeRisk.Size = New System.Drawing.Size(294, 17)
        Me.chkLimitByLifeRisk.TabIndex = 12
        Me.chkLimitByLifeRisk.Text = "Limit neighbours to those within Life Risk Response Time"
        Me.chkLimitByLifeRisk.UseVisualStyleBackColor = True
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'GroupBoxAvailability
        '
        Me.GroupBoxAvailability.Controls.Add(Me.LabelSeedExp)
        Me.GroupBoxAvailability.Controls.Add(Me.ButtonRandom)
        Me.GroupBoxAvailability.Controls.Add(Me.TextBoxOwnSeed)
        Me.GroupBoxAvailability.Controls.Add(Me.CheckBoxOwnSeed)
        Me.GroupBoxAvailability.Controls.Add(Me.CheckBoxAvailability)
        Me.GroupBoxAvailability.Location = New System.Drawing.Point(12, 160)
        Me.GroupBoxAvailability.Name = "GroupBoxAvailability"
        Me.GroupBoxAvailability.Size = New System.Drawing.Size(599, 71)
        Me.GroupBoxAvailability.TabIndex = 29
        Me.GroupBoxAvailability.TabStop = False
        Me.GroupBoxAvailability.Text = "Availability"
        '
        'LabelSeedExp
        '
        Me.LabelSeedExp.AutoSize = True
        Me.LabelSeedExp.Enabled = False
        Me.LabelSeedExp.Location = New System.Drawing.Point(316, 43)
        Me.LabelSeedExp.Name = "LabelSeedExp"
        Me.LabelSeedExp.Size = New System.Drawing.Size(199, 13)
        Me.LabelSeedExp.TabIndex = 4
        Me.LabelSeedExp.Text = "(always use the same random sequence)"
        '
        'ButtonRandom
        '
        Me.ButtonRandom.Location = New System.Drawing.Point(530, 33)
        Me.ButtonRandom.Name = "ButtonRandom"
        Me.ButtonRandom.Size = New System.Drawing.Size(52, 26)
        Me.ButtonRandom.TabIndex = 3
        Me.ButtonRandom.TabStop = False
        Me.ButtonRandom.Text = "50"
        Me.ButtonRandom.UseVisualStyleBackColor = True
        Me.ButtonRandom.Visible = False
        '
        'TextBoxOwnSeed
        '
        Me.TextBoxOwnSeed.Enabled = False
        Me.TextBoxOwnSeed.Location = New System.Drawing.Point(212, 40)
        Me.TextBoxOwnSeed.Name = "TextBoxOwnSeed"
        Me.TextBoxOwnSeed.Size = New System.Drawing.Size(98, 20)
        Me.TextBoxOwnSeed.TabIndex = 2
        '
        'CheckBoxOwnSeed
        '
        Me.CheckBoxOwnSeed.AutoSize = True
        Me.CheckBoxOwnSeed.Enabled = False
        Me.CheckBoxOwnSeed.Location = New System.Drawing.Point(46, 42)
        Me.CheckBoxOwnSeed.Name = "CheckBoxOwnSeed"
        Me.CheckBoxOwnSeed.Size = New System.Drawing.Size(160, 17)
        Me.CheckBoxOwnSeed.TabIndex = 1
        Me.CheckBoxOwnSeed.Text = "Use this number as the seed"
        Me.CheckBoxOwnSeed.UseVisualStyleBackColor = True
        '
        'CheckBoxAvailability
        '
        Me.CheckBoxAvailability.AutoSize = True
        Me.CheckBoxAvailability.Location = New System.Drawing.Point(6, 19)
        Me.CheckBoxAvailability.Name = "CheckBoxAvailability"
        Me.CheckBoxAvailability.Size = New System.Drawing.Size(344, 17)
        Me.CheckBoxAvailability.TabIndex = 0
        Me.CheckBoxAvailability.Text = "Use shift availability to include random non-availabilty of appliances."
        Me.CheckBoxAvailability.UseVisualStyleBackColor = True
        '
        'frmPredictionOptions
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(624, 353)
        Me.ControlBox = False
        Me.Controls.Add(Me.GroupBoxAvailability)
        Me.Controls.Add(Me.chkLimitByLifeRisk)
        Me.Controls.Add(Me.chkLimitByIncidentType)
        Me.Controls.Add(Me.chkLimitTargetTime)
        Me.Controls.Add(Me.LabelVehicleTargetTime)
        Me.Controls.Add(Me.txtTargetTimeFactor)
        Me.Controls.Add(Me.ChkLimitN)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.LabelNearestN)
        Me.Controls.Add(Me.txtNearestN)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmPredictionOptions"
        Me.ShowInTaskbar = False
        Me.Text = "Common Modelling Options"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBoxAvailability.ResumeLayout(False)
        Me.GroupBoxAvailability.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents rbStationGround As System.Windows.Forms.RadioButton
    Friend WithEvents LabelSgStationId As System.Windows.Forms.Label
    Friend WithEvents LabelSgOverlays As System.Windows.Forms.Label
    Friend WithEvents cbProperties As System.Windows.Forms.ComboBox
    Friend WithEvents cbOverlays As System.Windows.Forms.ComboBox
    Friend WithEvents rbNearestStation As System.Windows.Forms.RadioButton
    Friend WithEvents LabelNearestN As System.Windows.Forms.Label
    Friend WithEvents txtNearestN As System.Windows.Forms.TextBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents ChkLimitN As System.Windows.Forms.CheckBox
    Friend WithEvents chkLimitTargetTime As System.Windows.Forms.CheckBox
    Friend WithEvents LabelVehicleTargetTime As System.Windows.Forms.Label
    Friend WithEvents txtTargetTimeFactor As System.Windows.Forms.TextBox
    Friend WithEvents chkLimitByIncidentType As System.Windows.Forms.CheckBox
    Friend WithEvents cbOverlaysBreakLine As System.Windows.Forms.ComboBox
    Friend WithEvents LabelBreakLines As System.Windows.Forms.Label
    Friend WithEvents chkCreateAllocationOverlay As System.Windows.Forms.CheckBox
    Friend WithEvents chkLimitByLifeRisk As System.Windows.Forms.CheckBox
    Friend WithEvents cmdBrowse As System.Windows.Forms.Button
    Friend WithEvents txtPrecalcDatabase As System.Windows.Forms.TextBox
    Friend WithEvents rbPreCalcNetwork As System.Windows.Forms.RadioButton
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents GroupBoxAvailability As System.Windows.Forms.GroupBox
    Friend WithEvents CheckBoxAvailability As System.Windows.Forms.CheckBox
    Friend WithEvents TextBoxOwnSeed As System.Windows.Forms.TextBox
    Friend WithEvents CheckBoxOwnSeed As System.Windows.Forms.CheckBox
    Friend WithEvents ButtonRandom As System.Windows.Forms.Button
    Friend WithEvents LabelSeedExp As System.Windows.Forms.Label
End Class
