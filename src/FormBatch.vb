Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization

Imports Talbenor.SIS.GisLink.Library

''' <summary>
''' The grid is the batch itself: Cells(0) holds the operation name that every Select Case switches
''' on, and Cells(1) holds the operation object. Row order is both the run order and the save order.
''' </summary>
Public Class FormBatch

  ' Variables for this class
  Private _sis As MapModeller
  Private _batchFIle As String = Nothing

  ' Need the base case and scenarios for comparisons
  Private _baseCase As wmWorkbook = Nothing
  Private _scenarios As List(Of wmWorkbook) = Nothing

  Public Sub New(ByVal sisDesktop As MapModeller)

    ' This call is required by the designer.
    InitializeComponent()
    ' Add any initialization after the InitializeComponent() call.

    ' SIS Desktop
    _sis = sisDesktop

  End Sub
  Private Sub FormBatch_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    ' Is the WM database attached?
    If DatabaseOpen(_sis) = False Then
      MsgBox(Globals.gvMsgDatabaseNotOpen, vbExclamation, Globals.gvMsgBoxTitle)
      Me.Close()
      Exit Sub
    End If

    ' Fill the operations combobox
    ComboBoxOperation.Items.Add("ATTENDANCE")
    ComboBoxOperation.Items.Add("COMPARE")
    ComboBoxOperation.Items.Add("FILTERS")
    ComboBoxOperation.Items.Add("INCIDENTS")
    ComboBoxOperation.Items.Add("PREDICT")
    ComboBoxOperation.Items.Add("TURNOUT")
    ComboBoxOperation.Items.Add("UTILISATION")
    ' Default operation to attendance
    ComboBoxOperation.SelectedIndex = 0

    enableMenuItems()

  End Sub
  Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click

    ' Close the form
    Me.Close()

  End Sub

#Region "DataGridView Events"

  ' Edit a batch operation already created and saved - re-run machinery presented in exactly the same way as for individual runs
  Private Sub DataGridViewOperations_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridViewOperations.CellContentClick
    ' Column 2 is the Edit button column, and RowIndex -1 is the header row. Clicks on the other
    ' columns do nothing.
    If e.RowIndex >= 0 And e.ColumnIndex = 2 Then

      ' In Edit mode
      gvRunMode = Globals.RunMode.BatchEdit

      ' Open the modeller
      Select Case (DataGridViewOperations.Rows(e.RowIndex).Cells(0).Value.ToString.ToUpper)
        Case "TURNOUT"
          Dim tm As TurnOutModel = CType(DataGridViewOperations.Rows(e.RowIndex).Cells(1).Value, TurnOutModel)
          ' The stored options are applied before the dialog is constructed, so they are in place
          ' when the dialog reads its state.
          tm.setOptions()
          ' Display the create model form
          Dim mdl As New frmModelling(_sis)
          mdl.StartPosition = FormStartPosition.CenterScreen
          If mdl.ShowDialog = Windows.Forms.DialogResult.OK Then
            ' The cell gets a new object built from the dialog. On Cancel the cell keeps the old
            ' object untouched.
            tm = New TurnOutModel(_sis, mdl.cbARTables.SelectedItem.ToString, mdl.cbRSTables.SelectedItem.ToString, mdl.cbStationTables.SelectedItem.ToString, mdl.txtRSName.Text)
            ' Replace the existing one
            DataGridViewOperations.Rows(e.RowIndex).Cells(1).Value = tm
            DataGridViewOperations.ClearSelection()
          End If
          mdl = Nothing

        Case "PREDICT"
          Dim pm As PredictModel = CType(DataGridViewOperations.Rows(e.RowIndex).Cells(1).Value, PredictModel)
          pm.setOptions()
          ' Display the model box
          Dim mdl As New frmPredictStations(_sis)
          mdl.StartPosition = FormStartPosition.CenterScreen
          If mdl.ShowDialog = Windows.Forms.DialogResult.OK Then
            pm = New PredictModel(_sis, mdl.cbARTables.SelectedItem.ToString, mdl.cbRSTables.SelectedItem.ToString, mdl.cbStationTables.SelectedItem.ToString, mdl.LabelExcelFileName.Text)
            ' Replace the existing one
            DataGridViewOperations.Rows(e.RowIndex).Cells(1).Value = pm
            DataGridViewOperations.ClearSelection()
          End If
          mdl = Nothing

        ' The filters dialog result is not checked, so the row is always replaced with a Filters
        ' built from the state after the dialog closes, even if the user cancelled.
        Case "FILTERS"
          Dim f As Filters = CType(DataGridViewOperations.Rows(e.RowIndex).Cells(1).Value, Filters)
          ' Set the filters
          f.SetFilters()
          ' Display the update filters form
          Dim mdl As New frmSetFilters(_sis)
          mdl.StartPosition = FormStartPosition.CenterScreen
          mdl.ShowDialog()
          ' Recreate based on whatever the user selected and enter into grid
          f = New Filters(_sis)
          DataGridViewOperations.Rows(e.RowIndex).Cells(1).Value = f
          DataGridViewOperations.ClearSelection()

        Case "ATTENDANCE"
          Dim at As Attendance = CType(DataGridViewOperations.Rows(e.RowIndex).Cells(1).Value, Attendance)
          at.SetOptions()
          ' Display the attendance form
          Dim mdl As New frmAttendance(_sis)
          mdl.StartPosition = FormStartPosition.CenterScreen
          If mdl.ShowDialog = Windows.Forms.DialogResult.OK Then
            at = New Attendance(_sis, mdl.cbTable.SelectedItem.ToString, mdl.LabelExcelFileName.Text)
            ' Replace the existing one
            DataGridViewOperations.Rows(e.RowIndex).Cells(1).Value = at
            DataGridViewOperations.ClearSelection()
          End If
          mdl = Nothing

        Case "UTILISATION"
          Dim uu As Utilisation = CType(DataGridViewOperations.Rows(e.RowIndex).Cells(1).Value, Utilisation)
          uu.SetOptions()
          ' Display the unit utilisation form
          Dim mdl As New frmUnitUtilisation(_sis)
          mdl.StartPosition = FormStartPosition.CenterScreen
          If mdl.ShowDialog = Windows.Forms.DialogResult.OK Then
            uu = New Utilisation(_sis, mdl.cbTable.SelectedItem.ToString, mdl.LabelExcelFileName.Text)
            ' Replace the existing one
            DataGridViewOperations.Rows(e.RowIndex).Cells(1).Value = uu
            DataGridViewOperations.ClearSelection()
          End If
          mdl = Nothing

        Case "INCIDENTS"
          Dim inc As Incidents = CType(DataGridViewOperations.Rows(e.RowIndex).Cells(1).Value, Incidents)
          inc.SetOptions()
          ' Display the incidents form
          Dim mdl As New frmIncidentsAndStations(_sis)
          mdl.StartPosition = FormStartPosition.CenterScreen
          If mdl.ShowDialog = Windows.Forms.DialogResult.OK Then
            inc = New Incidents(_sis, mdl.cbTable.SelectedItem.ToString, mdl.LabelExcelFileName.Text)
            ' Replace the existing one
            DataGridViewOperations.Rows(e.RowIndex).Cells(1).Value = inc
            DataGridViewOperations.ClearSelection()
          End If
          mdl = Nothing

        Case "COMPARE"
          Dim c As Comparison = CType(DataGridViewOperations.Rows(e.RowIndex).Cells(1).Value, Comparison)
          c.SetOptions()
          ' Set the base case and scenarios so the comparator form can show them
          _baseCase = New wmWorkbook(c.BaseCase.WorkbookType, c.BaseCase.FileLocation)
          _scenarios = New List(Of wmWorkbook)
          For Each bw As batchWorkbook In c.Scenarios
            _scenarios.Add(New wmWorkbook(bw.WorkbookType, bw.FileLocation))
          Next
          Dim mdl As New FormCompareWorkbooks(_sis, Me)
          mdl.StartPosition = FormStartPosition.CenterScreen
          If mdl.ShowDialog = Windows.Forms.DialogResult.OK Then
            c = New Comparison(_sis, mdl.BaseCase, mdl.ListBoxScenarios, mdl.LabelExcelFileName.Text)
            ' Replace the existing one
            DataGridViewOperations.Rows(e.RowIndex).Cells(1).Value = c
            DataGridViewOperations.ClearSelection()
          End If
          ' Both fields are reset so the next comparator opened from Add sees no base case or
          ' scenarios.
          _baseCase = Nothing
          _scenarios.Clear()
          _scenarios = Nothing

        Case Else
          topMostMsgBox("Unsupported operation", MessageBoxButtons.OK, MessageBoxIcon.Information, gvMsgBoxTitle)

      End Select

      ' Back to user mode
      gvRunMode = Globals.RunMode.User

    End If

  End Sub

#End Region

#Region "DataGridView Buttons"

  ' Add button - enter into the dataGrid the required operator
  Private Sub ButtonAddOperation_Click(sender As Object, e As EventArgs) Handles ButtonAddOperation.Click

    ' Run mode
    gvRunMode = Globals.RunMode.BatchSetup

    ' Open the modeller
    Select Case (ComboBoxOperation.SelectedItem.ToString.ToUpper)

      Case "TURNOUT"
        ' Display the create model form
        Dim mdl As New frmModelling(_sis)
        mdl.StartPosition = FormStartPosition.CenterScreen
        If mdl.ShowDialog = Windows.Forms.DialogResult.OK Then
          Dim tm As New TurnOutModel(_sis, mdl.cbARTables.SelectedItem.ToString, mdl.cbRSTables.SelectedItem.ToString, mdl.cbStationTables.SelectedItem.ToString, mdl.txtRSName.Text)
          ' Enter into the grid
          Dim index As Integer = DataGridViewOperations.RowCount
          ' The index is read before Rows.Add. Because AllowUserToAddRows is False there is no
          ' placeholder row, so RowCount before the add equals the new row's index. Example: with
          ' 3 rows, the new row is index 3.
          Dim row As New DataGridViewRow
          DataGridViewOperations.Rows.Add(row)
          ' This text must match one of the Case labels after ToUpper, or edit, run and the
          ' comparable-workbook scan fall through to their Case Else.
          DataGridViewOperations.Rows(index).Cells(0).Value = tm.Operation
          ' Saving casts this cell to BatchOperation, so any object stored here must be one.
          DataGridViewOperations.Rows(index).Cells(1).Value = tm
          DataGridViewOperations.ClearSelection()
        End If
        mdl = Nothing

      Case "PREDICT"
        ' Display the model box
        Dim mdl As New frmPredictStations(_sis)
        mdl.StartPosition = FormStartPosition.CenterScreen
        If mdl.ShowDialog = Windows.Forms.DialogResult.OK Then
          Dim pm As New PredictModel(_sis, mdl.cbARTables.SelectedItem.ToString, mdl.cbRSTables.SelectedItem.ToString, mdl.cbStationTables.SelectedItem.ToString, mdl.LabelExcelFileName.Text)
          ' Enter into the grid
          Dim index As Integer = DataGridViewOperations.RowCount
          Dim row As New DataGridViewRow
          DataGridViewOperations.Rows.Add(row)
          DataGridViewOperations.Rows(index).Cells(0).Value = pm.Operation
          DataGridViewOperations.Rows(index).Cells(1).Value = pm
          DataGridViewOperations.ClearSelection()
        End If
        mdl = Nothing

      Case "FILTERS"
        ' Display the update filters form
        Dim mdl As New frmSetFilters(_sis)
        mdl.StartPosition = FormStartPosition.CenterScreen
        ' As in edit, the dialog result is ignored and a Filters row is added whether or not the
        ' user confirmed.
        mdl.ShowDialog()
        ' Create based on whatever the user selected and enter into grid
        Dim f As New Filters(_sis)
        Dim index As Integer = DataGridViewOperations.RowCount
        Dim row As New DataGridViewRow
        DataGridViewOperations.Rows.Add(row)
        DataGridViewOperations.Rows(index).Cells(0).Value = f.Operation
        DataGridViewOperations.Rows(index).Cells(1).Value = f
        DataGridViewOperations.ClearSelection()

      ' Only TURNOUT rows already in the grid when this runs are published, so a turnout model
      ' added later is not visible to this dialog.
      Case "ATTENDANCE"
        ' Set the model names already added
        setModelNames()
        ' Display the set filters form
        Dim mdl As New frmAttendance(_sis)
        mdl.StartPosition = FormStartPosition.CenterScreen
        If mdl.ShowDialog = Windows.Forms.DialogResult.OK Then
          Dim at As New Attendance(_sis, mdl.cbTable.SelectedItem.ToString, mdl.LabelExcelFileName.Text)
          ' Create based on whatever the user selected and enter into grid
          Dim index As Integer = DataGridViewOperations.RowCount
          Dim row As New DataGridViewRow
          DataGridViewOperations.Rows.Add(row)
          DataGridViewOperations.Rows(index).Cells(0).Value = at.Operation
          DataGridViewOperations.Rows(index).Cells(1).Value = at
          DataGridViewOperations.ClearSelection()
        End If
        mdl = Nothing

      Case "UTILISATION"
        ' Set the model names already added
        setModelNames()
        ' Display the set filters form
        Dim mdl As New frmUnitUtilisation(_sis)
        mdl.StartPosition = FormStartPosition.CenterScreen
        If mdl.ShowDialog = Windows.Forms.DialogResult.OK Then
          Dim uu As New Utilisation(_sis, mdl.cbTable.SelectedItem.ToString, mdl.LabelExcelFileName.Text)
          ' Create based on whatever the user selected and enter into grid
          Dim index As Integer = DataGridViewOperations.RowCount
          Dim row As New DataGridViewRow
          DataGridViewOperations.Rows.Add(row)
          DataGridViewOperations.Rows(index).Cells(0).Value = uu.Operation
          DataGridViewOperations.Rows(index).Cells(1).Value = uu
          DataGridViewOperations.ClearSelection()
        End If
        mdl = Nothing

      Case "INCIDENTS"
        ' Set the model names already added
        setModelNames()
        ' Display the set filters form
        Dim mdl As New frmIncidentsAndStations(_sis)
        mdl.StartPosition = FormStartPosition.CenterScreen
        If mdl.ShowDialog = Windows.Forms.DialogResult.OK Then
          Dim inc As New Incidents(_sis, mdl.cbTable.SelectedItem.ToString, mdl.LabelExcelFileName.Text)
          ' Create based on whatever the user selected and enter into grid
          Dim index As Integer = DataGridViewOperations.RowCount
          Dim row As New DataGridViewRow
          DataGridViewOperations.Rows.Add(row)
          DataGridViewOperations.Rows(index).Cells(0).Value = inc.Operation
          DataGridViewOperations.Rows(index).Cells(1).Value = inc
          DataGridViewOperations.ClearSelection()
        End If
        mdl = Nothing

      Case "COMPARE"
        ' Set up comparator and send to user form for setting baseCase and scenarios
        Dim mdl As New FormCompareWorkbooks(_sis, Me)
        mdl.StartPosition = FormStartPosition.CenterScreen
        If mdl.ShowDialog = Windows.Forms.DialogResult.OK Then
          Dim c As New Comparison(_sis, mdl.BaseCase, mdl.ListBoxScenarios, mdl.LabelExcelFileName.Text)
          ' Create based on whatever the user selected and enter into grid
          Dim index As Integer = DataGridViewOperations.RowCount
          Dim row As New DataGridViewRow
          DataGridViewOperations.Rows.Add(row)
          DataGridViewOperations.Rows(index).Cells(0).Value = c.Operation
          DataGridViewOperations.Rows(index).Cells(1).Value = c
          DataGridViewOperations.ClearSelection()
        End If
        mdl = Nothing

      Case Else
        topMostMsgBox("Operation not recognised", MessageBoxButtons.OK, MessageBoxIcon.Error, gvMsgBoxTitle)

    End Select

    ' Back to user mode
    gvRunMode = Globals.RunMode.User

  End Sub
  ''' <summary>
  ''' Publishes the tab-separated names of TURNOUT rows whose model is not already in
  ''' getListOfTurnoutModels(True). Example: rows "A" and "B", with "A" already listed, give "B".
  ''' With neither listed they give "A" + vbTab + "B".
  ''' </summary>
  Private Sub setModelNames()
    ' Set the model names for the batch in the users settings
    ' This allows FilterUpdates to access a list of the modeled OOTS that the UPRN/USRN might appear in
    Dim strModels As String = ""
    If DataGridViewOperations.RowCount > 0 Then
      Dim lstOotModels As List(Of String) = getListOfTurnoutModels(True)
      Dim strColumnValues As New Text.StringBuilder
      For i As Integer = 0 To DataGridViewOperations.RowCount - 1
        If DataGridViewOperations.Rows(i).Cells(0).Value.ToString.ToUpper = "TURNOUT" Then
          Dim tm As TurnOutModel = CType(DataGridViewOperations.Rows(i).Cells(1).Value, TurnOutModel)
          ' Only add turnout models not in that list of models modelled for this workbook, i.e. no duplications
          If lstOotModels.Contains(tm.ModelName) = False Then
            If strColumnValues.Length > 0 Then strColumnValues.Append(vbTab)
            strColumnValues.Append(tm.ModelName)
          End If
        End If
      Next
      If strColumnValues.Length > 0 Then strModels = strColumnValues.ToString
    End If
    ' The value is written even when it is empty, so an empty grid or all-known models clears any
    ' earlier list.
    sisLib.sisSetProfileStr(_sis, "WorkloadModeller::Modelling::Batch::TurnoutModels$", strModels)

  End Sub

#End Region

#Region "Run operations"

  ' Run batch - go through the grid
  Private Sub runBatch()

    ' Make sure there is something to run
    If DataGridViewOperations.RowCount > 0 Then
      AuditFileWriteNoTab("Running batch")
      ' Rows run strictly top to bottom, so a step that depends on another, such as COMPARE
      ' reading earlier outputs, must sit below it.
      For i As Integer = 0 To DataGridViewOperations.RowCount - 1
        ' With MultiSelect False this moves the single selection to the running row as the batch
        ' progresses.
        DataGridViewOperations.Rows(i).Selected = True
        runOperation(DataGridViewOperations.Rows(i))
      Next
      DataGridViewOperations.ClearSelection()
      topMostMsgBox("Batch complete", MessageBoxButtons.OK, MessageBoxIcon.Information, gvMsgBoxTitle)
    Else
      topMostMsgBox("The batch is empty", vbOKOnly, vbExclamation, gvMsgBoxTitle)
    End If

  End Sub
  Private Sub DataGridViewOperations_RowsAdded(sender As Object, e As DataGridViewRowsAddedEventArgs) Handles DataGridViewOperations.RowsAdded
    enableMenuItems()
  End Sub
  Private Sub DataGridViewOperations_RowsRemoved(sender As Object, e As DataGridViewRowsRemovedEventArgs) Handles DataGridViewOperations.RowsRemoved
    enableMenuItems()
  End Sub
  Private Sub enableMenuItems()
    ' Run and Save are enabled only when there is at least one row. This is re-evaluated on every
    ' add and remove, including Rows.Clear.
    RunBatchToolStripMenuItem.Enabled = (DataGridViewOperations.RowCount > 0)
    RunSelectedToolStripMenuItem.Enabled = (DataGridViewOperations.SelectedRows.Count > 0)
    SaveAsToolStripMenuItem.Enabled = (DataGridViewOperations.RowCount > 0)
    SaveToolStripMenuItem.Enabled = (DataGridViewOperations.RowCount > 0)

  End Sub
  Private Sub DataGridViewOperations_SelectionChanged(sender As Object, e As EventArgs) Handles DataGridViewOperations.SelectionChanged
    RunSelectedToolStripMenuItem.Enabled = (DataGridViewOperations.SelectedRows.Count > 0)
  End Sub
  Private Sub RunBatchToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles RunBatchToolStripMenuItem.Click
    runBatch()
  End Sub
  Private Sub RunSelectedToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles RunSelectedToolStripMenuItem.Click
    ' Run the selected row
    If DataGridViewOperations.SelectedRows.Count > 0 Then
      AuditFileWriteNoTab("Running selected batch operation")
      ' With MultiSelect False, SelectedRows(0) is the only selected row.
      runOperation(DataGridViewOperations.SelectedRows(0))
      topMostMsgBox("Operation complete", MessageBoxButtons.OK, MessageBoxIcon.Information, gvMsgBoxTitle)
    Else
      topMostMsgBox("No operation is selected", vbOKOnly, vbExclamation, gvMsgBoxTitle)
    End If

  End Sub
  ''' <summary>
  ''' Runs one row with gvRunMode set to Batch for the duration. The mode is reset to User only
  ''' after the Select Case completes.
  ''' </summary>
  Private Sub runOperation(ByVal dgvr As DataGridViewRow)
    ' Start running
    Dim op As String = dgvr.Cells(0).Value.ToString.ToUpper
    ' Set run type to batch
    gvRunMode = Globals.RunMode.Batch
    ' Run the operation
    Select Case (op)
      Case "TURNOUT"
        Dim tm As TurnOutModel = CType(dgvr.Cells(1).Value, TurnOutModel)
        ' Check everything set up, this adds details to the settings for this model so they can be accessed again using the SetOptions procedure
        tm.setOptions()
        ' Run the model
        modellingCommonCode.ModelOot(_sis, tm.CalloutSet, tm.ApplianceSet, tm.StationSet, tm.ModelName, tm.FavourStation.ToUpper = "YES")
      Case "PREDICT"
        Dim pm As PredictModel = CType(dgvr.Cells(1).Value, PredictModel)
        ' Check everything set up, this adds details to the settings for this model so they can be accessed again using the SetOptions procedure
        pm.setOptions()
        ' Run the model
        modellingCommonCode.ModelStationAllocation(_sis, pm.CalloutSet, pm.ApplianceSet, pm.StationSet, pm.OutputFile)
      Case "FILTERS"
        Dim f As Filters = CType(dgvr.Cells(1).Value, Filters)
        AuditFileWriteNoTab(String.Format("Setting filters: {0}", f.ToString))
        ' No update form in batch mode - effectively working in automatic mode here as the filters will be created based on which ones have been previously applied
        f.SetFilters()

      Case "ATTENDANCE"
        Dim a As Attendance = CType(dgvr.Cells(1).Value, Attendance)
        AuditFileWriteNoTab(String.Format("Attendance analysis: {0}", a.ToString))
        ' Set the analysis results form to attendance
        a.SetOptions()
        ' Display the results form but hidden
        Dim mdlResults As New frmResults(_sis)
        mdlResults.StartPosition = FormStartPosition.CenterParent
        ' ShowDialog is modal, so the next row does not start until this form closes.
        mdlResults.ShowDialog()

      Case "UTILISATION"
        Dim u As Utilisation = CType(dgvr.Cells(1).Value, Utilisation)
        AuditFileWriteNoTab(String.Format("Unit utilisation: {0}", u.ToString))
        u.SetOptions()
        ' Display the results form but hidden
        Dim mdlResults As New frmUnitUtilisation(_sis)
        mdlResults.StartPosition = FormStartPosition.CenterParent
        mdlResults.ShowDialog()

      Case "INCIDENTS"
        Dim inc As Incidents = CType(dgvr.Cells(1).Value, Incidents)
        AuditFileWriteNoTab(String.Format("Attendance analysis: {0}", inc.ToString))
        inc.SetOptions()
        ' Display the results form but hidden
        Dim mdlResults As New frmResults(_sis)
        mdlResults.StartPosition = FormStartPosition.CenterParent
        mdlResults.ShowDialog()

      Case "COMPARE"
        Dim c As Comparison = CType(dgvr.Cells(1).Value, Comparison)
        AuditFileWriteNoTab(String.Format("Workbook comparison: {0}", c.ToString))
        ' Reopen all the comparable workbooks
        Dim wmB As New wmWorkbook
        wmB.openWorkbook(c.BaseCase.FileLocation)
        Dim lstWmScenarios As New List(Of wmWorkbook)
        For Each bw As batchWorkbook In c.Scenarios
          Dim wmScenario As New wmWorkbook
          wmScenario.openWorkbook(bw.FileLocation)
          lstWmScenarios.Add(wmScenario)
        Next
        Dim currentCursor As Cursor = Cursor.Current
        Cursor.Current = Cursors.WaitCursor
        ' Compare workbooks
        If wmB.Compare(lstWmScenarios, c.OutputFile) = False Then
          modellingCommonCode.writeExclamation(wmB.ErrorMessage, MessageBoxIcon.Exclamation)
        End If
        Cursor.Current = currentCursor

      Case Else
        topMostMsgBox("Operation not recognised", MessageBoxButtons.OK, MessageBoxIcon.Error, gvMsgBoxTitle)

    End Select
    gvRunMode = Globals.RunMode.User

  End Sub

#End Region

#Region "File menu item actions"

  ' Save as
  Private Sub SaveAsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SaveAsToolStripMenuItem.Click
    saveBatchFile()
  End Sub
  ''' <summary>
  ''' On Cancel, _batchFIle is left as it was. A failed delete aborts without touching it. A failed
  ''' write sets it to "", so the next Save asks for a file again.
  ''' </summary>
  Private Sub saveBatchFile()
    ' Do nothing if empty
    If DataGridViewOperations.RowCount = 0 Then
      topMostMsgBox("Batch is empty", vbOKOnly, vbExclamation, gvMsgBoxTitle)
      Exit Sub
    End If
    Dim svb As New SaveFileDialog
    svb.Title = "Save Workload Modeller batch file"
    svb.OverwritePrompt = True
    svb.Filter = "WM batch file|*.xml"

    ' Write to file it the user OK'd the dialog
    If svb.ShowDialog = Windows.Forms.DialogResult.OK Then
      ' Delete the file if it exists
      If File.Exists(svb.FileName) Then
        Try
          File.Delete(svb.FileName)
        Catch ex As Exception
          topMostMsgBox(ex.Message, vbOKOnly, vbExclamation, gvMsgBoxTitle)
          Exit Sub
        End Try
      End If
      ' Save
      If serialiseBatchFile(svb.FileName) Then
        _batchFIle = svb.FileName
      Else
        _batchFIle = ""
      End If
    End If

  End Sub
  ''' <summary>
  ''' Every row's Cells(1) is written in grid order under a root element named "Batch". Loading uses
  ''' the same type and root name, and the two must stay in step.
  ''' </summary>
  Private Function serialiseBatchFile(ByVal fileName As String) As Boolean
    ' Return value
    Dim status As Boolean = False

    ' Write to xml - a list of batch operators
    Dim batchOps As New List(Of BatchOperation)
    For Each row As DataGridViewRow In DataGridViewOperations.Rows
      Dim batchOp As BatchOperation = CType(row.Cells(1).Value, BatchOperation)
      batchOps.Add(batchOp)
    Next

    ' Serialize to the xml file
    Dim serializer As New XmlSerializer(GetType(List(Of BatchOperation)), New XmlRootAttribute("Batch"))
    ' Open the xml file
    Try
      Using fs As FileStream = File.Open(fileName, FileMode.Create, FileAccess.Write)
        serializer.Serialize(fs, batchOps)
        status = True
      End Using
    Catch ex As Exception
      topMostMsgBox(ex.Message, vbOKOnly, vbExclamation, gvMsgBoxTitle)
    End Try

    Return status

  End Function
  ' Open
  Private Sub OpenToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles OpenToolStripMenuItem.Click

    ' Instantiate the form
    Dim opn As New OpenFileDialog

    ' Configure 
    opn.FileName = ""
    opn.Title = "Open Workload Modeller batch file"
    opn.CheckFileExists = True
    opn.Filter = "WM batch file|*.xml"
    opn.FilterIndex = 0

    If opn.ShowDialog = Windows.Forms.DialogResult.OK Then

      ' Is this batch compiled for the WM database in use?
      Dim currentDatabase As Boolean = True
      Dim batchDatabase As String = Nothing

      ' Use default Xml serialisation  
      Dim serializer As New XmlSerializer(GetType(List(Of BatchOperation)), New XmlRootAttribute("Batch"))
      ' Open the Xml file
      Dim batchXmlOperations As List(Of BatchOperation) = Nothing
      ' The grid is cleared only after Deserialize succeeds, so an unreadable file leaves the
      ' current batch in place.
      Try
        Using fs As FileStream = File.OpenRead(opn.FileName)
          batchXmlOperations = CType(serializer.Deserialize(fs), List(Of BatchOperation))
        End Using
        ' Clear the existing grid
        DataGridViewOperations.Rows.Clear()
        ' Load from xml file
        For Each batchOperation As BatchOperation In batchXmlOperations

          ' Set this sis link in the batch operation instance so they can be acted on against the correct desktop GIS
          batchOperation.setSIS(_sis)

          ' Enter into the grid
          Dim index As Integer = DataGridViewOperations.RowCount
          Dim row As New DataGridViewRow
          DataGridViewOperations.Rows.Add(row)
          DataGridViewOperations.Rows(index).Cells(0).Value = batchOperation.Operation
          DataGridViewOperations.Rows(index).Cells(1).Value = batchOperation

          ' Test for database mismatch
          If batchOperation.WmDatabase <> Globals.DatabaseName Then
            ' A database mismatch is only a warning, and the batch still loads. When several rows
            ' differ, only the last differing name is shown.
            currentDatabase = False
            batchDatabase = batchOperation.WmDatabase
          End If

        Next

        ' Seems OK
        _batchFIle = opn.FileName
        DataGridViewOperations.ClearSelection()

        ' Output warning if the database is different
        If currentDatabase = False Then
          topMostMsgBox(String.Format("Warning, batch created for different database!{0}{0}Current: {1}{0}Batch: {2}", vbNewLine, Globals.DatabaseName, batchDatabase), vbOKOnly, vbExclamation, gvMsgBoxTitle)
        End If

      Catch ex As Exception
        topMostMsgBox(ex.Message, MessageBoxButtons.OK, MessageBoxIcon.Error, gvMsgBoxTitle)
      End Try

    End If

  End Sub
  ' Save
  Private Sub SaveToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SaveToolStripMenuItem.Click

    ' Do nothing if empty
    If DataGridViewOperations.RowCount = 0 Then
      topMostMsgBox("Batch is empty", vbOKOnly, vbExclamation, gvMsgBoxTitle)
      Exit Sub
    End If

    ' If the batch name is empty, then ask for filename (i.e. like save as)
    If String.IsNullOrWhiteSpace(_batchFIle) = True Then
      saveBatchFile()
    Else
      ' Just re-save
      serialiseBatchFile(_batchFIle)
    End If

  End Sub

  ' Close
  Private Sub CloseToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles CloseToolStripMenuItem.Click
    ' Clear the grid and reset file name
    DataGridViewOperations.Rows.Clear()
    ' This clears the batch but keeps the form open. With the path cleared, the next Save behaves
    ' like Save As.
    _batchFIle = Nothing
  End Sub

#End Region

#Region "Promotion, demotion and deletion buttons"

  ' Move current row within the dataGrid up or down (c.f. promote or demote)
  Private Sub moveCurrentRowInGrid(ByVal movement As Integer)
    If DataGridViewOperations.SelectedRows.Count = 0 Then
      topMostMsgBox("No row selected", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, gvMsgBoxTitle)
    Else
      ' With FullRowSelect and MultiSelect False, the first selected cell's row is the selected
      ' row.
      Dim rowIndex As Integer = DataGridViewOperations.SelectedCells(0).RowIndex
      ' Example: in a 4-row grid, moving row 0 by -1 gives -1, and moving row 3 by +1 gives 4.
      ' Both are refused.
      If ((rowIndex + movement) < 0 Or (rowIndex + movement) >= DataGridViewOperations.RowCount) Then
        topMostMsgBox("Unable to move top row up or bottom row down", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, gvMsgBoxTitle)
      Else
        ' Create a temporary row ant copy the values from the row to be moved
        Dim tmpDgvr As DataGridViewRow = CType(DataGridViewOperations.SelectedRows(0).Clone(), DataGridViewRow)
        For i As Integer = 0 To DataGridViewOperations.Rows(rowIndex).Cells.Count - 1
          tmpDgvr.Cells(i).Value = DataGridViewOperations.Rows(rowIndex).Cells(i).Value
        Next
        ' Delete the row and insert it in the new location
        DataGridViewOperations.Rows.Remove(DataGridViewOperations.SelectedRows(0))
        DataGridViewOperations.Rows.Insert(rowIndex + movement, tmpDgvr)
        ' The moved row is reselected so repeated clicks keep moving the same step.
        DataGridViewOperations.Rows(rowIndex + movement).Selected = True
      End If
    End If
  End Sub

  Private Sub ButtonRowPromote_Click(sender As Object, e As EventArgs) Handles ButtonRowPromote.Click
    ' Promote
    moveCurrentRowInGrid(-1)
  End Sub
  Private Sub ButtonRowDemote_Click(sender As Object, e As EventArgs) Handles ButtonRowDemote.Click
    ' Demote
    moveCurrentRowInGrid(1)
  End Sub
  Private Sub ButtonRowDelete_Click(sender As Object, e As EventArgs) Handles ButtonRowDelete.Click
    If DataGridViewOperations.SelectedRows.Count = 0 Then
      topMostMsgBox("No row selected", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, gvMsgBoxTitle)
    Else
      ' Delete
      DataGridViewOperations.Rows.Remove(DataGridViewOperations.SelectedRows(0))
      ' Clearing the selection disables Run Selected until another row is picked.
      DataGridViewOperations.ClearSelection()
    End If
  End Sub

#End Region

#Region "Audit file link label"

  ' Launches the audit file
  Private Sub LinkLabelAuditFile_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LinkLabelAuditFile.LinkClicked
    System.Diagnostics.Process.Start(Globals.AuditFileName)
  End Sub

#End Region

#Region "Compare function"

  ' Return the number of operations in the batch that produce workbooks that comparators can work with
  Public Function NumComparableWorkbooks() As Integer

    ' Return value
    Dim i As Integer = 0
    ' Test for comparable workbooks
    If DataGridViewOperations.RowCount > 0 Then
      ' For every row, test if the operation produces a workbook
      For row As Integer = 0 To DataGridViewOperations.RowCount - 1
        ' A workbook type of 0 means the operation produces nothing the comparator can use.
        If CInt(CType(DataGridViewOperations.Rows(row).Cells(1).Value, BatchOperation).getWorkbookType()) <> 0 Then
          i += 1
        End If
      Next
    End If

    Return i

  End Function
  Public Function getComparableWorkbooks() As List(Of wmWorkbook)

    ' New list of comparable workbooks so the comparator can set the base and scenario case workbooks
    Dim workbooks As New List(Of wmWorkbook)
    If DataGridViewOperations.RowCount > 0 Then
      For row As Integer = 0 To DataGridViewOperations.RowCount - 1
        ' Is this operation producing something the comparator can work with?
        If CInt(CType(DataGridViewOperations.Rows(row).Cells(1).Value, BatchOperation).getWorkbookType()) <> 0 Then
          ' Only ATTENDANCE rows are converted. Other rows with a non-zero type raise the message
          ' and are left out, so this list can be shorter than NumComparableWorkbooks.
          Select Case DataGridViewOperations.Rows(row).Cells(0).Value.ToString.ToUpper
            Case "ATTENDANCE"
              Dim attendance As Attendance = CType(DataGridViewOperations.Rows(row).Cells(1).Value, Attendance)
              ' Output file is the file that will be used by the comparators, so add to the list
              Dim wmCompare As New wmWorkbook(attendance.getWorkbookType, attendance.OutputFile)
              workbooks.Add(wmCompare)

            Case Else
              topMostMsgBox("Unrecognised type in getComparableWorkbooks", MessageBoxButtons.OK, MessageBoxIcon.Error, gvMsgBoxTitle)
          End Select
        End If
      Next
    End If

    Return workbooks

  End Function

  ' Return the base case for a scenario comparison operation
  Public ReadOnly Property workbookBaseCase() As wmWorkbook
    Get
      ' This is Nothing except while a COMPARE row is being edited.
      Return _baseCase
    End Get
  End Property

  ' Return the scenarios to be compared with the base case
  Public ReadOnly Property workbookScenarios As List(Of wmWorkbook)
    Get
      Return _scenarios
    End Get
  End Property

#End Region

End Class
