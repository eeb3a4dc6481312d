<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmStoredCostsCreateDb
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmStoredCostsCreateDb))
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog()
        Me.LabelCwmDatabase = New System.Windows.Forms.Label()
        Me.LabelRouteCostDatabase = New System.Windows.Forms.Label()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.TabPageCalculate = New System.Windows.Forms.TabPage()
        Me.ButtonDeleteRouteCosts = New System.Windows.Forms.Button()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.RadioButtonUnroutable = New System.Windows.Forms.RadioButton()
        Me.RadioButtonUseFilters = New System.Windows.Forms.RadioButton()
        Me.RadioButtonAllIncidents = New System.Windows.Forms.RadioButton()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.RadioButtonContinue = New System.Windows.Forms.RadioButton()
        Me.RadioButtonStartNew = New System.Windows.Forms.RadioButton()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ButtonCalculate = New System.Windows.Forms.Button()
        Me.TabPageVehicleMapping = New System.Windows.Forms.TabPage()
        Me.ButtonAddVcMapping = New System.Windows.Forms.Button()
        Me.ButtonDeleteVcMapping = New System.Windows.Forms.Button()
        Me.ListViewVehicleMapping = New System.Windows.Forms.ListView()
        Me.ColumnHeaderVcPk = New System.Windows.Forms.ColumnHeader()
        Me.ColumnHeaderVC = New System.Windows.Forms.ColumnHeader()
        Me.ColumnHeaderFormulaId = New System.Windows.Forms.ColumnHeader()
        Me.ColumnHeaderFormulaName = New System.Windows.Forms.ColumnHeader()
        Me.TabPageRoutingFormula = New System.Windows.Forms.TabPage()
        Me.LabelDatabaseContents = New System.Windows.Forms.Label()
        Me.ButtonDeleteFormula = New System.Windows.Forms.Button()
        Me.ButtonAddFormula = New System.Windows.Forms.Button()
        Me.ListViewFormula = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = New System.Windows.Forms.ColumnHeader()
        Me.ColumnHeader2 = New System.Windows.Forms.ColumnHeader()
        Me.TabPageNoGo = New System.Windows.Forms.TabPage()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.RadioButtonNodeToNode = New System.Windows.Forms.RadioButton()
        Me.RadioButtonFull = New System.Windows.Forms.RadioButton()
        Me.GroupBoxSpeedReduction = New System.Windows.Forms.GroupBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.TextBoxSpeedReductionPercent = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.ComboBoxSpeedReductionOverlay = New System.Windows.Forms.ComboBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.ComboBoxNoGo = New System.Windows.Forms.ComboBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TextBoxSnapRadius = New System.Windows.Forms.TextBox()
        Me.TabPageDatabase = New System.Windows.Forms.TabPage()
        Me.GroupBoxOpenDatabase = New System.Windows.Forms.GroupBox()
        Me.ButtonOpenExisting = New System.Windows.Forms.Button()
        Me.GroupBoxNewDatabase = New System.Windows.Forms.GroupBox()
        Me.CheckBoxDistances = New System.Windows.Forms.CheckBox()
        Me.ButtonCreateDatabase = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPageCalculate.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.TabPageVehicleMapping.SuspendLayout()
        Me.TabPageRoutingFormula.SuspendLayout()
        Me.TabPageNoGo.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.GroupBoxSpeedReduction.SuspendLayout()
        Me.TabPageDatabase.SuspendLayout()
        Me.GroupBoxOpenDatabase.SuspendLayout()
        Me.GroupBoxNewDatabase.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdClose
        '
        Me.cmdClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdClose.Location = New System.Drawing.Point(364, 297)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(75, 23)
        Me.cmdClose.TabIndex = 1
        Me.cmdClose.Text = "Close"
        Me.cmdClose.UseVisualStyleBackColor = True
        '
        'SaveFileDialog1
        '
        '
        'LabelCwmDatabase
        '
        Me.LabelCwmDatabase.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelCwmDatabase.AutoSize = True
        Me.LabelCwmDatabase.ForeColor = System.Drawing.Color.Blue
        Me.LabelCwmDatabase.Location = New System.Drawing.Point(13, 9)
        Me.LabelCwmDatabase.Name = "LabelCwmDatabase"
        Me.LabelCwmDatabase.Size = New System.Drawing.Size(81, 13)
        Me.LabelCwmDatabase.TabIndex = 7
        Me.LabelCwmDatabase.Text = "CWM database"
        '
        'LabelRouteCostDatabase
        '
        Me.LabelRouteCostDatabase.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelRouteCostDatabase.AutoSize = True
        Me.LabelRouteCostDatabase.ForeColor = System.Drawing.Color.Blue
        Me.LabelRouteCostDatabase.Location = New System.Drawing.Point(13, 31)
        Me.LabelRouteCostDatabase.Name = "LabelRouteCostDatabase"
        Me.LabelRouteCostDatabase.Size = New System.Drawing.Size(137, 13)
        Me.LabelRouteCostDatabase.TabIndex = 8
        Me.LabelRouteCostDatabase.Text = "Route Cost database: none"
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'TabPageCalculate
        '
        Me.TabPageCalculate.Controls.Add(Me.ButtonDeleteRouteCosts)
        Me.TabPageCalculate.Controls.Add(Me.GroupBox2)
        Me.TabPageCalculate.Controls.Add(Me.GroupBox1)
        Me.TabPageCalculate.Controls.Add(Me.Label1)
        Me.TabPageCalculate.Controls.Add(Me.ButtonCalculate)
        Me.TabPageCalculate.Location = New System.Drawing.Point(4, 22)
        Me.TabPageCalculate.Name = "TabPageCalculate"
        Me.TabPageCalculate.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageCalculate.Size = New System.Drawing.Size(416, 208)
        Me.TabPageCalculate.TabIndex = 3
        Me.TabPageCalculate.Text = "Calculate"
        Me.TabPageCalculate.UseVisualStyleBackColor = True
        '
        'ButtonDeleteRouteCosts
        '
        Me.ButtonDeleteRouteCosts.Location = New System.Drawing.Point(12, 174)
        Me.ButtonDeleteRouteCosts.Name = "ButtonDeleteRouteCosts"
        Me.ButtonDeleteRouteCosts.Size = New System.Drawing.Size(89, 22)
        Me.ButtonDeleteRouteCosts.TabIndex = 4
        Me.ButtonDeleteRouteCosts.TabStop = False
        Me.ButtonDeleteRouteCosts.Text = "Delete"
        Me.ButtonDeleteRouteCosts.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.RadioButtonUnroutable)
        Me.GroupBox2.Controls.Add(Me.RadioButtonUseFilters)
        Me.GroupBox2.Controls.Add(Me.RadioButtonAllIncidents)
        Me.GroupBox2.Location = New System.Drawing.Point(6, 86)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(404, 80)
        Me.GroupBox2.TabIndex = 3
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Scope"
        '
        'RadioButtonUnroutable
        '
        Me.RadioButtonUnroutable.AutoSize = True
        Me.RadioButtonUnroutable.Location = New System.Drawing.Point(6, 58)
        Me.RadioButtonUnroutable.Name = "RadioButtonUnroutable"
        Me.RadioButtonUnroutable.Size = New System.Drawing.Size(287, 17)
        Me.RadioButtonUnroutable.TabIndex = 2
        Me.RadioButtonUnroutable.TabStop = True
        Me.RadioButtonUnroutable.Text = "Try again for incidents on an 'Unroutable Points' overlay"
        Me.RadioButtonUnroutable.UseVisualStyleBackColor = True
        '
        'RadioButtonUseFilters
        '
        Me.RadioButtonUseFilters.AutoSize = True
        Me.RadioButtonUseFilters.Location = New System.Drawing.Point(6, 38)
        Me.RadioButtonUseFilters.Name = "RadioButtonUseFilters"
        Me.RadioButtonUseFilters.Size = New System.Drawing.Size(205, 17)
        Me.RadioButtonUseFilters.TabIndex = 1
        Me.RadioButtonUseFilters.Text = "Limit to incidents passing current filters"
        Me.RadioButtonUseFilters.UseVisualStyleBackColor = True
        '
        'RadioButtonAllIncidents
        '
        Me.RadioButtonAllIncidents.AutoSize = True
        Me.RadioButtonAllIncidents.Checked = True
        Me.RadioButtonAllIncidents.Location = New System.Drawing.Point(6, 18)
        Me.RadioButtonAllIncidents.Name = "RadioButtonAllIncidents"
        Me.RadioButtonAllIncidents.Size = New System.Drawing.Size(81, 17)
        Me.RadioButtonAllIncidents.TabIndex = 0
        Me.RadioButtonAllIncidents.TabStop = True
        Me.RadioButtonAllIncidents.Text = "All incidents"
        Me.RadioButtonAllIncidents.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.RadioButtonContinue)
        Me.GroupBox1.Controls.Add(Me.RadioButtonStartNew)
        Me.GroupBox1.Location = New System.Drawing.Point(6, 11)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(404, 69)
        Me.GroupBox1.TabIndex = 2
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Mode"
        '
        'RadioButtonContinue
        '
        Me.RadioButtonContinue.AutoSize = True
        Me.RadioButtonContinue.Location = New System.Drawing.Point(6, 42)
        Me.RadioButtonContinue.Name = "RadioButtonContinue"
        Me.RadioButtonContinue.Size = New System.Drawing.Size(171, 17)
        Me.RadioButtonContinue.TabIndex = 1
        Me.RadioButtonContinue.Text = "Resume interrupted calculation"
        Me.RadioButtonContinue.UseVisualStyleBackColor = True
        '
        'RadioButtonStartNew
        '
        Me.RadioButtonStartNew.AutoSize = True
        Me.RadioButtonStartNew.Checked = True
        Me.RadioButtonStartNew.Location = New System.Drawing.Point(6, 19)
        Me.RadioButtonStartNew.Name = "RadioButtonStartNew"
        Me.RadioButtonStartNew.Size = New System.Drawing.Size(295, 17)
        Me.RadioButtonStartNew.TabIndex = 0
        Me.RadioButtonStartNew.TabStop = True
        Me.RadioButtonStartNew.Text = "Perform complete calculation (clears progress information)"
        Me.RadioButtonStartNew.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(199, 179)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(109, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Calculate route costs:"
        '
        'ButtonCalculate
        '
        Me.ButtonCalculate.Location = New System.Drawing.Point(314, 174)
        Me.ButtonCalculate.Name = "ButtonCalculate"
        Me.ButtonCalculate.Size = New System.Drawing.Size(89, 22)
        Me.ButtonCalculate.TabIndex = 0
        Me.ButtonCalculate.TabStop = False
        Me.ButtonCalculate.Text = "Start"
        Me.ButtonCalculate.UseVisualStyleBackColor = True
        '
        'TabPageVehicleMapping
        '
        Me.TabPageVehicleMapping.Controls.Add(Me.ButtonAddVcMapping)
        Me.TabPageVehicleMapping.Controls.Add(Me.ButtonDeleteVcMapping)
        Me.TabPageVehicleMapping.Controls.Add(Me.ListViewVehicleMapping)
        Me.TabPageVehicleMapping.Location = New System.Drawing.Point(4, 22)
        Me.TabPageVehicleMapping.Name = "TabPageVehicleMapping"
        Me.TabPageVehicleMapping.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageVehicleMapping.Size = New System.Drawing.Size(416, 208)
        Me.TabPageVehicleMapping.TabIndex = 2
        Me.TabPageVehicleMapping.Text = "Vehicle - Expression"
        Me.TabPageVehicleMapping.UseVisualStyleBackColor = True
        '
        'ButtonAddVcMapping
        '
        Me.ButtonAddVcMapping.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonAddVcMapping.Location = New System.Drawing.Point(310, 182)
        Me.ButtonAddVcMapping.Name = "ButtonAddVcMapping"
        Me.ButtonAddVcMapping.Size = New System.Drawing.Size(100, 22)
        Me.ButtonAddVcMapping.TabIndex = 5
        Me.ButtonAddVcMapping.TabStop = False
        Me.ButtonAddVcMapping.Text = "Add"
        Me.ButtonAddVcMapping.UseVisualStyleBackColor = True
        '
        'ButtonDeleteVcMapping
        '
        Me.ButtonDeleteVcMapping.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ButtonDeleteVcMapping.Enabled = False
        Me.ButtonDeleteVcMapping.Location = New System.Drawing.Point(6, 182)
        Me.ButtonDeleteVcMapping.Name = "ButtonDeleteVcMapping"
        Me.ButtonDeleteVcMapping.Size = New System.Drawing.Size(100, 22)
        Me.ButtonDeleteVcMapping.TabIndex = 4
        Me.ButtonDeleteVcMapping.TabStop = False
        Me.ButtonDeleteVcMapping.Text = "Delete"
        Me.ButtonDeleteVcMapping.UseVisualStyleBackColor = True
        '
        'ListViewVehicleMapping
        '
        Me.ListViewVehicleMapping.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ListViewVehicleMapping.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeaderVcPk, Me.ColumnHeaderVC, Me.ColumnHeaderFormulaId, Me.ColumnHeaderFormulaName})
        Me.ListViewVehicleMapping.FullRowSelect = True
        Me.ListViewVehicleMapping.Location = New System.Drawing.Point(6, 24)
        Me.ListViewVehicleMapping.MultiSelect = False
        Me.ListViewVehicleMapping.Name = "ListViewVehicleMapping"
        Me.ListViewVehicleMapping.Size = New System.Drawing.Size(404, 151)
        Me.ListViewVehicleMapping.TabIndex = 0
        Me.ListViewVehicleMapping.TabStop = False
        Me.ListViewVehicleMapping.UseCompatibleStateImageBehavior = False
        Me.ListViewVehicleMapping.View = System.Windows.Forms.View.Details
        '
        'ColumnHeaderVcPk
        '
        Me.ColumnHeaderVcPk.DisplayIndex = 1
        Me.ColumnHeaderVcPk.Text = "VC PK"
        Me.ColumnHeaderVcPk.Width = 0
        '
        'ColumnHeaderVC
        '
        Me.ColumnHeaderVC.DisplayIndex = 0
        Me.ColumnHeaderVC.Text = "Vehicle Class"
        Me.ColumnHeaderVC.Width = 100
        '
        'ColumnHeaderFormulaId
        '
        Me.ColumnHeaderFormulaId.Text = "Formula Id"
        Me.ColumnHeaderFormulaId.Width = 0
        '
        'ColumnHeaderFormulaName
        '
        Me.ColumnHeaderFormulaName.Text = "Expression Name"
        Me.ColumnHeaderFormulaName.Width = 100
        '
        'TabPageRoutingFormula
        '
        Me.TabPageRoutingFormula.Controls.Add(Me.LabelDatabaseContents)
        Me.TabPageRoutingFormula.Controls.Add(Me.ButtonDeleteFormula)
        Me.TabPageRoutingFormula.Controls.Add(Me.ButtonAddFormula)
        Me.TabPageRoutingFormula.Controls.Add(Me.ListViewFormula)
        Me.TabPageRoutingFormula.Location = New System.Drawing.Point(4, 22)
        Me.TabPageRoutingFormula.Name = "TabPageRoutingFormula"
        Me.TabPageRoutingFormula.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageRoutingFormula.Size = New System.Drawing.Size(416, 208)
        Me.TabPageRoutingFormula.TabIndex = 1
        Me.TabPageRoutingFormula.Text = "Routing Expression"
        Me.TabPageRoutingFormula.UseVisualStyleBackColor = True
        '
        'LabelDatabaseContents
        '
        Me.LabelDatabaseContents.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelDatabaseContents.AutoSize = True
        Me.LabelDatabaseContents.ForeColor = System.Drawing.Color.Blue
        Me.LabelDatabaseContents.Location = New System.Drawing.Point(6, 6)
        Me.LabelDatabaseContents.Name = "LabelDatabaseContents"
        Me.LabelDatabaseContents.Size = New System.Drawing.Size(97, 13)
        Me.LabelDatabaseContents.TabIndex = 9
        Me.LabelDatabaseContents.Text = "Database contents"
        Me.LabelDatabaseContents.Visible = False
        '
        'ButtonDeleteFormula
        '
        Me.ButtonDeleteFormula.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ButtonDeleteFormula.Enabled = False
        Me.ButtonDeleteFormula.Location = New System.Drawing.Point(6, 181)
        Me.ButtonDeleteFormula.Name = "ButtonDeleteFormula"
        Me.ButtonDeleteFormula.Size = New System.Drawing.Size(100, 22)
        Me.ButtonDeleteFormula.TabIndex = 3
        Me.ButtonDeleteFormula.TabStop = False
        Me.ButtonDeleteFormula.Text = "Delete"
        Me.ButtonDeleteFormula.UseVisualStyleBackColor = True
        '
        'ButtonAddFormula
        '
        Me.ButtonAddFormula.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonAddFormula.Location = New System.Drawing.Point(310, 181)
        Me.ButtonAddFormula.Name = "ButtonAddFormula"
        Me.ButtonAddFormula.Size = New System.Drawing.Size(100, 22)
        Me.ButtonAddFormula.TabIndex = 2
        Me.ButtonAddFormula.TabStop = False
        Me.ButtonAddFormula.Text = "Add..."
        Me.ButtonAddFormula.UseVisualStyleBackColor = True
        '
        'ListViewFormula
        '
        Me.ListViewFormula.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ListViewFormula.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2})
        Me.ListViewFormula.FullRowSelect = True
        Me.ListViewFormula.Location = New System.Drawing.Point(6, 24)
        Me.ListViewFormula.MultiSelect = False
        Me.ListViewFormula.Name = "ListViewFormula"
        Me.ListViewFormula.Size = New System.Drawing.Size(404, 151)
        Me.ListViewFormula.TabIndex = 0
        Me.ListViewFormula.TabStop = False
        Me.ListViewFormula.UseCompatibleStateImageBehavior = False
        Me.ListViewFormula.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "Name"
        Me.ColumnHeader1.Width = 100
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Text = "Expression"
        Me.ColumnHeader2.Width = 300
        '
        'TabPageNoGo
        '
        Me.TabPageNoGo.Controls.Add(Me.Panel1)
        Me.TabPageNoGo.Controls.Add(Me.GroupBoxSpeedReduction)
        Me.TabPageNoGo.Controls.Add(Me.Label5)
        Me.TabPageNoGo.Controls.Add(Me.ComboBoxNoGo)
        Me.TabPageNoGo.Controls.Add(Me.Label4)
        Me.TabPageNoGo.Controls.Add(Me.TextBoxSnapRadius)
        Me.TabPageNoGo.Location = New System.Drawing.Point(4, 22)
        Me.TabPageNoGo.Name = "TabPageNoGo"
        Me.TabPageNoGo.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageNoGo.Size = New System.Drawing.Size(416, 208)
        Me.TabPageNoGo.TabIndex = 5
        Me.TabPageNoGo.Text = "Network"
        Me.TabPageNoGo.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.RadioButtonNodeToNode)
        Me.Panel1.Controls.Add(Me.RadioButtonFull)
        Me.Panel1.Location = New System.Drawing.Point(11, 150)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(399, 48)
        Me.Panel1.TabIndex = 5
        '
        'RadioButtonNodeToNode
        '
        Me.RadioButtonNodeToNode.AutoSize = True
        Me.RadioButtonNodeToNode.Location = New System.Drawing.Point(22, 27)
        Me.RadioButtonNodeToNode.Name = "RadioButtonNodeToNode"
        Me.RadioButtonNodeToNode.Size = New System.Drawing.Size(230, 17)
        Me.RadioButtonNodeToNode.TabIndex = 1
        Me.RadioButtonNodeToNode.TabStop = True
        Me.RadioButtonNodeToNode.Text = "Route cost = Nearest node to nearest node"
        Me.RadioButtonNodeToNode.UseVisualStyleBackColor = True
        '
        'RadioButtonFull
        '
        Me.RadioButtonFull.AutoSize = True
        Me.RadioButtonFull.Location = New System.Drawing.Point(22, 5)
        Me.RadioButtonFull.Name = "RadioButtonFull"
        Me.RadioButtonFull.Size = New System.Drawing.Size(372, 17)
        Me.RadioButtonFull.TabIndex = 0
        Me.RadioButtonFull.TabStop = True
        Me.RadioButtonFull.Text = "Route cost = Nearest point on nearest link to nearest point on nearest link"
        Me.RadioButtonFull.UseVisualStyleBackColor = True
        '
        'GroupBoxSpeedReduction
        '
        Me.GroupBoxSpeedReduction.Controls.Add(Me.Label8)
        Me.GroupBoxSpeedReduction.Controls.Add(Me.Label7)
        Me.GroupBoxSpeedReduction.Controls.Add(Me.TextBoxSpeedReductionPercent)
        Me.GroupBoxSpeedReduction.Controls.Add(Me.Label6)
        Me.GroupBoxSpeedReduction.Controls.Add(Me.ComboBoxSpeedReductionOverlay)
        Me.GroupBoxSpeedReduction.Location = New System.Drawing.Point(11, 68)
        Me.GroupBoxSpeedReduction.Name = "GroupBoxSpeedReduction"
        Me.GroupBoxSpeedReduction.Size = New System.Drawing.Size(387, 79)
        Me.GroupBoxSpeedReduction.TabIndex = 4
        Me.GroupBoxSpeedReduction.TabStop = False
        Me.GroupBoxSpeedReduction.Text = "Speed Reduction"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(156, 56)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(15, 13)
        Me.Label8.TabIndex = 8
        Me.Label8.Text = "%"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(19, 56)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(96, 13)
        Me.Label7.TabIndex = 7
        Me.Label7.Text = "Reduce Speed by:"
        '
        'TextBoxSpeedReductionPercent
        '
        Me.TextBoxSpeedReductionPercent.Location = New System.Drawing.Point(122, 53)
        Me.TextBoxSpeedReductionPercent.Name = "TextBoxSpeedReductionPercent"
        Me.TextBoxSpeedReductionPercent.Size = New System.Drawing.Size(28, 20)
        Me.TextBoxSpeedReductionPercent.TabIndex = 6
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(19, 27)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(93, 13)
        Me.Label6.TabIndex = 5
        Me.Label6.Text = "Reduce Speed in:"
        '
        'ComboBoxSpeedReductionOverlay
        '
        Me.ComboBoxSpeedReductionOverlay.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxSpeedReductionOverlay.FormattingEnabled = True
        Me.ComboBoxSpeedReductionOverlay.Location = New System.Drawing.Point(122, 24)
        Me.ComboBoxSpeedReductionOverlay.Name = "ComboBoxSpeedReductionOverlay"
        Me.ComboBoxSpeedReductionOverlay.Size = New System.Drawing.Size(245, 21)
        Me.ComboBoxSpeedReductionOverlay.TabIndex = 4
        Me.ComboBoxSpeedReductionOverlay.TabStop = False
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(26, 40)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(66, 13)
        Me.Label5.TabIndex = 3
        Me.Label5.Text = "No Go Area:"
        '
        'ComboBoxNoGo
        '
        Me.ComboBoxNoGo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxNoGo.FormattingEnabled = True
        Me.ComboBoxNoGo.Location = New System.Drawing.Point(129, 37)
        Me.ComboBoxNoGo.Name = "ComboBoxNoGo"
        Me.ComboBoxNoGo.Size = New System.Drawing.Size(245, 21)
        Me.ComboBoxNoGo.TabIndex = 2
        Me.ComboBoxNoGo.TabStop = False
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(26, 11)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(97, 13)
        Me.Label4.TabIndex = 1
        Me.Label4.Text = "Snap Distance (m):"
        '
        'TextBoxSnapRadius
        '
        Me.TextBoxSnapRadius.Location = New System.Drawing.Point(129, 11)
        Me.TextBoxSnapRadius.Name = "TextBoxSnapRadius"
        Me.TextBoxSnapRadius.Size = New System.Drawing.Size(53, 20)
        Me.TextBoxSnapRadius.TabIndex = 0
        Me.TextBoxSnapRadius.TabStop = False
        '
        'TabPageDatabase
        '
        Me.TabPageDatabase.Controls.Add(Me.GroupBoxOpenDatabase)
        Me.TabPageDatabase.Controls.Add(Me.GroupBoxNewDatabase)
        Me.TabPageDatabase.Controls.Add(Me.Label3)
        Me.TabPageDatabase.Location = New System.Drawing.Point(4, 22)
        Me.TabPageDatabase.Name = "TabPageDatabase"
        Me.TabPageDatabase.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageDatabase.Size = New System.Drawing.Size(416, 208)
        Me.TabPageDatabase.TabIndex = 0
        Me.TabPageDatabase.Text = "Database"
        Me.TabPageDatabase.UseVisualStyleBackColor = True
        '
        'GroupBoxOpenDatabase
        '
        Me.GroupBoxOpenDatabase.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBoxOpenDatabase.Controls.Add(Me.ButtonOpenExisting)
        Me.GroupBoxOpenDatabase.Location = New System.Drawing.Point(6, 81)
        Me.GroupBoxOpenDatabase.Name = "GroupBoxOpenDatabase"
        Me.GroupBoxOpenDatabase.Size = New System.Drawing.Size(404, 50)
        Me.GroupBoxOpenDatabase.TabIndex = 7
        Me.GroupBoxOpenDatabase.TabStop = False
        Me.GroupBoxOpenDatabase.Text = "Open Existing Database"
        '
        'ButtonOpenExisting
        '
        Me.ButtonOpenExisting.Location = New System.Drawing.Point(208, 19)
        Me.ButtonOpenExisting.Name = "ButtonOpenExisting"
        Me.ButtonOpenExisting.Size = New System.Drawing.Size(85, 23)
        Me.ButtonOpenExisting.TabIndex = 5
        Me.ButtonOpenExisting.TabStop = False
        Me.ButtonOpenExisting.Text = "Open"
        Me.ButtonOpenExisting.UseVisualStyleBackColor = True
        '
        'GroupBoxNewDatabase
        '
        Me.GroupBoxNewDatabase.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBoxNewDatabase.Controls.Add(Me.CheckBoxDistances)
        Me.GroupBoxNewDatabase.Controls.Add(Me.ButtonCreateDatabase)
        Me.GroupBoxNewDatabase.Location = New System.Drawing.Point(6, 20)
        Me.GroupBoxNewDatabase.Name = "GroupBoxNewDatabase"
        Me.GroupBoxNewDatabase.Size = New System.Drawing.Size(404, 50)
        Me.GroupBoxNewDatabase.TabIndex = 6
        Me.GroupBoxNewDatabase.TabStop = False
        Me.GroupBoxNewDatabase.Text = "Create New Database"
        '
        'CheckBoxDistances
        '
        Me.CheckBoxDistances.AutoSize = True
        Me.CheckBoxDistances.Location = New System.Drawing.Point(6, 19)
        Me.CheckBoxDistances.Name = "CheckBoxDistances"
        Me.CheckBoxDistances.Size = New System.Drawing.Size(196, 17)
        Me.CheckBoxDistances.TabIndex = 3
        Me.CheckBoxDistances.Text = "Include travel distances in database"
        Me.CheckBoxDistances.UseVisualStyleBackColor = True
        '
        'ButtonCreateDatabase
        '
        Me.ButtonCreateDatabase.Location = New System.Drawing.Point(208, 15)
        Me.ButtonCreateDatabase.Name = "ButtonCreateDatabase"
        Me.ButtonCreateDatabase.Size = New System.Drawing.Size(85, 23)
        Me.ButtonCreateDatabase.TabIndex = 2
        Me.ButtonCreateDatabase.TabStop = False
        Me.ButtonCreateDatabase.Text = "Create"
        Me.ButtonCreateDatabase.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(38, 163)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(0, 13)
        Me.Label3.TabIndex = 4
        '
        'TabControl1
        '
        Me.TabControl1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TabControl1.Controls.Add(Me.TabPageDatabase)
        Me.TabControl1.Controls.Add(Me.TabPageNoGo)
        Me.TabControl1.Controls.Add(Me.TabPageRoutingFormula)
        Me.TabControl1.Controls.Add(Me.TabPageVehicleMapping)
        Me.TabControl1.Controls.Add(Me.TabPageCalculate)
        Me.TabControl1.Location = New System.Drawing.Point(12, 57)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(424, 234)
        Me.TabControl1.TabIndex = 6
        '
        'frmStoredCostsCreateDb
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(451, 332)
        Me.Controls.Add(Me.LabelRouteCostDatabase)
        Me.Controls.Add(Me.LabelCwmDatabase)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.cmdClose)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmStoredCostsCreateDb"
        Me.Text = "Stored Route Costs Database"
        Me.TabPageCalculate.ResumeLayout(False)
        Me.TabPageCalculate.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.TabPageVehicleMapping.ResumeLayout(False)
        Me.TabPageRoutingFormula.ResumeLayout(False)
        Me.TabPageRoutingFormula.PerformLayout()
        Me.TabPageNoGo.ResumeLayout(False)
        Me.TabPageNoGo.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.GroupBoxSpeedReduction.ResumeLayout(False)
        Me.GroupBoxSpeedReduction.PerformLayout()
        Me.TabPageDatabase.ResumeLayout(False)
        Me.TabPageDatabase.PerformLayout()
        Me.GroupBoxOpenDatabase.ResumeLayout(False)
        Me.GroupBoxNewDatabase.ResumeLayout(False)
        Me.GroupBoxNewDatabase.PerformLayout()
        Me.TabControl1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents LabelCwmDatabase As System.Windows.Forms.Label
    Friend WithEvents LabelRouteCostDatabase As System.Windows.Forms.Label
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents TabPageCalculate As System.Windows.Forms.TabPage
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents RadioButtonUseFilters As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButtonAllIncidents As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents RadioButtonContinue As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButtonStartNew As System.Windows.Forms.RadioButton
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ButtonCalculate As System.Windows.Forms.Button
    Friend WithEvents TabPageVehicleMapping As System.Windows.Forms.TabPage
    Friend WithEvents ButtonAddVcMapping As System.Windows.Forms.Button
    Friend WithEvents ButtonDeleteVcMapping As System.Windows.Forms.Button
    Friend WithEvents ListViewVehicleMapping As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeaderVcPk As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeaderVC As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeaderFormulaId As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeaderFormulaName As System.Windows.Forms.ColumnHeader
    Friend WithEvents TabPageRoutingFormula As System.Windows.Forms.TabPage
    Friend WithEvents ButtonDeleteFormula As System.Windows.Forms.Button
    Friend WithEvents ButtonAddFormula As System.Windows.Forms.Button
    Friend WithEvents ListViewFormula As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents TabPageNoGo As System.Windows.Forms.TabPage
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents ComboBoxNoGo As System.Windows.Forms.ComboBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents TextBoxSnapRadius As System.Windows.Forms.TextBox
    Friend WithEvents TabPageDatabase As System.Windows.Forms.TabPage
    Friend WithEvents ButtonOpenExisting As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents ButtonCreateDatabase As System.Windows.Forms.Button
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents ButtonDeleteRouteCosts As System.Windows.Forms.Button
    Friend WithEvents GroupBoxSpeedReduction As System.Windows.Forms.GroupBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents TextBoxSpeedReductionPercent As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents ComboBoxSpeedReductionOverlay As System.Windows.Forms.ComboBox
    Friend WithEvents RadioButtonUnroutable As System.Windows.Forms.RadioButton
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents RadioButtonNodeToNode As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButtonFull As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBoxOpenDatabase As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBoxNewDatabase As System.Windows.Forms.GroupBox
    Friend WithEvents CheckBoxDistances As System.Windows.Forms.CheckBox
    Friend WithEvents LabelDatabaseContents As System.Windows.Forms.Label
End Class
