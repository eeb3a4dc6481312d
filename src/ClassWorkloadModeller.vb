' Adds a ribbon group to the host application and connects each of its buttons to a modal form or
' a database action. The constructor does the setup in a fixed order: it reads settings.txt,
' applies branding, runs the licence check, builds the Set Filters, analysis, modelling, Set up
' and Data buttons, opens the audit file and sets the default coordinate system. It stops early if
' settings are missing or the licence check fails. Most click handlers follow one pattern: refuse
' a click that carries no MapModeller, show a form modally with that modeller, then dispose it.
' The database handlers point the shared OleDb connection at a chosen Access file and store its
' path in the profile.
Imports System.Windows.Forms.MessageBox
Imports Talbenor.SIS.GisLink.Library

<GisLinkProgram("Workload Modeller")>
Public Class ClassWorkloadModeller
    ''' <summary>
    ''' Kept as a field, while every other button here is a local variable. Its Description includes
    ''' DatabaseName as it was when the ribbon was built, and nothing in this class updates it
    ''' later.
    ''' </summary>
    Private buttonDbAdmin As SisRibbonButton
    ''' <summary>
    ''' Shared, so every instance sees the application passed to the constructor. LicenceCheck and
    ''' the default-CRS step both use it, so it must be assigned before wmLicenced runs.
    ''' </summary>
    Public Shared _SISApplication As SisApplication
    Private helpText As _
        New ClassUiHelpText()
    ''' <summary>
    ''' Each form field holds its dialog only while ShowDialog is running; the handler sets it back
    ''' to Nothing once the dialog closes.
    ''' </summary>
    Private formSetFilters As frmSetFilters
    Private formLoadData As frmLoadIncidentData
    Private formIncidents As frmIncidentsAndStations
    Private formAttendance As frmAttendance
    Private formUtilisation As frmUnitUtilisation
    Private formModellingSet As frmManageModellingSet
    Private formModellingStoredRoutes As frmStoredCostsCreateDb
    Private formModellingTurnout As frmModelling
    Private formModellingPredict As frmPredictStations
    Private formSelectModellingSet As FormSelectModellingSet

    ''' <summary>
    ''' Filled by LicenceCheck as major.minor.build and then passed to OpenAuditFile. It stays empty
    ''' when IAS branding skips the licence check or when reading the version fails.
    ''' </summary>
    Private _sisVersion As String = "" 'SIS version to 3 places
    Public Sub New(SISApplication As SisApplication)
        ' Settings are read first. Without settings.txt the constructor exits, leaving
        ' _SISApplication unset and adding no buttons. The message shows the full path that was
        ' searched, beside the assembly in its shortcut target folder.
        If Not readSettings() Then
            MsgBox(GetShortcutTargetFolder(System.Reflection.Assembly.GetExecutingAssembly().GetName().Name & ".dll") & "\settings.txt" & vbCrLf & "Not found",
                   MsgBoxStyle.Critical)
            Exit Sub
        End If
        ' Branding is set before any button is built, because every caption, help lookup and
        ' message title below uses gvBranding or gvMsgBoxTitle.
        SetUpBranding()
        _SISApplication = SISApplication
        ' create a new ribbon button control
        '<tootlip>Set up for GisLink ribbon controls and events<tootlip>
        Dim LLIReason = ""
        Dim licensed As Boolean
        ' wmLicenced needs _SISApplication, assigned just above, and also fills _sisVersion. Its
        ' result is acted on only after every button exists, so an unlicensed ribbon still shows
        ' every button, just disabled.
        licensed = wmLicenced(LLIReason)

        ' Each button below is added either directly to this group's Controls or as a sub-item of
        ' the Set up or Data buttons. Only the direct ones are visited by the licence loop near
        ' the end.
        Dim newWorkloadModellerGroup As SisRibbonGroup = _SISApplication.RibbonGroup
        Dim buttonAnalysys As SisRibbonButton
        Dim buttonMaintainTables As SisRibbonButton
        Dim SetInputFilters As SisRibbonButton
        Dim ButtonImport As SisRibbonButton
        Dim ButtonExport As SisRibbonButton
        Dim buttonModellingBatch As SisRibbonButton
        Dim buttonModellingTurnout As SisRibbonButton
        Dim buttonModellingPredict As SisRibbonButton
        Dim buttonModellingSelectSet As SisRibbonButton
        Dim buttonModellingSetAppliances As SisRibbonButton
        Dim buttonModellingSetCallouts As SisRibbonButton
        Dim buttonModellingSetStations As SisRibbonButton
        Dim buttonModellingSetStoredRouteCosts As SisRibbonButton
        Dim buttonModellingShifts As SisRibbonButton
        Dim buttonDebug As SisRibbonButton

        newWorkloadModellerGroup.Text = gvBranding
        newWorkloadModellerGroup.Icon = My.Resources.Turnout

        '<tootlip>Set up the group of buttons called "Configuration"</tootlip>
        SetInputFilters = New SisRibbonButton("Set Filters", AddressOf Me.buttonFormSetFiltersClick)
        SetInputFilters.LargeImage = True
        ' Set Filters passes an empty branding string to the help lookup, while the other buttons
        ' pass gvBranding.
        SetInputFilters.Description = helpText.GetHelpDescription(0, "", "")
        SetInputFilters.Help = helpText.GetHelpText(0, "")
        SetInputFilters.Icon = My.Resources.SetFilters
        newWorkloadModellerGroup.Controls.Add(SetInputFilters)

        '<tootlip>Create the Analysis sub-ribbon</tootlip>
        buttonAnalysys = New SisRibbonButton("Incidents", AddressOf Me.buttonAnalyseIncidentsClick)
        buttonAnalysys.LargeImage = False
        ' The help index passed to helpText, not the button's position on the ribbon, selects the
        ' text. For example Incidents uses 5, Predict 13 and Turnout 12, so a new button needs its
        ' own index.
        buttonAnalysys.Description = helpText.GetHelpDescription(5, gvBranding, "")
        buttonAnalysys.Help = helpText.GetHelpText(5, gvBranding)
        buttonAnalysys.Icon = My.Resources.Incidents
        newWorkloadModellerGroup.Controls.Add(buttonAnalysys)

        Dim buttonAnalyseAttendance = New SisRibbonButton("Attendance", AddressOf Me.buttonAnalyseAttendanceClick)
        buttonAnalyseAttendance.LargeImage = False
        buttonAnalyseAttendance.Description = helpText.GetHelpDescription(6, gvBranding, "")
        buttonAnalyseAttendance.Help = helpText.GetHelpText(6, gvBranding)
        buttonAnalyseAttendance.Icon = My.Resources.Attendance
        newWorkloadModellerGroup.Controls.Add(buttonAnalyseAttendance)

        Dim buttonAnalyseUtilisation = New SisRibbonButton("Utilisation", AddressOf Me.buttonAnalyseUtilisationClick)
        buttonAnalyseUtilisation.LargeImage = False
        buttonAnalyseUtilisation.Description = helpText.GetHelpDescription(7, gvBranding, "")
        buttonAnalyseUtilisation.Help = helpText.GetHelpText(7, gvBranding)
        buttonAnalyseUtilisation.Icon = My.Resources.Utilisation
        newWorkloadModellerGroup.Controls.Add(buttonAnalyseUtilisation)

        '<tootlip>Create the Modelling sub-ribbon</tootlip>
        buttonModellingPredict = New SisRibbonButton("Predict", AddressOf Me.buttonModellingPredictClick)
        buttonModellingPredict.LargeImage = False
        buttonModellingPredict.Description = helpText.GetHelpDescription(13, gvBranding, "")
        buttonModellingPredict.Help = helpText.GetHelpText(13, gvBranding)
        buttonModellingPredict.Icon = My.Resources.Predict
        newWorkloadModellerGroup.Controls.Add(buttonModellingPredict)

        buttonModellingTurnout = New SisRibbonButton("Turnout", AddressOf Me.buttonModellingTurnoutClick)
        buttonModellingTurnout.LargeImage = False
        buttonModellingTurnout.Description = helpText.GetHelpDescription(12, gvBranding, "")
        buttonModellingTurnout.Help = helpText.GetHelpText(12, gvBranding)
        buttonModellingTurnout.Icon = My.Resources.Turnout
        newWorkloadModellerGroup.Controls.Add(buttonModellingTurnout)

        ' Set up is a clickable button that opens FormSelectModellingSet, and it also carries the
        ' appliance, callout, station, route cost, shift and batch buttons as sub-items. It is
        ' added to the group only after all of its sub-items are attached.
        buttonModellingSelectSet = New SisRibbonButton("Set up", AddressOf Me.buttonModellingSelectSetClick)
        buttonModellingSelectSet.LargeImage = False
        buttonModellingSelectSet.Description = helpText.GetHelpDescription(14, gvBranding, "")
        buttonModellingSelectSet.Help = helpText.GetHelpText(14, gvBranding)
        buttonModellingSelectSet.Icon = My.Resources.AComPreferences

        buttonModellingSetAppliances = New SisRibbonButton("Appliances", AddressOf Me.buttonModellingSetAppliancesClick)
        buttonModellingSetAppliances.LargeImage = False
        buttonModellingSetAppliances.Description = helpText.GetHelpDescription(8, gvBranding, "")
        buttonModellingSetAppliances.Help = helpText.GetHelpText(8, gvBranding)
        buttonModellingSetAppliances.Icon = My.Resources.SetupAppliances
        buttonModellingSelectSet.SubItems.Add(buttonModellingSetAppliances)

        buttonModellingSetCallouts = New SisRibbonButton("Callouts", AddressOf Me.buttonModellingSetCalloutsClick)
        buttonModellingSetCallouts.LargeImage = False
        buttonModellingSetCallouts.Description = helpText.GetHelpDescription(9, gvBranding, "")
        buttonModellingSetCallouts.Help = helpText.GetHelpText(9, gvBranding)
        buttonModellingSetCallouts.Icon = My.Resources.SetupCallout
        buttonModellingSelectSet.SubItems.Add(buttonModellingSetCallouts)

        buttonModellingSetStations = New SisRibbonButton("Stations", AddressOf Me.buttonModellingSetStationsClick)
        buttonModellingSetStations.LargeImage = False
        buttonModellingSetStations.Description = helpText.GetHelpDescription(10, gvBranding, "")
        buttonModellingSetStations.Help = helpText.GetHelpText(10, gvBranding)
        buttonModellingSetStations.Icon = My.Resources.SetupStations
        buttonModellingSelectSet.SubItems.Add(buttonModellingSetStations)

        buttonModellingSetStoredRouteCosts = New SisRibbonButton("Route costs",
                                                                 AddressOf Me.buttonModellingSetStoredRouteCostsClick)
        buttonModellingSetStoredRouteCosts.LargeImage = False
        buttonModellingSetStoredRouteCosts.Description = helpText.GetHelpDescription(11, gvBranding, "")
        buttonModellingSetStoredRouteCosts.Help = helpText.GetHelpText(11, gvBranding)
        buttonModellingSetStoredRouteCosts.Icon = My.Resources.SetupRouteCosts
        buttonModellingSelectSet.SubItems.Add(buttonModellingSetStoredRouteCosts)

        buttonModellingShifts = New SisRibbonButton("Shifts", AddressOf Me.buttonModellingShiftsClick)
        buttonModellingShifts.LargeImage = False
        buttonModellingShifts.Description = helpText.GetHelpDescription(15, gvBranding, "")
        buttonModellingShifts.Help = helpText.GetHelpText(15, gvBranding)
        buttonModellingShifts.Icon = My.Resources.Temporal
        buttonModellingSelectSet.SubItems.Add(buttonModellingShifts)

        '<tootlip>Batch jobs</tootlip>
        buttonModellingBatch = New SisRibbonButton("Batch", AddressOf Me.buttonModellingBatchClick)
        buttonModellingBatch.LargeImage = False
        buttonModellingBatch.Description = helpText.GetHelpDescription(17, gvBranding, "")
        buttonModellingBatch.Help = helpText.GetHelpText(17, gvBranding)
        buttonModellingBatch.Icon = My.Resources.AComControlBarTables
        buttonModellingSelectSet.SubItems.Add(buttonModellingBatch)

        '<tootlip>Debug entry point, only shown on the development machine</tootlip>
        If Net.Dns.GetHostName = "devbox.example" Then
            ' The debugger entry is added only when the machine's host name equals the literal in
            ' the test above.
            buttonDebug = New SisRibbonButton("Debugger", AddressOf Me.buttonDebugSetUpClick)
            buttonDebug.LargeImage = False
            buttonModellingSelectSet.SubItems.Add(buttonDebug)
        End If

        newWorkloadModellerGroup.Controls.Add(buttonModellingSelectSet)

        '<tootlip>Create the Data sub-ribbon</tootlip>
        buttonDbAdmin = New SisRibbonButton("Data", AddressOf Me.buttonDatabaseOpenClick)
        ' Data and its Open sub-item share buttonDatabaseOpenClick, so clicking the large button
        ' opens a database directly.
        buttonDbAdmin.LargeImage = True
        buttonDbAdmin.Description = helpText.GetHelpDescription(4, gvBranding, DatabaseName)
        buttonDbAdmin.Help = helpText.GetHelpText(4, "")
        buttonDbAdmin.Icon = My.Resources.Database

        buttonMaintainTables = New SisRibbonButton("New", AddressOf Me.buttonDatabaseNewClick)
        buttonMaintainTables.LargeImage = False
        buttonMaintainTables.Description = helpText.GetHelpDescription(1, gvBranding, "")
        buttonMaintainTables.Help = helpText.GetHelpText(1, gvBranding)
        buttonMaintainTables.Icon = My.Resources.DatabaseNew
        buttonDbAdmin.SubItems.Add(buttonMaintainTables)

        Dim buttonOpen As SisRibbonButton = New SisRibbonButton("Open", AddressOf Me.buttonDatabaseOpenClick)
        buttonOpen.LargeImage = False
        buttonOpen.Description = helpText.GetHelpDescription(2, gvBranding, "")
        buttonOpen.Help = helpText.GetHelpText(2, gvBranding)
        buttonOpen.Icon = My.Resources.DataOpen
        buttonDbAdmin.SubItems.Add(buttonOpen)

        ButtonImport = New SisRibbonButton("Import", AddressOf Me.buttonImportDataClick)
        ButtonImport.LargeImage = False
        ButtonImport.Description = helpText.GetHelpDescription(3, gvBranding, "")
        ButtonImport.Help = helpText.GetHelpText(3, gvBranding)
        ButtonImport.Icon = My.Resources.DataImport
        buttonDbAdmin.SubItems.Add(ButtonImport)

        ButtonExport = New SisRibbonButton("Export", AddressOf Me.buttonExportDataClick)
        ButtonExport.LargeImage = False
        ButtonExport.Description = helpText.GetHelpDescription(18, gvBranding, "")
        ButtonExport.Help = helpText.GetHelpText(18, gvBranding)
        ButtonExport.Icon = My.Resources.DataExport
        buttonDbAdmin.SubItems.Add(ButtonExport)
        newWorkloadModellerGroup.Controls.Add(buttonDbAdmin)

        ' The audit file is opened after the licence check so that it receives the version string
        ' LicenceCheck captured. The licence failure line below can only be written once the file
        ' is open.
        OpenAuditFile(_sisVersion)
        ' When unlicensed, each direct control of the group is disabled and its description
        ' replaced by the reason, so hovering explains why. This loop does not visit sub-items.
        ' The CRS step after it is skipped.
        If Not licensed Then
            '<tootlip>Licensing</tootlip>
            For Each bt As SisRibbonButton In newWorkloadModellerGroup.Controls
                bt.Description = LLIReason
                bt.Enabled = False
            Next
            AuditFileWrite("Licence check failed", False)
            Exit Sub
        End If
        ' Takes a temporary MapModeller only to set the default projection from the CRS setting,
        ' then disposes it. An exception is shown in a top-most message box but does not stop
        ' construction, so the ribbon remains usable.
        Try
            Dim tMM As MapModeller = _SISApplication.TakeoverMapModeller
            tMM.SetDefaultPrj(gvCrs)
            tMM.Dispose()
            AuditFileWrite($"CRS set to {gvCrs}", True)
        Catch ex As Exception
            topMostMsgBox(ex.Message, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, gvMsgBoxTitle)
        End Try
    End Sub

    ''' <summary>
    ''' Pattern shared by the form handlers: a click that carries no MapModeller gets an explanatory
    ''' message. Otherwise the form runs modally with that modeller, which is disposed only after
    ''' the dialog has closed, because the form uses it until then.
    ''' </summary>
    Private Sub buttonFormSetFiltersClick(ByVal sender As Object, ByVal e As SisClickArgs)
        If IsNothing(e.MapModeller) Then
            MsgBox($"{gvBranding} requires a Map Modeller Licence", MsgBoxStyle.Information, gvMsgBoxTitle)
        Else
            formSetFilters = New frmSetFilters(e.MapModeller)
            formSetFilters.StartPosition = FormStartPosition.CenterScreen
            formSetFilters.ShowDialog()
            formSetFilters = Nothing
            e.MapModeller.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Creates a database by copying DatabaseTemplate.mdb from the add-in folder to the chosen
    ''' path, then opens it the same way the Open handler does.
    ''' </summary>
    Private Sub buttonDatabaseNewClick(ByVal sender As Object, ByVal e As SisClickArgs)
        Dim DbName = ""
        '<tootlip>Create new database</tootlip>
        Dim MySaveForm As New SaveFileDialog
        MySaveForm.Title = $"Create {gvBranding} Database"
        MySaveForm.OverwritePrompt = True
        MySaveForm.Filter = "Microsoft Access Database|*.mdb"
        MySaveForm.FilterIndex = 0
        MySaveForm.OverwritePrompt = True
        If MySaveForm.ShowDialog = Windows.Forms.DialogResult.OK Then
            DbName = MySaveForm.FileName
            Dim DbTemplateName As String = GetShortcutTargetFolder(System.Reflection.Assembly.GetExecutingAssembly().
                                                                       GetName().Name & ".dll") & "\" &
                                           "DatabaseTemplate.mdb"
            Try
                ' The overwrite flag agrees with OverwritePrompt: the user has already confirmed
                ' replacing an existing file at this path.
                System.IO.File.Copy(DbTemplateName, DbName, True)
                'Now open the database  connection
                DatabaseName = DbName
                MakeAccessConnectionString(DatabaseName)
                Try
                    ' The shared connection is created once and then reused. It is closed before
                    ' its ConnectionString is changed, because OleDbConnection does not allow that
                    ' while the connection is open.
                    If gvAccessCn Is Nothing Then gvAccessCn = New System.Data.OleDb.OleDbConnection
                    If gvAccessCn.State = System.Data.ConnectionState.Open Then gvAccessCn.Close()
                    gvAccessCn.ConnectionString = AccessConString
                    gvAccessCn.Open()

                    'Calculate the table backware compatibility flags
                    Dim OK As Boolean = SetBackwardCompatibilityFlags()
                    ' If the compatibility flags cannot be computed, the connection string and
                    ' name are cleared so that other code sees no database as open.
                    If OK Then
                        AuditFileWrite("Database created:" & vbTab & DatabaseName, True)
                    Else
                        AccessConString = ""
                        DatabaseName = ""
                    End If
                Catch ex As Exception
                    AccessConString = ""
                    DatabaseName = ""
                    MsgBox("Database could not be opened." & vbCrLf & ex.Message, MsgBoxStyle.Exclamation,
                           gvMsgBoxTitle)
                End Try
            Catch ex As Exception
                MsgBox("The database could not be created:" & vbCrLf & ex.Message, MsgBoxStyle.Exclamation,
                       gvMsgBoxTitle)
            End Try
            ' Runs whether or not the open succeeded, so a failed open stores an empty name. If
            ' the copy itself failed, DatabaseName still holds its earlier value, and that value
            ' is stored.
            sisLib.sisSetProfileStr(e.MapModeller, "WorkloadModeller::DatabaseName$", DatabaseName)
        End If
    End Sub

    Private Sub ToDoClick(ByVal sender As Object, ByVal e As SisClickArgs)
        MsgBox("Not implemented", MsgBoxStyle.Critical, "To-do")
        Exit Sub
    End Sub

    ''' <summary>
    ''' Lets the user pick an existing .mdb, rebuilds the connection string, reopens the shared
    ''' connection and computes the backward compatibility flags. A failure at any step clears
    ''' AccessConString and DatabaseName.
    ''' </summary>
    Private Sub buttonDatabaseOpenClick(ByVal sender As Object, ByVal e As SisClickArgs)
        If IsNothing(e.MapModeller) Then
            MsgBox($"{gvBranding} requires a Map Modeller Licence", MsgBoxStyle.Information, gvMsgBoxTitle)
            Exit Sub
        End If
        '<tootlip>Select database</tootlip>
        Dim oFile = New OpenFileDialog
        oFile.FileName = ""
        oFile.Title = $"Open {gvBranding} Database"
        oFile.CheckFileExists = True
        oFile.Filter = "Microsoft Access Database|*.mdb"
        oFile.FilterIndex = 0
        ' Cancelling the dialog leaves the current database, the connection and the stored profile
        ' value unchanged.
        If oFile.ShowDialog = Windows.Forms.DialogResult.OK Then
            DatabaseName = oFile.FileName
            MakeAccessConnectionString(DatabaseName)
            Try
                If gvAccessCn Is Nothing Then gvAccessCn = New System.Data.OleDb.OleDbConnection
                If gvAccessCn.State = System.Data.ConnectionState.Open Then gvAccessCn.Close()
                gvAccessCn.ConnectionString = AccessConString
                gvAccessCn.Open()
                'Calculate the table backward compatibility flags
                Dim OK As Boolean = SetBackwardCompatibilityFlags()
                If OK Then
                    AuditFileWrite("Database selected:" & vbTab & DatabaseName, True)
                Else
                    AccessConString = ""
                    DatabaseName = ""
                End If
            Catch ex As Exception
                AccessConString = ""
                DatabaseName = ""
                MsgBox("Database could not be opened." & vbCrLf & ex.Message, MsgBoxStyle.Exclamation,
                       gvMsgBoxTitle)
            End Try
            ' Uses the same profile key as the New handler, so the profile keeps whichever
            ' database was last created or opened, or an empty name after a failure.
            sisLib.sisSetProfileStr(e.MapModeller, "WorkloadModeller::DatabaseName$", DatabaseName)
        End If
    End Sub

    ''' <summary>
    ''' Loading incident data runs through frmLoadIncidentData. Unlike the analysis handlers, this
    ''' one does not set gvRunMode.
    ''' </summary>
    Private Sub buttonImportDataClick(ByVal sender As Object, ByVal e As SisClickArgs)
        If IsNothing(e.MapModeller) Then
            MsgBox($"{gvBranding} requires a Map Modeller Licence", MsgBoxStyle.Information, gvMsgBoxTitle)
            Exit Sub
        End If
        formLoadData = New frmLoadIncidentData(e.MapModeller)
        formLoadData.StartPosition = FormStartPosition.CenterScreen
        formLoadData.ShowDialog()
        formLoadData = Nothing
        e.MapModeller.Dispose()
    End Sub

    Private Sub buttonExportDataClick(ByVal sender As Object, ByVal e As SisClickArgs)
        If IsNothing(e.MapModeller) Then
            MsgBox($"{gvBranding} requires a Map Modeller Licence", MsgBoxStyle.Information, gvMsgBoxTitle)
            Exit Sub
        End If
        ' gvRunMode is set to User before the form opens, marking an interactive run. The
        ' Incidents, Attendance, Utilisation, Turnout and Predict handlers do the same.
        gvRunMode = RunMode.User
        Dim formData = New FormExport(e.MapModeller)
        formData.StartPosition = FormStartPosition.CenterScreen
        formData.ShowDialog()
        e.MapModeller.Dispose()
    End Sub

    ''' <summary>
    ''' Opens the incident and station analysis form modally with the click's MapModeller.
    ''' </summary>
    Private Sub buttonAnalyseIncidentsClick(ByVal sender As Object, ByVal e As SisClickArgs)
        If IsNothing(e.MapModeller) Then
            MsgBox($"{gvBranding} requires a Map Modeller Licence", MsgBoxStyle.Information, gvMsgBoxTitle)
            Exit Sub
        End If
        gvRunMode = RunMode.User
        formIncidents = New frmIncidentsAndStations(e.MapModeller)
        formIncidents.StartPosition = FormStartPosition.CenterScreen
        formIncidents.ShowDialog()
        formIncidents = Nothing
        e.MapModeller.Dispose()
    End Sub

    ''' <summary>
    ''' Attendance analysis follows the same check, run-mode, modal form and dispose sequence as
    ''' Incidents.
    ''' </summary>
    Private Sub buttonAnalyseAttendanceClick(ByVal sender As Object, ByVal e As SisClickArgs)
        If IsNothing(e.MapModeller) Then
            MsgBox($"{gvBranding} requires a Map Modeller Licence", MsgBoxStyle.Information, gvMsgBoxTitle)
            Exit Sub
        End If
        gvRunMode = RunMode.User
        formAttendance = New frmAttendance(e.MapModeller)
        formAttendance.StartPosition = FormStartPosition.CenterScreen
        formAttendance.ShowDialog()
        formAttendance = Nothing
        e.MapModeller.Dispose()
    End Sub

    ''' <summary>
    ''' Utilisation analysis follows the same sequence, with frmUnitUtilisation.
    ''' </summary>
    Private Sub buttonAnalyseUtilisationClick(ByVal sender As Object, ByVal e As SisClickArgs)
        If IsNothing(e.MapModeller) Then
            MsgBox($"{gvBranding} requires a Map Modeller Licence", MsgBoxStyle.Information, gvMsgBoxTitle)
            Exit Sub
        End If
        gvRunMode = RunMode.User
        formUtilisation = New frmUnitUtilisation(e.MapModeller)
        formUtilisation.StartPosition = FormStartPosition.CenterScreen
        formUtilisation.ShowDialog()
        formUtilisation = Nothing
        e.MapModeller.Dispose()
    End Sub

    ''' <summary>
    ''' The station, appliance, callout and shift buttons all share frmManageModellingSet and differ
    ''' only in the ModellingSet value passed through buttonModellingSet.
    ''' </summary>
    Private Sub buttonModellingSetStationsClick(ByVal sender As Object, ByVal e As SisClickArgs)
        buttonModellingSet(e.MapModeller, ModellingSet.Stations)
    End Sub

    Private Sub buttonModellingSetAppliancesClick(ByVal sender As Object, ByVal e As SisClickArgs)
        buttonModellingSet(e.MapModeller, ModellingSet.Appliances)
    End Sub

    Private Sub buttonModellingSetCalloutsClick(ByVal sender As Object, ByVal e As SisClickArgs)
        buttonModellingSet(e.MapModeller, ModellingSet.Callouts)
    End Sub

    ''' <summary>
    ''' The Map Modeller check is made here rather than in the four callers, which pass
    ''' e.MapModeller through unchecked. modellingSet is declared as Integer, so each caller's
    ''' ModellingSet member arrives as its numeric value.
    ''' </summary>
    Private Sub buttonModellingSet(ByVal sis As MapModeller, ByVal modellingSet As Integer)
        If IsNothing(sis) Then
            MsgBox($"{gvBranding} requires a Map Modeller Licence", MsgBoxStyle.Information, gvMsgBoxTitle)
            Exit Sub
        End If
        formModellingSet = New frmManageModellingSet(sis, modellingSet)
        formModellingSet.StartPosition = FormStartPosition.CenterScreen
        formModellingSet.ShowDialog()
        formModellingSet = Nothing
        sis.Dispose()
    End Sub

    ''' <summary>
    ''' Route costs use a separate form, frmStoredCostsCreateDb, instead of the shared modelling-set
    ''' manager.
    ''' </summary>
    Private Sub buttonModellingSetStoredRouteCostsClick(ByVal sender As Object, ByVal e As SisClickArgs)
        If IsNothing(e.MapModeller) Then
            MsgBox($"{gvBranding} requires a Map Modeller Licence", MsgBoxStyle.Information, gvMsgBoxTitle)
            Exit Sub
        End If
        formModellingStoredRoutes = New frmStoredCostsCreateDb(e.MapModeller)
        formModellingStoredRoutes.StartPosition = FormStartPosition.CenterScreen
        formModellingStoredRoutes.ShowDialog()
        formModellingStoredRoutes = Nothing
        e.MapModeller.Dispose()
    End Sub

    Private Sub buttonModellingShiftsClick(ByVal sender As Object, ByVal e As SisClickArgs)
        buttonModellingSet(e.MapModeller, ModellingSet.Shifts)
    End Sub

    ''' <summary>
    ''' Turnout modelling sets the User run mode before opening frmModelling.
    ''' </summary>
    Private Sub buttonModellingTurnoutClick(ByVal sender As Object, ByVal e As SisClickArgs)
        If IsNothing(e.MapModeller) Then
            MsgBox($"{gvBranding} requires a Map Modeller Licence", MsgBoxStyle.Information, gvMsgBoxTitle)
            Exit Sub
        End If
        gvRunMode = RunMode.User
        formModellingTurnout = New frmModelling(e.MapModeller)
        formModellingTurnout.StartPosition = FormStartPosition.CenterScreen
        formModellingTurnout.ShowDialog()
        formModellingTurnout = Nothing
        e.MapModeller.Dispose()
    End Sub

    ''' <summary>
    ''' Station prediction sets the User run mode before opening frmPredictStations.
    ''' </summary>
    Private Sub buttonModellingPredictClick(ByVal sender As Object, ByVal e As SisClickArgs)
        If IsNothing(e.MapModeller) Then
            MsgBox($"{gvBranding} requires a Map Modeller Licence", MsgBoxStyle.Information, gvMsgBoxTitle)
            Exit Sub
        End If
        gvRunMode = RunMode.User
        formModellingPredict = New frmPredictStations(e.MapModeller)
        formModellingPredict.StartPosition = FormStartPosition.CenterScreen
        formModellingPredict.ShowDialog()
        formModellingPredict = Nothing
        e.MapModeller.Dispose()
    End Sub

    ''' <summary>
    ''' Handles a click on the Set up button itself, as opposed to its sub-items.
    ''' </summary>
    Private Sub buttonModellingSelectSetClick(ByVal sender As Object, ByVal e As SisClickArgs)
        If IsNothing(e.MapModeller) Then
            MsgBox($"{gvBranding} requires a Map Modeller Licence", MsgBoxStyle.Information, gvMsgBoxTitle)
            Exit Sub
        End If
        formSelectModellingSet = New FormSelectModellingSet(e.MapModeller)
        formSelectModellingSet.StartPosition = FormStartPosition.CenterScreen
        formSelectModellingSet.ShowDialog()
        formSelectModellingSet = Nothing
        e.MapModeller.Dispose()
    End Sub

    ''' <summary>
    ''' Reads the Branding key through GetParameterFromSettingsFile and falls back to workload when
    ''' the key is missing or empty. It then sets the branding text, application folder, not-open
    ''' message and message box title.
    ''' </summary>
    Private Sub SetUpBranding()
        '<summary>
        'Change the texts in this subroutine to alter the branding for the application<br/>
        '- This makes it easier to deal with different brandings in future versions<br/>
        '</summary>

        Dim BrandKey As String = "workload"
        Dim ButtonText As String = ""
        If GetParameterFromSettingsFile("Branding", ButtonText) AndAlso ButtonText <> "" Then BrandKey = ButtonText

        ' Matching ignores case because of UCase. An unrecognised key only shows an error, and
        ' gvBranding and gvAppFolder keep whatever values they already held.
        Select Case UCase(BrandKey)
            Case "WORKLOAD"
                Globals.gvBranding = "Workload Modeller"
                Globals.gvAppFolder = "TalbenorWorkloadModeller"
            Case "IAS"
                Globals.gvBranding = "Incident Analysis"
                Globals.gvAppFolder = "TalbenorIncidentAnalysis"
            Case Else
                MsgBox($"Branding Key '{BrandKey}' not recognised", MsgBoxStyle.Critical, "Branding Error")
        End Select
        Dim makeMsg = New System.Text.StringBuilder()
        ' Picks the article from the first letter. Incident Analysis gives "An Incident Analysis
        ' database has not been opened", and Workload Modeller gives "A Workload Modeller database
        ' has not been opened".
        If System.Text.RegularExpressions.Regex.IsMatch(gvBranding, "^[AEIOU].*",
                                                        System.Text.RegularExpressions.RegexOptions.IgnoreCase) _
        Then
            makeMsg.Append("An ") 'Start with vowel
        Else
            makeMsg.Append("A ")
        End If
        makeMsg.Append(gvBranding)
        makeMsg.Append(" database has not been opened")
        gvMsgDatabaseNotOpen = makeMsg.ToString
        gvMsgBoxTitle = "Talbenor " & gvBranding
    End Sub

    ''' <summary>
    ''' Parses settings.txt line by line into global settings. It returns False only when the file
    ''' is absent; unknown keys and bad values do not make it fail.
    ''' </summary>
    Private Function readSettings() As Boolean
        '<summary>
        ' Read the Settings.txt file
        ' Returns: false if the file did not exist
        '</summary>
        Dim settingsFilename As String = GetShortcutTargetFolder(
            System.Reflection.Assembly.GetExecutingAssembly().GetName().Name & ".dll") & "\settings.txt"
        If Not System.IO.File.Exists(settingsFilename) Then Return False
        Dim errorMessage As New List(Of String)
        Dim sr As System.IO.StreamReader = System.IO.File.OpenText(settingsFilename)
        Dim s As String = ""
        ' Captures the word before the first equals sign, allowing leading spaces. A line with no
        ' equals sign gives an empty name.
        Dim rxSettingName As New System.Text.RegularExpressions.Regex("^\s*(?<Setting>\w+)\s*=")
        ' The value is either one run of non-space characters or a quoted string reaching the end
        ' of the line. A quoted My Symbol matches as a whole through the second branch, while an
        ' unquoted value containing spaces matches nothing and gives an empty value.
        Dim rxSettingValue As New System.Text.RegularExpressions.Regex("=\s*(?<Value>([\w\S]+|"".+""))\s*$")
        Do
            s = sr.ReadLine()
            ' At end of file ReadLine returns Nothing, which VB's = treats as equal to an empty
            ' string. The final pass therefore takes this empty branch, and the Loop Until test
            ' ends the loop.
            If s = "" Then
            ElseIf s.StartsWith("'") Then
                'Do nothing - it's a comment line
            Else
                ' Names are upper-cased, so keys ignore case. Comment lines are recognised only
                ' when the apostrophe is the very first character.
                Dim settingName As String = UCase(Trim(rxSettingName.Match(s).Groups("Setting").ToString()))
                Dim settingValue As String = Trim(rxSettingValue.Match(s).Groups("Value").ToString())
                ' Removes the first and last characters of a quoted value, so the quoted My Symbol
                ' becomes My Symbol.
                If settingValue.StartsWith("""") Then settingValue = settingValue.Substring(1, settingValue.Length - 2)
                ' sv is an upper-case copy used only for flag and keyword comparisons; text
                ' settings such as ViewSymbol, AccessProvider and Crs keep the original case.
                Dim sv As String = UCase(settingValue)
                Select Case settingName
                    Case "TIMER"
                        ' Flags are only ever switched on here, so a missing value or OFF leaves
                        ' whatever default was already set.
                        If sv = "ON" Or sv = "TRUE" Then
                            gvTimerOn = True
                        End If
                    Case "VIEWSYMBOL"
                        gvViewSymbol = settingValue
                    Case "VIEWGPOINTSCALEOVERRIDE"
                        ' A value that CDbl cannot convert is ignored, and the existing scale is
                        ' kept.
                        Try
                            gvViewGPointScale = CDbl(settingValue)
                        Catch ex As Exception
                            'Do nothing
                        End Try
                    Case "DATADATEFORMAT"
                        ReadDateParameters(settingValue)
                    Case "DATAINCIDENTNUMBERSCHEME"
                        Select Case sv
                            Case "NONE"
                                gvIncidentNumberScheme = "NONE"
                            Case "YY"
                                gvIncidentNumberScheme = "YY"
                            Case "YYYY"
                                gvIncidentNumberScheme = "YYYY"
                            Case "RETAIN"
                                gvIncidentNumberScheme = "RETAIN"
                            Case Else
                                MsgBox("Value for DataIncidentNumberScheme not recognised", MsgBoxStyle.Exclamation,
                                       gvMsgBoxTitle)
                        End Select
                    Case "ACCESSPROVIDER"
                        gvAccessProvider = settingValue
                    Case "EXCELSTATIONNAMES"
                        If sv = "YES" Or sv = "TRUE" Then
                            ExcelFormatting.OutputStationNames = True
                        End If
                    Case "EXCELSTATIONIDSROTATE"
                        If sv = "YES" Or sv = "TRUE" Then
                            ExcelFormatting.RotateStationIds = True
                        End If
                    Case "EXCELCHARTCOLOUR1"
                        ' Non-numeric colour, width and height values are skipped without any
                        ' message.
                        If IsNumeric(settingValue) Then ExcelFormatting.ChartColourIndex1 = CInt(settingValue)
                    Case "EXCELCHARTCOLOUR2"
                        If IsNumeric(settingValue) Then ExcelFormatting.ChartColourIndex2 = CInt(settingValue)
                    Case "EXCELCHARTCOLOUR3"
                        If IsNumeric(settingValue) Then ExcelFormatting.ChartColourIndex3 = CInt(settingValue)
                    Case "EXCELCHARTCOLOURHIGHER"
                        If IsNumeric(settingValue) Then ExcelFormatting.ChartColourIndexHigher = CInt(settingValue)
                    Case "EXCELCHARTCOLOURHEADING"
                        If IsNumeric(settingValue) Then ExcelFormatting.ChartColourIndexHeading = CInt(settingValue)
                    Case "EXCELCHARTWIDTH"
                        If IsNumeric(settingValue) Then ExcelFormatting.ChartWidth = CDbl(settingValue)
                    Case "EXCELCHARTHEIGHT"
                        If IsNumeric(settingValue) Then ExcelFormatting.ChartHeight = CDbl(settingValue)
                    Case "CRS"
                        gvCrs = settingValue
                    Case Else
                        ' Unrecognised keys, including the empty name from a line without an
                        ' equals sign, are collected for a message that is assembled after the
                        ' loop.
                        errorMessage.Add(settingName)
                End Select
            End If ' "If s="" Else"
        Loop Until s Is Nothing
        sr.Close()
        ' Records the path only after the whole file has been read and closed.
        gvSettingsFile = settingsFilename
        If errorMessage.Count > 0 Then
            Dim msg = New Text.StringBuilder()
            If errorMessage.Count = 1 Then
                msg.Append("The following keyword in settings.txt has not been recognised:")
            Else
                msg.Append("The following keywords in settings.txt have not been recognised:")
            End If
            For Each m In errorMessage
                msg.Append(vbCrLf)
                msg.Append(m)
            Next
        End If
        Return True
    End Function

    ''' <summary>
    ''' IAS branding returns True without calling LicenceCheck, so for that brand _sisVersion is
    ''' never filled and licenceError keeps the value it came in with.
    ''' </summary>
    Private Function wmLicenced(ByRef licenceError As String) As Boolean
        Dim Br As String = ""
        If GetParameterFromSettingsFile("Branding", Br) Then
            If Br.ToUpper = "IAS" Then Return True 'No licence required
        End If
        Return LicenceCheck(licenceError)
    End Function

    ''' <summary>
    ''' Reads the host version from a temporary MapManager, then asks the licence checker about the
    ''' feature for that major.minor version. Each result is mapped to a reason string for the
    ''' disabled buttons.
    ''' </summary>
    Private Function LicenceCheck(ByRef licenceError As String) As Boolean
        '<summary>
        ' Licence checker for Map Modeller Licence
        '</summary>
        licenceError = ""
        Dim sisVersionShort As String = ""
        Dim Mgr As MapManager = Nothing
        Try
            Mgr = _SISApplication.TakeoverManager()
            ' For example, values 3, 2 and 17 give sisVersionShort "3.2" for the licence request
            ' and _sisVersion "3.2.17" for the audit file.
            Dim versionMajor As Integer = Mgr.GetInt(2, 0, "_VersionMajor&")
            Dim versionMinor As Integer = Mgr.GetInt(2, 0, "_VersionMinor&")
            Dim buildNumber As Integer = Mgr.GetInt(2, 0, "_BuildNumber&")
            sisVersionShort = $"{versionMajor}.{versionMinor}"
            _sisVersion = $"{versionMajor}.{versionMinor}.{buildNumber}"
        Catch ex As Exception
            ' Returning here leaves licenceError empty, so the disabled buttons get a blank
            ' description. The Finally block still disposes the manager.
            Return False
        Finally
            If Not IsNothing(Mgr) Then Mgr.Dispose()
        End Try
        ' The licence is requested only for the feature name and major.minor, so a change in build
        ' number does not affect the result.
        Dim L = New Talbenor.Licencing.FeatureLicence("SIS|WorkModel", sisVersionShort)
        Try
            Dim licenceResult As Talbenor.Licencing.LicCheckResultEnum
            licenceResult = Talbenor.Licencing.TalbenorLicChecker.IsLicensed(L, True)
            Select Case licenceResult
                Case Talbenor.Licencing.LicCheckResultEnum.IsLicensed
                    Return True
                Case Talbenor.Licencing.LicCheckResultEnum.NotLicensedNotInstalled
                    licenceError = "Licence not found"
                    Return False
                Case Talbenor.Licencing.LicCheckResultEnum.NotLicensedLicenceHasExpired
                    licenceError = "Licence has expired"
                    Return False
                Case Talbenor.Licencing.LicCheckResultEnum.NotLicensedSignatureInvalid
                    licenceError = "Trial licence has expired"
                    Return False
                Case Talbenor.Licencing.LicCheckResultEnum.NotLicensedOther
                    licenceError = "Licence check returns: " & L.ErrorString
                    Return False
                Case Else
                    ' Any result without its own case is reported with its numeric enum value.
                    licenceError = "Response not recognised: " & CInt(licenceResult)
                    Return False
            End Select
        Catch ex As Exception
            licenceError = "Licence check exception: " & ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Batch processing runs through FormBatch and does not set gvRunMode here.
    ''' </summary>
    Private Sub buttonModellingBatchClick(ByVal sender As Object, ByVal e As SisClickArgs)
        If IsNothing(e.MapModeller) Then
            MsgBox($"{gvBranding} requires a Map Modeller Licence", MsgBoxStyle.Information, gvMsgBoxTitle)
            Exit Sub
        End If
        Dim FormBatchProcessing = New FormBatch(e.MapModeller)
        FormBatchProcessing.StartPosition = FormStartPosition.CenterScreen
        FormBatchProcessing.ShowDialog()
        e.MapModeller.Dispose()
    End Sub

    ''' <summary>
    ''' Asks to attach a debugger to the running host process, then disposes the click's
    ''' MapModeller.
    ''' </summary>
    Private Sub buttonDebugSetUpClick(ByVal sender As Object, ByVal e As SisClickArgs)
        Diagnostics.Debugger.Launch()
        e.MapModeller.Dispose()
    End Sub
End Class
