' Drives a form that creates or opens a SQLite route-costs database and fills it with precomputed
' route costs from each station to the incidents for each stored routing expression. The form
' keeps one open SQLiteConnection in _sqliteConnection, and almost every helper checks
' SqliteDatabaseName before issuing SQL on it, so a database must be created or opened before the
' working tabs are enabled. Choices made on the tabs are written at once to tblParameters, and
' ButtonCalculate_Click reads them back. That method prepares the network overlays through the
' sisLib map calls, runs one multi-route per station and expression, and stores the parsed results
' together with a progress row, so an interrupted run can resume. The host version read at load
' decides whether travel distances can be stored alongside costs.
Imports Talbenor.SIS.GisLink
Imports Talbenor.SIS.GisLink.Library
Imports System.Data.OleDb
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Globalization


''' <summary>
''' Holds the state for one route-costs database session. The map host passed to the constructor is
''' kept in sis and exposed through mm to the dialogs this form opens with Me.
''' </summary>
Public Class frmStoredCostsCreateDb

    'Call from the menu command
    Public Sub New(ByVal sisDesktop As MapModeller)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        sis = sisDesktop

    End Sub

#Region "Variables"

    ''' <summary>
    ''' Full path of the open route-costs database. Empty means none is open, and the query helpers
    ''' then return defaults (an empty string, -1, 0 or no rows) instead of touching
    ''' _sqliteConnection.
    ''' </summary>
    Private SqliteDatabaseName As String = ""
    ''' <summary>
    ''' Reset to False when the tables are created and after every successful SqliteExecute call.
    ''' </summary>
    Private SqliteDatabaseContainsRouteCosts As Boolean = False

    Private ComboBoxAddFormulaText As String = ""
    ''' <summary>
    ''' Sentinel text stored in tblParameters and shown as the first no-go choice.
    ''' ButtonCalculate_Click turns it back into an empty locus name, meaning routing without a
    ''' no-go area.
    ''' </summary>
    Private NoGoNullName As String = "None selected. Routing is unrestricted."
    ''' <summary>
    ''' Sentinel stored as the SpeedReductionOverlay parameter when no overlay is chosen.
    ''' ButtonCalculate_Click maps it back to an empty name, and no speed reduction is then applied.
    ''' </summary>
    Private SpeedReductionNullOverlay As String = "None selected. No speed reduction zones."
    Private SpeedReductionPercent As Double = 0
    Private _formulaName As String
    Private _formula As String
    Private sis As MapModeller
    ''' <summary>
    ''' Link attribute that routing expressions are rewritten to use instead of _length#, so
    ''' speed-reduction areas can lengthen affected links without altering their geometry length.
    ''' Before each calculation every link gets this attribute set back to _length#.
    ''' </summary>
    Private alternativeRoadLengthAttribute As String = "routingLength#"
#Disable Warning IDE0032 ' Use auto property
    ''' <summary>
    ''' Overlay picked in the retry-unroutable dialog. It is reset to -1 before that dialog opens,
    ''' so -1 means nothing has been chosen.
    ''' </summary>
    Private _unroutableOverlayNo As Integer = -1
#Enable Warning IDE0032 ' Use auto property
    ''' <summary>
    ''' Snap distance for a retry run. It is seeded with the stored snap radius before the retry
    ''' dialog opens, and in retry mode it replaces snapRadius.
    ''' </summary>
    Private _unroutableSnapDistance As Double = 0.0

    ''' <summary>
    ''' The single connection shared by every database helper. closeDb disposes it and sets it to
    ''' Nothing, and a new one replaces it on every create or open.
    ''' </summary>
    Private _sqliteConnection As Data.SQLite.SQLiteConnection = Nothing

    ''' <summary>
    ''' Schema version of the open database: 1 stores route costs only, and 2 adds a Distance column
    ''' to tblRouteCosts. It is only changed through setDatabaseVersion.
    ''' </summary>
    Private _databaseVersion As Integer = 1
    ''' <summary>
    ''' Host version parts, read once on load. They are compared to decide whether distances can be
    ''' requested and whether full snapping is allowed.
    ''' </summary>
    Private _majorVersion As Integer = 0
    Private _minorVersion As Integer = 0
    Private _buildNumber As Integer = 0

#End Region

#Region "Properties"

#Disable Warning IDE1006 ' Naming Styles
    ''' <summary>
    ''' ButtonAddFormula_Click inserts _formulaName and _formula after the formula dialog returns
    ''' OK, so both must be set before that dialog closes.
    ''' </summary>
    Public Property FormulaName() As String
#Enable Warning IDE1006 ' Naming Styles
        Get
            Return _formulaName
        End Get
        Set(ByVal Value As String)
            _formulaName = Value
        End Set
    End Property

#Disable Warning IDE1006 ' Naming Styles
    ''' <summary>
    ''' Expression text paired with FormulaName. Single quotes are doubled only inside the SQL
    ''' literal, so the stored text keeps its original quotes.
    ''' </summary>
    Public Property Formula() As String
#Enable Warning IDE1006 ' Naming Styles
        Get
            Return _formula
        End Get
        Set(ByVal Value As String)
            _formula = Value
        End Set
    End Property

#Disable Warning IDE1006 ' Naming Styles
    ''' <summary>
    ''' Index of the overlay of points to retry in RadioButtonUnroutable mode. ButtonCalculate_Click
    ''' copies that overlay to an internal one and uses it as the incident set.
    ''' </summary>
    Public Property unroutableOverlay() As Integer
#Enable Warning IDE1006 ' Naming Styles
        Get
            Return _unroutableOverlayNo
        End Get
        Set(ByVal value As Integer)
            _unroutableOverlayNo = value
        End Set
    End Property

#Disable Warning IDE1006 ' Naming Styles
    ''' <summary>
    ''' Snap radius for the retry run; when RadioButtonUnroutable is checked, it overrides the
    ''' stored SnapRadius.
    ''' </summary>
    Public Property unroutableSnapDistance() As Double
#Enable Warning IDE1006 ' Naming Styles
        Get
            Return _unroutableSnapDistance
        End Get
        Set(ByVal value As Double)
            _unroutableSnapDistance = value
        End Set
    End Property

#Disable Warning IDE1006 ' Naming Styles
    ''' <summary>
    ''' Gives dialogs opened with Me access to the same map host this form drives.
    ''' </summary>
    Public ReadOnly Property mm() As MapModeller
#Enable Warning IDE1006 ' Naming Styles
        Get
            Return sis
        End Get
    End Property

#End Region

#Region "Form Control"

    ''' <summary>
    ''' Sets _bRedraw&amp; back to -1, the value the calculation routines restore when they finish,
    ''' and releases the route-costs connection so the file is not left open by the form.
    ''' </summary>
    Private Sub frmStoredCostsCreateDb_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        sisLib.sisSetInt(sis, 4, 0, "_bRedraw&", -1)
        closeDb()
    End Sub

    ''' <summary>
    ''' Closes the form at once when no main database is open. Otherwise it starts with the working
    ''' tabs disabled until a route-costs database is created or opened.
    ''' </summary>
    Private Sub frmStoredCostsCreateDb_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        If Not DatabaseOpen(sis) Then
            MsgBox(gvMsgDatabaseNotOpen,
                   MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly,
                   gvMsgBoxTitle)

            Close()

        Else

            EnableTab(False)

            LabelCwmDatabase.Text = gvBranding + " database:" + DatabaseName
            LabelRouteCostDatabase.Text = "Route Costs database: none"

            ' These version parts are kept in fields because ButtonCalculate_Click repeats the
            ' same build comparisons later.
            _majorVersion = sisLib.sisGetInt(sis, 2, 0, "_VersionMajor&")
            _minorVersion = sisLib.sisGetInt(sis, 2, 0, "_VersionMinor&")
            _buildNumber = sisLib.sisGetInt(sis, 2, 0, "_BuildNumber&")

            ' True for any host at or after 8.0 build 1881: 8.0.1881, 8.1.0 and 9.0.0 pass, while
            ' 8.0.1880 and 7.9.9999 do not. Only then can a new database be created with the
            ' Distance column.
            If (_majorVersion > 8) Or (_majorVersion = 8 And _minorVersion > 0) Or (_majorVersion = 8 And _minorVersion = 0 And _buildNumber >= 1881) Then
                CheckBoxDistances.Enabled = True
            Else
                CheckBoxDistances.Enabled = False
            End If
        End If

    End Sub

    ''' <summary>
    ''' Only the four working tabs are toggled; the create and open buttons stay usable, so a
    ''' database can always be chosen.
    ''' </summary>
    Private Sub EnableTab(ByVal enable As Boolean)

        TabPageRoutingFormula.Enabled = enable
        TabPageNoGo.Enabled = enable
        TabPageVehicleMapping.Enabled = enable
        TabPageCalculate.Enabled = enable

    End Sub

    ''' <summary>
    ''' Builds the five-table schema in a new, empty file and seeds tblParameters with defaults. If
    ''' any statement fails, it shows the SQLite message and returns False, and tables already made
    ''' in that file are left as they are.
    ''' </summary>
    Private Function CreateDatabase(ByVal ConString As String) As Boolean

        'Tables:
        'tblRouteCosts
        '  FromId
        '  ToId
        '  FormulaId
        '  RouteCost
        'tblRouteFormula
        '  FormulaName
        '  Formula
        'tblVehicleClassMapping
        '  VehicleClassId
        '  FormulaId
        'tblParameters
        '  ParameterName
        '  ParameterValue
        'tblCalcProgress
        '  FromId
        '  FormulaId
        '  NumPoints
        '  NumRoutes
        '  MultiRouteSeconds
        '  SaveSeconds


        Dim SqliteCommand As Data.SQLite.SQLiteCommand

        ' Releases any previous connection before a new one replaces it.
        closeDb()

        ' The version must be fixed before any table is created, because only version 2 gives
        ' tblRouteCosts a Distance column, and the same value is stored as the DatabaseVersion
        ' parameter.
        If CheckBoxDistances.Checked Then
            setDatabaseVersion(2)
        Else
            setDatabaseVersion(1)
        End If

        _sqliteConnection = New Data.SQLite.SQLiteConnection
        _sqliteConnection.ConnectionString = ConString

        Try

            _sqliteConnection.Open()

            SqliteCommand = _sqliteConnection.CreateCommand()

            If _databaseVersion = 1 Then
                ' Costs are keyed by station, target and formula rowid, so a rerun can overwrite a
                ' pair with INSERT OR REPLACE.
                SqliteCommand.CommandText = "CREATE TABLE tblRouteCosts (FromId TEXT, ToId TEXT, FormulaId INTEGER, RouteCost DOUBLE, PRIMARY KEY (FromId, ToId, FormulaId));"
            Else
                SqliteCommand.CommandText = "CREATE TABLE tblRouteCosts (FromId TEXT, ToId TEXT, FormulaId INTEGER, RouteCost DOUBLE, Distance DOUBLE, PRIMARY KEY (FromId, ToId, FormulaId));"
            End If

            SqliteCommand.ExecuteNonQuery()

            SqliteDatabaseContainsRouteCosts = False

            ' FormulaName is the key, so adding an expression under an existing name fails in
            ' sqliteInsertFormula. The implicit rowid serves as the FormulaId in the other tables.
            SqliteCommand.CommandText = "CREATE TABLE tblRouteFormula (FormulaName TEXT, Formula TEXT, PRIMARY KEY (FormulaName));"
            SqliteCommand.ExecuteNonQuery()

            SqliteCommand.CommandText = "CREATE TABLE tblVehicleClassMapping (VehicleClassId INTEGER, FormulaId INTEGER, PRIMARY KEY (VehicleClassId, FormulaId));"
            SqliteCommand.ExecuteNonQuery()

            SqliteCommand.CommandText = "CREATE TABLE tblParameters (ParameterName TEXT, ParameterValue TEXT, PRIMARY KEY (ParameterName));"
            SqliteCommand.ExecuteNonQuery()

            ' One row per finished station and expression pair. AlreadyCalculated checks this
            ' table to resume a run, and its timings feed the completion estimate.
            SqliteCommand.CommandText = "CREATE TABLE tblCalcProgress (FromId TEXT, FormulaId INTEGER, NumPoints INTEGER, NumRoutes INTEGER, MultiRouteSeconds DOUBLE, SaveSeconds DOUBLE, PRIMARY KEY (FromId, FormulaId));"
            SqliteCommand.ExecuteNonQuery()

            ' Defaults are a 1000 snap radius, no no-go area, no filters and no speed-reduction
            ' overlay. SpeedReductionPercent and CalculationMode are not seeded, so reading them
            ' returns an empty string until they are set.
            SqliteCommand.CommandText = "INSERT INTO tblParameters VALUES ( 'SnapRadius', '1000')"
            SqliteCommand.ExecuteNonQuery()

            SqliteCommand.CommandText = "INSERT INTO tblParameters VALUES ( 'NoGoLocus', '" + NoGoNullName + "')"
            SqliteCommand.ExecuteNonQuery()

            SqliteCommand.CommandText = "INSERT INTO tblParameters VALUES ( 'UseFilters', 'No')"
            SqliteCommand.ExecuteNonQuery()

            SqliteCommand.CommandText = "INSERT INTO tblParameters VALUES ( 'SpeedReductionOverlay', '" + SpeedReductionNullOverlay + "')"
            SqliteCommand.ExecuteNonQuery()

            SqliteCommand.CommandText = $"INSERT INTO tblParameters VALUES ( 'DatabaseVersion', '{_databaseVersion}')"
            SqliteCommand.ExecuteNonQuery()


            SqliteCommand.Dispose()

        Catch ex As Exception

            MsgBox("SQLite error encountered: " + ex.Message,
                    MsgBoxStyle.Critical,
                    gvMsgBoxTitle)

            ' The caller keeps SqliteDatabaseName empty after a failed create, so the tabs stay
            ' disabled.
            Return False

        End Try

        Return True

    End Function

    ''' <summary>
    ''' Returns True when the map holds any link or node. It also warns, without failing, when some
    ''' links have _bAuto&amp; = 0, and it empties both scratch lists before returning.
    ''' </summary>
    Private Function CheckForTopology() As Boolean

        sisLib.sisCreateClassTreeFilter(sis, "CwmTopologyFilter", "-Item +Link +Node")
        Dim listCount As Integer = sisLib.sisScan(sis, "topoItems", "H", "CwmTopologyFilter", "")

        If listCount > 0 Then

            sisLib.sisCreatePropertyFilter(sis, "NonAutoLinks", "_class$='Link' And _bAuto&=0")

            Dim nonAutoCount As Integer = sisLib.sisScanList(sis, "temp", "topoItems", "NonAutoLinks", "")
            sisLib.sisEmptyList(sis, "temp")

            If nonAutoCount > 0 Then
                MsgBox("Warning! The topological data contains links with Automatic=False",
                       MsgBoxStyle.Information + MsgBoxStyle.OkOnly,
                       gvMsgBoxTitle)

            End If
        End If

        sisLib.sisEmptyList(sis, "topoItems")
        Return listCount > 0

    End Function

    ''' <summary>
    ''' Reads ids and coordinates from the main database over OleDb, opening the shared gvAccessCn
    ''' if it is closed. It writes one row per point inside a single SQLite transaction.
    ''' </summary>
    Private Sub CreateSnappedPointTable(ByVal ConString As String, ByVal SnapBases As Boolean, ByVal SnapRadius As Double)

        'makes a new table tblFrom (if SnapBases = True) or tblTo (if SnapBases = false) 
        'containing the cwmBdsItem or cwmIncident and its snapped location and the distance
        're-snaps even when table already exists.

        If gvAccessCn Is Nothing Then
            gvAccessCn = New OleDbConnection
        End If

        If gvAccessCn.State = ConnectionState.Closed Then
            gvAccessCn.ConnectionString = AccessConString
            gvAccessCn.Open()
        End If

        ' Incidents are the default source, and bases are used when SnapBases is True. Both
        ' queries alias the key as Id, so the loop reads either source the same way.
        Dim strFromSQL As String = "SELECT IncidentNo AS Id, Easting, Northing FROM tblIncidents"
        If SnapBases Then
            strFromSQL = "SELECT BaseId AS Id, Easting, Northing FROM tbBases"
        End If

        sisLib.sisCreateClassTreeFilter(sis, "CwmTopologyFilter", "-Item +Link +Node")

        Dim cmdFrom As OleDbCommand
        Dim recFrom As OleDbDataReader

        ' A failed query shows a message and returns before any SQLite work starts.
        Try
            cmdFrom = New OleDbCommand(strFromSQL, gvAccessCn)
            recFrom = cmdFrom.ExecuteReader
        Catch ex As Exception
            MsgBox("Error snapping points:" & vbNewLine & ex.Message,
                   MsgBoxStyle.Critical + MsgBoxStyle.OkOnly,
                   gvMsgBoxTitle)
            Return
        End Try

        Dim SqliteCommand As Data.SQLite.SQLiteCommand
        SqliteCommand = _sqliteConnection.CreateCommand

        Dim SqliteTransaction As Data.SQLite.SQLiteTransaction
        SqliteTransaction = _sqliteConnection.BeginTransaction(IsolationLevel.ReadCommitted)

        While recFrom.Read

            ' Null columns fall back to coordinate 0, 0 and an empty id, so such a row is still
            ' snapped and inserted.
            Dim X As Double = 0.0
            Dim Y As Double = 0.0
            Dim Id As String = ""
            Dim SnapDist As Double = -1
            Dim NodeId As Integer = 0

            If Not IsDBNull(recFrom("Easting")) Then X = recFrom("Easting")
            If Not IsDBNull(recFrom("Northing")) Then Y = recFrom("Northing")
            If Not IsDBNull(recFrom("Id")) Then Id = recFrom("Id")

            ' Snaps within SnapRadius to links and nodes only; an empty result means nothing was
            ' found in range.
            Dim SnapPos As String = sisLib.sisSnap2D(sis, X, Y, SnapRadius, False, "LPV", "CwmTopologyFilter", "")
            If SnapPos <> "" Then

                NodeId = sisLib.sisGetInt(sis, 0, 0, "_id&")

                Dim Xp As Double
                Dim Yp As Double
                Dim Zp As Double

                sisLib.sisSplitPos(sis, Xp, Yp, Zp, SnapPos)

                ' SnapDist is the straight-line distance from the original point to its snapped
                ' position.
                SnapDist = GetDistanceBetween2Points(X, Y, Xp, Yp)

                If SnapBases Then
                    SqliteCommand.CommandText = "INSERT INTO tblFrom VALUES ( '" & Replace(Id, "'", "''") & "', " & Xp & ", " & Yp & ", " & SnapDist & ", " & NodeId & ")"
                Else
                    SqliteCommand.CommandText = "INSERT INTO tblTo VALUES ( '" & Replace(Id, "'", "''") & "', " & Xp & ", " & Yp & ", " & SnapDist & ", " & NodeId & ")"
                End If

            Else
                ' A point that fails to snap is still recorded, with SnapDistance -1.0, so it can
                ' be told apart from snapped points.
                If SnapBases Then
                    SqliteCommand.CommandText = "INSERT INTO tblFrom ( FromId, SnapDistance ) VALUES ( '" & Replace(Id, "'", "''") & "', -1.0 )"
                Else
                    SqliteCommand.CommandText = "INSERT INTO tblTo ( ToId, SnapDistance ) VALUES ( '" & Replace(Id, "'", "''") & "', -1.0 )"
                End If

            End If

            ' Any insert error is ignored, so one failing row does not stop the rest.
            Try
                SqliteCommand.ExecuteNonQuery()
            Catch ex As Exception
            End Try

        End While

        recFrom.Close()
        cmdFrom.Dispose()

        ' All inserts are committed together once the reader has been exhausted and closed.
        SqliteTransaction.Commit()

        SqliteCommand.Dispose()

    End Sub


    Private Sub SnapStationOverlay(ByVal OverlayNo As Integer, ByVal maxSnapRadius As Double)

        'Snap each item in the station overlay.
        'Widen the search radius until a successful snap, or failing that double the search radius until a successful snap or until search radius is greater than maxSnapRadius.
        'Add a note to an internal database table as to the snapped link and the snap status.
        'Move the item.
        SqliteExecute("DROP TABLE tblStationNode", False)
        ' The drop above runs silently, so a database without this table is handled the same way.
        ' The table is then rebuilt empty for this snap pass.
        SqliteExecute("CREATE TABLE tblStationNode (StationId TEXT, NodeId TEXT, StationX DOUBLE, StationY DOUBLE, " _
                       + "SnapX DOUBLE, SnapY DOUBLE, SnapDistance DOUBLE, PRIMARY KEY (StationId));", _
                      False)

        ' The overlay's items are copied into a list first, and the loop then opens them by index
        ' from 0 to size - 1.
        sisLib.sisCreateListFromOverlay(sis, OverlayNo, "ItemsToSnap")
        Dim startlistSize As Integer = sisLib.sisGetListSize(sis, "ItemsToSnap")

        sisLib.sisCreateClassTreeFilter(sis, "CwmNodeFilter", "-Item +Node")

        Dim j As Integer
        For j = 0 To startlistSize - 1
            sisLib.sisOpenList(sis, "ItemsToSnap", j)
            sisLib.sisAddToList(sis, "CurrentItem")

            Dim BaseId As String = sisLib.sisGetStr(sis, 0, 0, "BaseId$")
            Dim itemX As Double = sisLib.sisGetFlt(sis, 0, 0, "_ox#")
            Dim itemY As Double = sisLib.sisGetFlt(sis, 0, 0, "_oy#")

            Dim SnapPos As String = ""
            Dim SnapRadius As Double = 20   'Small enough so the search area will be filled in with unwanted links in all but quite extreme cases (e.g. a base surrounded by roundabouts).
            SnapPos = sisLib.sisSnap2D(sis, itemX, itemY, SnapRadius, True, "LPV", "CwmNodeFilter", "")

            ' Doubles the radius after each miss: 20, 40, 80 and so on. The check comes after the
            ' snap, so the last try uses the first radius above maxSnapRadius; with a maximum of
            ' 1000, the tries run from 20 up to 1280.
            While SnapPos = ""
                SnapRadius = 2 * SnapRadius
                SnapPos = sisLib.sisSnap2D(sis, itemX, itemY, SnapRadius, True, "LPV", "CwmNodeFilter", "")
                If SnapRadius > maxSnapRadius Then Exit While
            End While

            Dim SnapDist As Double = -1
            Dim NodeId As Integer = 0

            If SnapPos <> "" Then

                NodeId = sisLib.sisGetInt(sis, 0, 0, "_id&")

                Dim X As Double
                Dim Y As Double
                Dim Z As Double
                sisLib.sisSplitPos(sis, X, Y, Z, SnapPos)

                SnapDist = GetDistanceBetween2Points(itemX, itemY, X, Y)
                ' Moves the station onto the snapped node by its offset from the original position
                ' and records the length of that offset in SnappedDistance#.
                sisLib.sisMoveList(sis, "CurrentItem", X - itemX, Y - itemY, 0, 0, 1)
                sisLib.sisSetListFlt(sis, "CurrentItem", "SnappedDistance#", SnapDist)


                sisLib.sisEmptyList(sis, "CurrentItem")

                SqliteExecute("INSERT INTO tblStationNode (StationId, NodeId, StationX, StationY, SnapX, SnapY, SnapDistance) VALUES ( '" & Replace(BaseId, "'", "''") & "', '" & NodeId & "', " & itemX.ToString & ", " & itemY.ToString & ", " & X.ToString & ", " & Y.ToString & ", " & SnapDist.ToString & ")", _
                              False)

            Else
                ' A station with no node within reach is deleted from the overlay, so it takes no
                ' part in routing.
                sisLib.sisDelete(sis, "CurrentItem")

            End If

        Next

        sisLib.sisEmptyList(sis, "ItemsToSnap")

        ' Refreshes the overlay's dataset so the moved and deleted items are shown.
        Dim ds As Integer = sisLib.sisGetInt(sis, 5, OverlayNo, "_nDataset&")
        sisLib.sisRefreshDataset(sis, ds)

    End Sub

    ''' <summary>
    ''' Copies every item of an overlay into tblFrom (bases) or tblTo (incidents) without snapping.
    ''' Each row gets the item's own coordinates, -1.0 as snap distance and -1 as node.
    ''' </summary>
    Private Sub LoadOverlay(ByVal ConString As String, ByVal OverlayNo As Integer, ByVal IsBases As Boolean)

        sisLib.sisCreateListFromOverlay(sis, OverlayNo, "ItemsToSnap")
        Dim startlistSize As Integer = sisLib.sisGetListSize(sis, "ItemsToSnap")

        sisLib.sisCreateClassTreeFilter(sis, "CwmTopologyFilter", "-Item +Link +Node")

        Dim cmd As Data.SQLite.SQLiteCommand

        cmd = _sqliteConnection.CreateCommand

        SetSqlitePragmas(cmd)

        Dim tran As Data.SQLite.SQLiteTransaction

        tran = _sqliteConnection.BeginTransaction(IsolationLevel.ReadCommitted)

        Dim i As Integer

        For i = 0 To startlistSize - 1

            sisLib.sisOpenList(sis, "ItemsToSnap", i)

            Dim X As Double = sisLib.sisGetFlt(sis, 0, 0, "_ox#")
            Dim Y As Double = sisLib.sisGetFlt(sis, 0, 0, "_oy#")

            Dim BaseId As String = ""
            If IsBases Then
                BaseId = sisLib.sisGetStr(sis, 0, 0, "BaseId$")
            Else
                ' Incident numbers are read as integers and converted to text, so they go into the
                ' same quoted id position used for base ids.
                BaseId = sisLib.sisGetInt(sis, 0, 0, "IncidentNo&")
            End If

            If IsBases Then
                cmd.CommandText = "INSERT INTO tblFrom VALUES ( '" & Replace(BaseId, "'", "''") & "', " & X & ", " & Y & ", " & "-1.0" & ", " & "-1" & " )"
            Else
                cmd.CommandText = "INSERT INTO tblTo VALUES ( '" & Replace(BaseId, "'", "''") & "', " & X & ", " & Y & ", " & " -1.0" & ", " & "-1" & ")"
            End If

            ' Insert failures are ignored row by row.
            Try
                cmd.ExecuteNonQuery()
            Catch ex As Exception

            End Try

        Next

        tran.Commit()

        cmd.Dispose()

        sisLib.sisEmptyList(sis, "ItemsToSnap")

    End Sub


    ''' <summary>
    ''' Finds the first overlay with a positive status whose dataset class is AInternalDts or
    ''' ABdsDts and that holds links or nodes. It makes that overlay editable, sets _bAuto&amp; on
    ''' its non-automatic items and clears _bEdge&amp; on its nodes. It returns the overlay index,
    ''' -2 when no overlay qualifies, or -1 when the overlay cannot be made editable. Redraw is off
    ''' while it works.
    ''' </summary>
    Private Function MakeTopologyAutomatic() As Integer

        Const absentDs As Integer = -2
        Const notEditable As Integer = -1

        Dim returnValue As Integer = absentDs

        sisLib.sisCreateClassTreeFilter(sis, "NodesFilter", "-Item +Node")
        sisLib.sisSetInt(sis, 4, 0, "_bRedraw&", 0)

        For i As Integer = 0 To sisLib.sisGetInt(sis, 4, 0, "_nOverlay&") - 1
            ' Overlays whose dataset failed to open are recognised by that name and skipped.
            If UCase(sisLib.sisGetStr(sis, 5, i, "_name$")) <> "<<FAILED TO OPEN DATASET>>" Then
                Dim ovlStatus As Integer = sisLib.sisGetInt(sis, 5, i, "_status&")
                ' Only overlays with a positive _status& are considered.
                If ovlStatus > 0 Then
                    Dim ds As Integer = sisLib.sisGetInt(sis, 5, i, "_nDataset&")
                    Dim dsType As String = sisLib.sisGetStr(sis, 6, ds, "_class$")
                    If dsType = "AInternalDts" Or dsType = "ABdsDts" Then
                        sisLib.sisCreateClassTreeFilter(sis, "CwmTopologyFilter", "-Item +Link +Node")
                        If sisLib.sisScanOverlay(sis, "networkItems", i, "CwmTopologyFilter", "") <= 0 Then
                            sisLib.sisEmptyList(sis, "networkItems")
                        Else

                            'We have topology on an internal overlay
                            returnValue = i

                            sisLib.sisEmptyList(sis, "networkItems")


                            'Make overlay editable
                            If ovlStatus < 3 Then
                                'set the overlay to edit and, if we can, check it worked
                                sisLib.sisSetInt(sis, 5, i, "_status&", 3)
                                If sisLib.sisGetInt(sis, 5, i, "_status&") <> 3 Then
                                    'could be the 'owned' attribute, so try that and if successful try again
                                    sisLib.sisSetInt(sis, 6, ds, "_bOwned&", -1)
                                    sisLib.sisSetInt(sis, 5, i, "_status&", 3)
                                    If sisLib.sisGetInt(sis, 5, i, "_status&") <> 3 Then
                                        'still not working. Cannot edit for some reason we don't know about yet...
                                        returnValue = notEditable
                                    End If
                                End If
                            End If

                            'Set all links to Automatic
                            'Changing nodes will remove the association with the overlay, so can be done in one bulk change
                            sisLib.sisCreatePropertyFilter(sis, "CwmNonAuto", "_bAuto&=0")
                            ' Combining the topology class filter with _bAuto&=0 limits the change
                            ' to links and nodes that are not automatic.
                            sisLib.SisCombineFilter(sis, "CwmNonAutoTopology", "CwmTopologyFilter", "CwmNonAuto", 1)
                            If sisLib.sisScanOverlay(sis, "nonAutoNodes", i, "CwmNonAutoTopology", "") > 0 Then
                                sisLib.sisSetListInt(sis, "nonAutoNodes", "_bAuto&", -1)
                                sisLib.sisEmptyList(sis, "nonAutoNodes")
                            End If

                            'set current topo for NoGo = None
                            If sisLib.sisScanOverlay(sis, "nodesList", i, "NodesFilter", "") <= 0 Then Exit For
                            sisLib.sisSetListInt(sis, "nodesList", "_bEdge&", 0)
                            sisLib.sisEmptyList(sis, "nodesList")

                            ' Only the first matching overlay is prepared; the search stops here.
                            Exit For

                        End If
                    End If
                End If
            End If

        Next
        ' Every path through the loop reaches this line, so redraw is restored even when no
        ' overlay was found.
        sisLib.sisSetInt(sis, 4, 0, "_bRedraw&", -1)

        Return returnValue

    End Function

    ''' <summary>
    ''' Lengthens every link inside the speed-reduction areas by the given percentage:
    ''' routingLength# becomes _length# times (1 + percent / 100). For example, 25 gives a factor of
    ''' 1.25, so a 100 m link counts as 125 m, and UrbanSpeed&amp; is set to -1 on those links. It
    ''' relies on CwmLinkFilter, made by ButtonCalculate_Click, and on routingLength# having already
    ''' been reset on all links.
    ''' </summary>
    Private Sub ApplySpeedReduction(speedReductionOverlayNo As Integer, speedReductionPercent As Double, topoOverlay As Integer)

        sisLib.sisCreateClassTreeFilter(sis, "CwmAreaFilter", "-Item +Area +MultiArea +QZone")
        If sisLib.sisScanOverlay(sis, "listSpeedReductions", speedReductionOverlayNo, "CwmAreaFilter", "") = 0 Then

            MsgBox("Speed reduction overlay does not contain any speed reduction areas",
                     MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly,
                     gvMsgBoxTitle)
            Return

        Else

            ' Buffers the area items into one locus, which then acts as the spatial filter for the
            ' link scan.
            If sisLib.sisCreateBufferLocusFromItems(sis,
                                                    "listSpeedReductions",
                                                    False,
                                                    "CwmSpeedReductionLocus",
                                                    0.01,
                                                    0.0) Then

                sisLib.sisChangeLocusTestMode(sis,
                                           "CwmSpeedReductionLocus",
                                           4,
                                           2)

                If sisLib.sisScanOverlay(sis,
                                         "listLinks",
                                         topoOverlay,
                                         "CwmLinkFilter",
                                         "CwmSpeedReductionLocus") = 0 Then

                    MsgBox("Speed reduction areas do not affect any road links",
                        MsgBoxStyle.Information + MsgBoxStyle.OkOnly,
                        gvMsgBoxTitle)

                    sisLib.sisEmptyList(sis, "listSpeedReductions")
                    Return

                Else

                    ' Invariant culture makes the formula text use a dot as decimal separator
                    ' whatever the user's locale.
                    Dim expMultiple As String = (1 + (speedReductionPercent / 100)).ToString(CultureInfo.InvariantCulture)
                    sisLib.sisSetListFormula(sis, "listLinks", alternativeRoadLengthAttribute, "_length# * " + expMultiple)
                    sisLib.sisSetListInt(sis, "listLinks", "UrbanSpeed&", -1)
                    sisLib.sisEmptyList(sis, "listLinks")

                    sisLib.sisEmptyList(sis, "listSpeedReductions")

                End If

            Else

                MsgBox("Unable to create spatial filter from speed reduction areas",
                    MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly,
                    gvMsgBoxTitle)

                sisLib.sisEmptyList(sis, "listSpeedReductions")
                Return

            End If

        End If

    End Sub

#End Region

#Region "General Procedures"

    ''' <summary>
    ''' Asks for a file name and deletes any existing file of that name, so the CREATE TABLE
    ''' statements run against an empty database. It then creates the schema, and the tabs are
    ''' enabled only when creation succeeds.
    ''' </summary>
    Private Sub ButtonCreateDatabase_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCreateDatabase.Click

        SaveFileDialog1.Title = "Create " + gvBranding + " Routing Database"
        SaveFileDialog1.OverwritePrompt = True
        SaveFileDialog1.Filter = "Saved Route Costs Database|*.sqlite"
        SaveFileDialog1.FilterIndex = 0
        SaveFileDialog1.OverwritePrompt = True

        If SaveFileDialog1.ShowDialog() = DialogResult.OK Then

            ' Name and label are cleared first, so a failed create leaves the form with no
            ' database selected.
            SqliteDatabaseName = ""
            LabelRouteCostDatabase.Text = "Route Costs database: none"

            Try

                ' The connection is closed before the delete, so the form does not hold open the
                ' very file it is about to remove.
                closeDb()

                If IO.File.Exists(SaveFileDialog1.FileName) Then
                    IO.File.Delete(SaveFileDialog1.FileName)
                End If

            Catch ex As Exception

                MsgBox("Error deleting file" + vbNewLine + ex.Message,
                    MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly,
                    gvMsgBoxTitle)

                Return

            End Try

            If CreateDatabase(SqliteConString(SaveFileDialog1.FileName)) Then
                SqliteDatabaseName = SaveFileDialog1.FileName
                LabelRouteCostDatabase.Text = "Route Costs database: " + SqliteDatabaseName
                EnableTab(True)
            Else
                EnableTab(False)
            End If

        End If

    End Sub

#End Region

#Region "Routing Expression"

    ''' <summary>
    ''' Stretches the expression column to fill the list width beside the name column.
    ''' </summary>
    Private Sub ListViewFormula_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListViewFormula.Resize
        ListViewFormula.Columns(1).Width = ListViewFormula.Width - ListViewFormula.Columns(0).Width - 5
    End Sub

    ''' <summary>
    ''' The list is reloaded each time the tab is entered, so it reflects additions and deletions.
    ''' </summary>
    Private Sub TabPageRoutingFormula_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles TabPageRoutingFormula.Enter

        PopulateRoutingFormulaListView(ListViewFormula)

    End Sub

    ''' <summary>
    ''' Fills the list with name and expression pairs ordered by name; the list stays empty when no
    ''' database is open.
    ''' </summary>
    Private Sub PopulateRoutingFormulaListView(ByVal lv As ListView)

        lv.Items.Clear()

        If Not SqliteDatabaseName = "" Then

            Dim cmd As Data.SQLite.SQLiteCommand
            cmd = _sqliteConnection.CreateCommand()

            cmd.CommandText = "SELECT FormulaName, Formula FROM tblRouteFormula ORDER BY FormulaName"

            Dim rec As Data.SQLite.SQLiteDataReader = cmd.ExecuteReader

            Do While rec.Read

                Dim li As ListViewItem = New ListViewItem
                li.Text = rec.GetString(0)
                li.SubItems.Add(rec.GetString(1))
                lv.Items.Add(li)

            Loop

            rec.Close()
            cmd.Dispose()

        End If

    End Sub

    ''' <summary>
    ''' Lists each mapping with its vehicle class name and formula. The inner JOIN on RowId drops
    ''' any mapping whose formula row no longer exists.
    ''' </summary>
    Private Sub PopulateVehicleClassMappingListView(ByVal lv As ListView)

        lv.Items.Clear()

        If Not SqliteDatabaseName = "" Then

            Dim cmd As Data.SQLite.SQLiteCommand
            cmd = _sqliteConnection.CreateCommand()

            cmd.CommandText = "SELECT tblVehicleClassMapping.VehicleClassId, tblVehicleClassMapping.FormulaId, tblRouteFormula.FormulaName FROM tblVehicleClassMapping JOIN tblRouteFormula ON tblVehicleClassMapping.FormulaId=tblRouteFormula.RowId ORDER BY tblRouteFormula.FormulaName"

            Dim rec As Data.SQLite.SQLiteDataReader = cmd.ExecuteReader

            Do While rec.Read

                Dim VehicleClassId As Integer = rec.GetInt32(0)
                Dim FormulaId As Integer = rec.GetInt32(1)
                Dim FormulaName As String = rec.GetString(2)

                ' Class id -1 stands for every vehicle class and is shown as *. Other ids are
                ' looked up, only the name is kept, and the remaining outputs go into throwaway
                ' variables.
                Dim vehicleClassName As String = "*"
                If VehicleClassId <> -1 Then
                    Dim dummy As Double = 0.0
                    Dim dummyBoolean As Boolean = False


                    GetVehicleClassDetails(VehicleClassId, vehicleClassName, dummy, dummy, dummyBoolean, dummy)
                End If

                Dim li As ListViewItem = New ListViewItem
                li.Text = VehicleClassId
                li.SubItems.Add(vehicleClassName)
                li.SubItems.Add(FormulaId)
                li.SubItems.Add(FormulaName)
                lv.Items.Add(li)

            Loop

            rec.Close()
            cmd.Dispose()

        End If

    End Sub

    ''' <summary>
    ''' Shows the formula dialog, then inserts the name and expression held in the backing fields.
    ''' The list refreshes only when the insert succeeds.
    ''' </summary>
    Private Sub ButtonAddFormula_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonAddFormula.Click

        Dim dialog As New frmStoredCostsFormula(Me)

        dialog.StartPosition = FormStartPosition.CenterParent
        If dialog.ShowDialog = DialogResult.OK Then
            If sqliteInsertFormula(_formulaName, _formula) Then PopulateRoutingFormulaListView(ListViewFormula)
        End If

    End Sub

    ''' <summary>
    ''' Deletes an expression together with everything keyed to its rowid: stored costs, progress
    ''' rows and vehicle-class mappings. Confirmation is asked only when stored costs would be lost.
    ''' </summary>
    Private Sub ButtonDeleteFormula_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonDeleteFormula.Click

        If ListViewFormula.SelectedItems.Count = 0 Then
            MsgBox("No expression selected",
                   MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly,
                   gvMsgBoxTitle)
            Exit Sub
        End If

        Dim FormulaName As String = ListViewFormula.SelectedItems.Item(0).Text

        ' Turns the selected name back into its rowid, which is the FormulaId in the other tables;
        ' -1 means no database is open or the name was not found.
        Dim FormulaId As Integer = sqliteGetFormulaId(FormulaName)

        If FormulaId < 0 Then
            MsgBox("Unable to retrieve expression id",
                   MsgBoxStyle.Critical + MsgBoxStyle.OkOnly,
                   gvMsgBoxTitle)
            Exit Sub
        End If

        Dim RouteCount As Integer = RoutesWithFormula(FormulaId)

        If RouteCount > 0 Then
            Dim sb As New StringBuilder
            sb.Append("Deleting this expression will also delete ")
            sb.Append(RouteCount)
            sb.Append(" route costs from the database")
            sb.Append(vbNewLine)
            sb.Append("Do you want to continue?")

            If MsgBox(sb.ToString,
                      MsgBoxStyle.Question + MsgBoxStyle.YesNo,
                      gvMsgBoxTitle) = MsgBoxResult.No Then Exit Sub
        End If

        ' Each delete shows its own error, and one failure does not stop the next delete.
        SqliteExecute("DELETE FROM tblRouteCosts WHERE FormulaId=" & FormulaId,
                      True)

        SqliteExecute("DELETE FROM tblRouteFormula WHERE RowId=" & FormulaId,
                      True)

        SqliteExecute("DELETE FROM tblCalcProgress WHERE FormulaId=" & FormulaId,
                      True)

        SqliteExecute("DELETE FROM tblVehicleClassMapping WHERE FormulaId=" & FormulaId,
                      True)

        PopulateRoutingFormulaListView(ListViewFormula)

    End Sub

    ''' <summary>
    ''' Returns False and shows the message when the insert fails, for example on a name already in
    ''' use, since FormulaName is the primary key.
    ''' </summary>
    Private Function sqliteInsertFormula(ByVal formulaName As String, ByVal formula As String) As Boolean

        sqliteInsertFormula = True

        Dim cmd As Data.SQLite.SQLiteCommand
        cmd = _sqliteConnection.CreateCommand()

        cmd.CommandText = "INSERT INTO tblRouteFormula (FormulaName, Formula) VALUES ( '" & formulaName.Replace("'", "''") & "', '" & formula.Replace("'", "''") & "')"

        Try

            cmd.ExecuteNonQuery()

        Catch ex As Exception

            sqliteInsertFormula = False
            MsgBox(ex.Message, MsgBoxStyle.Information, gvMsgBoxTitle)

        Finally

            cmd.Dispose()

        End Try

    End Function

    ''' <summary>
    ''' Returns the rowid of the named expression, or -1 when no database is open or the name is not
    ''' found.
    ''' </summary>
    Private Function sqliteGetFormulaId(ByVal formulaName As String) As Integer

        Dim FormulaId As Integer = -1

        If SqliteDatabaseName = "" Then Return FormulaId

        Dim cmd As Data.SQLite.SQLiteCommand
        cmd = _sqliteConnection.CreateCommand()

        cmd.CommandText = "SELECT rowid FROM tblRouteFormula WHERE FormulaName='" & formulaName.Replace("'", "''") & "'"

        Dim rec As Data.SQLite.SQLiteDataReader = cmd.ExecuteReader
        If rec.HasRows Then
            rec.Read()
            FormulaId = rec.GetInt32(0)
        End If
        rec.Close()
        cmd.Dispose()

        Return FormulaId

    End Function

    ''' <summary>
    ''' Estimates minutes per station and expression from tblCalcProgress: the average routing
    ''' seconds plus average saving seconds, converted to minutes and padded by 5 percent. Averages
    ''' of 30 and 6 seconds give (0.5 + 0.1) * 1.05 = 0.63. Returns -1 when no database is open or
    ''' no progress rows exist.
    ''' </summary>
    Private Function sqliteGetAverageLoadTime() As Double

        If SqliteDatabaseName = "" Then Return -1

        Dim success As Boolean = True

        Dim cmd As Data.SQLite.SQLiteCommand
        cmd = _sqliteConnection.CreateCommand()

        cmd.CommandText = "SELECT AVG(MultiRouteSeconds), AVG(SaveSeconds) FROM tblCalcProgress"

        Dim rec As Data.SQLite.SQLiteDataReader = cmd.ExecuteReader

        Dim AverageMultiRouteSec As Double = 0.0
        Dim AverageSaveSec As Double = 0.0

        rec.Read()

        ' With no rows, AVG yields NULL and GetDouble throws, so the method reports -1 instead of
        ' a time.
        Try
            AverageMultiRouteSec = rec.GetDouble(0)
            AverageSaveSec = rec.GetDouble(1)
        Catch ex As Exception
            success = False
        End Try

        rec.Close()
        cmd.Dispose()

        If success Then
            Return ((((AverageMultiRouteSec / 60) + (AverageSaveSec / 60)) * 1.05))
        Else
            Return -1
        End If

    End Function

#End Region

#Region "Vehicle Class Mapping"

    ''' <summary>
    ''' Public, so callers holding this form can add a mapping. Returns False and shows the error
    ''' when the insert fails, for instance when the class and formula pair already exists, since
    ''' that pair is the primary key.
    ''' </summary>
    Public Function sqliteInsertVehicleClassMapping(ByVal vehicleClassId As Integer, ByVal formulaId As Integer) As Boolean

        sqliteInsertVehicleClassMapping = True

        Dim cmd As Data.SQLite.SQLiteCommand
        cmd = _sqliteConnection.CreateCommand()

        cmd.CommandText = "INSERT INTO tblVehicleClassMapping VALUES ( " & vehicleClassId & ", " & formulaId & ")"

        Try

            cmd.ExecuteNonQuery()

        Catch ex As Exception

            sqliteInsertVehicleClassMapping = False
            MsgBox(ex.Message, MsgBoxStyle.Information, gvMsgBoxTitle)

        Finally

            cmd.Dispose()

        End Try

    End Function

    ''' <summary>
    ''' Inserts two quoted text values into the named table, with the table name used exactly as
    ''' given. Returns False and shows the message on failure.
    ''' </summary>
    Private Function sqliteInsertTwoText(ByVal tableName As String, ByVal firstValue As String, ByVal secondValue As String) As Boolean

        sqliteInsertTwoText = True

        Dim cmd As Data.SQLite.SQLiteCommand
        cmd = _sqliteConnection.CreateCommand()

        cmd.CommandText = "INSERT INTO " & tableName & " VALUES ( '" & Replace(firstValue, "'", "''") & "', '" & secondValue.Replace("'", "''") & "')"

        Try

            cmd.ExecuteNonQuery()

        Catch ex As Exception

            sqliteInsertTwoText = False
            MsgBox(ex.Message, MsgBoxStyle.Information, gvMsgBoxTitle)

        Finally

            cmd.Dispose()

        End Try

    End Function

    ''' <summary>
    ''' Runs one statement on the shared connection and returns whether it succeeded. Errors are
    ''' shown only when outputError is True, so callers pass False for drops of tables that may not
    ''' exist yet.
    ''' </summary>
    Private Function SqliteExecute(ByVal sql As String, outputError As Boolean) As Boolean
        Try

            Dim cmd As Data.SQLite.SQLiteCommand
            cmd = _sqliteConnection.CreateCommand()
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            SqliteDatabaseContainsRouteCosts = False
            cmd.Dispose()

        Catch ex As Exception

            If outputError Then
                MsgBox("SQLite error encountered: " + ex.Message,
                       MsgBoxStyle.Critical,
                       gvMsgBoxTitle)
            End If

            Return False

        End Try

        Return True

    End Function

    ''' <summary>
    ''' Reloads the mappings whenever the tab is entered.
    ''' </summary>
    Private Sub TabPageVehicleMapping_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TabPageVehicleMapping.Enter

        PopulateVehicleClassMappingListView(ListViewVehicleMapping)

    End Sub

    ''' <summary>
    ''' The mapping list is refreshed only when the dialog returns OK.
    ''' </summary>
    Private Sub ButtonAddVcMapping_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonAddVcMapping.Click

        Dim dialog As New frmStoredCostsVehicleClass(Me)

        dialog.Owner = Me
        dialog.StartPosition = FormStartPosition.CenterParent

        If dialog.ShowDialog() = DialogResult.OK Then
            PopulateVehicleClassMappingListView(ListViewVehicleMapping)
        End If

    End Sub

#End Region

#Region "Function and Formula Retrieval"

    ''' <summary>
    ''' Fills three parallel lists in name order, so index i of each list belongs to the same
    ''' expression. With applySpeedReductions, _length# is rewritten to routingLength#, so each
    ''' formula picks up lengths changed by ApplySpeedReduction. Any doubled single quote in the
    ''' stored text is turned into a single one.
    ''' </summary>
    Public Sub GetFormulaDetails(ByRef listPk As List(Of Integer), ByRef listFormulaName As List(Of String), ByRef listFormula As List(Of String), ByVal applySpeedReductions As Boolean)

        ' The lists are cleared even when no database is open, so callers then get empty lists.
        listPk.Clear()
        listFormulaName.Clear()
        listFormula.Clear()

        If Not SqliteDatabaseName = "" Then

            Dim cmd As Data.SQLite.SQLiteCommand
            cmd = _sqliteConnection.CreateCommand()

            cmd.CommandText = "SELECT rowid, FormulaName, Formula FROM tblRouteFormula ORDER BY FormulaName"

            Dim rec As Data.SQLite.SQLiteDataReader = cmd.ExecuteReader

            Do While rec.Read
                listPk.Add(rec.GetInt32(0))
                listFormulaName.Add(rec.GetString(1))
                Dim formula As String = rec.GetString(2)
                If applySpeedReductions Then formula = formula.Replace("_length#", alternativeRoadLengthAttribute)
                listFormula.Add(formula.Replace("''", "'"))
            Loop

            rec.Close()
            cmd.Dispose()

        End If

    End Sub

#End Region

#Region "Parameter Table"
    ''' <summary>
    ''' Returns the stored value, or an empty string when no database is open or the name has no
    ''' row.
    ''' </summary>
    Private Function GetParameterValue(ByVal ParameterName As String) As String

        Dim ParameterValue As String = ""
        If SqliteDatabaseName = "" Then Return ParameterValue

        Dim cmd As Data.SQLite.SQLiteCommand
        cmd = _sqliteConnection.CreateCommand()

        cmd.CommandText = "SELECT ParameterValue FROM tblParameters WHERE ParameterName = '" & Replace(ParameterName, "'", "''") & "'"

        Dim rec As Data.SQLite.SQLiteDataReader = cmd.ExecuteReader
        If rec.HasRows Then
            rec.Read()
            ParameterValue = rec.GetString(0)
        End If
        rec.Close()
        cmd.Dispose()

        Return ParameterValue

    End Function

    ''' <summary>
    ''' Inserts or replaces the row by its ParameterName key. It does nothing when no database is
    ''' open and shows any SQL error.
    ''' </summary>
    Private Sub SetParameterValue(ByVal ParameterName As String, ByVal ParameterValue As String)

        If Not SqliteDatabaseName = "" Then

            Dim cmd As Data.SQLite.SQLiteCommand
            cmd = _sqliteConnection.CreateCommand

            Try
                cmd.CommandText = "INSERT OR REPLACE INTO tblParameters VALUES ( '" & Replace(ParameterName, "'", "''") & "', '" & Replace(ParameterValue, "'", "''") & "')"
                cmd.ExecuteNonQuery()
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Exclamation, gvMsgBoxTitle)
            End Try

            cmd.Dispose()

        End If

    End Sub

#End Region

    ''' <summary>
    ''' Counts rows in whatever text follows FROM; AlreadyCalculated and RoutesWithFormula pass a
    ''' table name followed by a WHERE clause. Returns 0 when no database is open.
    ''' </summary>
    Private Function CountRecords(ByVal tableName As String) As Integer

        CountRecords = 0

        If Not SqliteDatabaseName = "" Then

            Dim cmd As Data.SQLite.SQLiteCommand = _sqliteConnection.CreateCommand()

            cmd.CommandText = "SELECT COUNT(*) FROM " + tableName

            Dim rec As Data.SQLite.SQLiteDataReader = cmd.ExecuteReader

            If rec.HasRows Then
                rec.Read()
                CountRecords = rec(0)
            End If

            rec.Close()
            cmd.Dispose()

        End If

    End Function

    ''' <summary>
    ''' Runs the whole calculation. It checks the host version, expressions and stored parameters,
    ''' prepares the topology overlay, and loads stations and incidents, snapping both to nodes in
    ''' node-to-node mode. Then, for each expression, it sets routingCost# on every link and routes
    ''' from each station not yet in tblCalcProgress to all incidents in one call, parsing the
    ''' result into tblRouteCosts. Incidents that are not reached are collected as unroutable
    ''' points.
    ''' </summary>
    Private Sub ButtonCalculate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCalculate.Click

        Dim nodeToNode As Boolean = RadioButtonNodeToNode.Checked
        ' Name of the duplicate list; it is replaced below when both the host and the database
        ' support distances.
        Dim listDuplicates As String = "duplicateList"
        Dim advancedSnapResults As Boolean = False

        ' Same 8.0 build 1881 test as at load, plus a version 2 database. Only then are distances
        ' requested and parsed.
        If ((_majorVersion > 8) Or (_majorVersion = 8 And _minorVersion > 0) Or (_majorVersion = 8 And _minorVersion = 0 And _buildNumber >= 1881)) And _databaseVersion > 1 Then
            listDuplicates = "duplicateList_ReturnAdvancedResults"
            advancedSnapResults = True
        End If

        ' Full snapping is refused only on the older 7.1 and 8.0 builds tested below; every other
        ' version passes this check.
        If Not nodeToNode Then
            Dim minBuildNotMet As Boolean = False
            'For 7.1 require build 1246 (included in update pack 4)
            If _majorVersion = 7 And _minorVersion = 1 And _buildNumber < 1246 Then minBuildNotMet = True

            'For 8.0 require build 307 (included in release of Update pack 1)
            If _majorVersion = 8 And _minorVersion = 0 And _buildNumber < 307 Then minBuildNotMet = True

            If minBuildNotMet Then
                topMostMsgBox("In this version of SIS/Workload Modeller you must use 'Nearest node to Nearest node'" & vbNewLine & "Please change the setting on the Network tab", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, gvMsgBoxTitle)
                Exit Sub
            End If
        End If


        ' At least one expression is required, because each expression is one pass over all
        ' stations.
        If CountRecords("tblRouteFormula") = 0 Then
            topMostMsgBox("A routing expression must be defined before route calculations can be made", MessageBoxButtons.OK, MessageBoxIcon.Information, gvMsgBoxTitle)
            Exit Sub
        End If

        ' The stored sentinel becomes an empty locus name, which LocusAvailable accepts and which
        ' is passed to the routing call as no locus.
        Dim nogoLocus As String = GetParameterValue("NoGoLocus")
        If nogoLocus = NoGoNullName Then nogoLocus = ""
        If Not LocusAvailable(nogoLocus) Then
            topMostMsgBox("Saved No Go Area '" + nogoLocus + "' is not available", MessageBoxButtons.OK, MessageBoxIcon.Error, gvMsgBoxTitle)
            Exit Sub
        End If

        Dim speedReductionOverlayNo As Integer = -1
        Dim speedReductionOverlay As String = GetParameterValue("SpeedReductionOverlay")
        If speedReductionOverlay = SpeedReductionNullOverlay Then speedReductionOverlay = ""

        ' Also resolves the overlay name to its current index; the index stays -1 when no overlay
        ' was chosen.
        If Not speedReductionOverlayAvailable(speedReductionOverlay, speedReductionOverlayNo) Then
            topMostMsgBox("Speed reduction overlay '" + speedReductionOverlay + "' is not available", MessageBoxButtons.OK, MessageBoxIcon.Error, gvMsgBoxTitle)
            Exit Sub
        End If

        Dim speedReductionPercent As Double = 0.0
        Dim speedReductionPercentString As String = GetParameterValue("SpeedReductionPercent")
        ' Checked only when an overlay is chosen. The user may go on with an overlay that has no
        ' areas, but the percent must parse with CDbl, so an empty stored percent stops the run
        ' here.
        If speedReductionOverlayNo > -1 Then
            If Not SpeedRestrictionOverlayHasAreas(speedReductionOverlayNo) Then
                If topMostMsgBox("Speed reduction overlay does not contain any speed reduction areas" & vbNewLine & "Do you want to continue", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, gvMsgBoxTitle) = MsgBoxResult.No Then Exit Sub
            End If
            Try
                speedReductionPercent = CDbl(speedReductionPercentString)
            Catch ex As Exception
                topMostMsgBox("Speed reduction percent value '" + speedReductionPercentString + "' is not valid", MessageBoxButtons.OK, MessageBoxIcon.Error, gvMsgBoxTitle)
                Exit Sub
            End Try

        End If

        ' The radius defaults to 1000 when the parameter is empty. A stored value that is not a
        ' number makes the implicit conversion throw.
        Dim snapRadius As Double = 1000
        Dim snapRadiusString As String = GetParameterValue("SnapRadius")
        If Not snapRadiusString = "" Then
            snapRadius = snapRadiusString
        End If

        ' Retry mode lets the user pick the overlay of unroutable points and a snap distance.
        ' Cancel stops the run before anything is changed.
        If RadioButtonUnroutable.Checked Then
            _unroutableOverlayNo = -1
            _unroutableSnapDistance = snapRadius
            Dim retryUnroutable As frmStoredCostsRetryUnroutable = New frmStoredCostsRetryUnroutable(Me)
            retryUnroutable.Owner = Me
            retryUnroutable.StartPosition = FormStartPosition.CenterParent
            If retryUnroutable.ShowDialog = DialogResult.Cancel Then Exit Sub
        End If

        ' Starting new clears the progress rows, so every station and expression pair is
        ' recalculated and its costs replaced. The chosen mode is saved for the Network tab.
        ' Otherwise, pairs already in tblCalcProgress are skipped.
        If RadioButtonStartNew.Checked Then
            SqliteExecute("DELETE FROM tblCalcProgress", True)
            If nodeToNode Then
                SetParameterValue("CalculationMode", "Node")
            Else
                SetParameterValue("CalculationMode", "Full")
            End If
        End If

        Dim listFormulaPk As New List(Of Integer)
        Dim listFormulaName As New List(Of String)
        Dim listFormulaPreferenceCosts As New List(Of String)

        ' True makes every expression use routingLength# in place of _length#.
        GetFormulaDetails(listFormulaPk,
                          listFormulaName,
                          listFormulaPreferenceCosts,
                          True)

        Dim progressDialogue As New frmStoredCostsProgress

        progressDialogue.Owner = Me
        progressDialogue.StartPosition = FormStartPosition.CenterScreen
        progressDialogue.LabelExplanation.Visible = False
        progressDialogue.Show()
        progressDialogue.LabelNetwork.Text = "Preparing network"
        Application.DoEvents()

        ' -2 and -1 are the failure codes from MakeTopologyAutomatic; any other value is the index
        ' of the prepared network overlay.
        Dim topoAdjOverlay As Integer = MakeTopologyAutomatic()

        If topoAdjOverlay = -2 Then
            topMostMsgBox("Unable to find a topological overlay", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, gvMsgBoxTitle)
            progressDialogue.Close()
            Exit Sub
        ElseIf topoAdjOverlay = -1 Then
            topMostMsgBox("Unable to make network overlay edittable", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, gvMsgBoxTitle)
            progressDialogue.Close()
            Exit Sub
        End If

        ButtonCalculate.Enabled = False
        Cursor.Current = Cursors.WaitCursor
        progressDialogue.LabelNetwork.Text = "ready"
        progressDialogue.LabelStations.Text = "loading"
        Application.DoEvents()
        Dim stationOverlayNo As Integer = LoadViewPointsOverlay(sis, "tblBases", "temp - tblBases", False)

        'Ensure stations are not OverBorder, otherwise routing starts with an error
        ConvertOverlayToInternal(sis, stationOverlayNo, "temp - tblBases")
        ' Items with OverBorder& = -1 are scanned into a list and deleted, so no route starts from
        ' them.
        sisLib.sisCreatePropertyFilter(sis, "OverBorderStations", "OverBorder&=-1")
        sisLib.sisScanOverlay(sis, "OverBorderStations", stationOverlayNo, "OverBorderStations", "")
        sisLib.sisDelete(sis, "OverBorderStations")

        ' In node-to-node mode, each station is moved onto its nearest node first, or deleted when
        ' no node is within reach.
        If nodeToNode Then
            SnapStationOverlay(stationOverlayNo, snapRadius)
        End If

        ' The station count fixes the number of passes per expression and the progress-bar range.
        sisLib.sisCreateListFromOverlay(sis, stationOverlayNo, "stations")
        Dim startlistSize As Integer = sisLib.sisGetListSize(sis, "stations")
        progressDialogue.LabelStations.Text = CStr(startlistSize) + " loaded"
        progressDialogue.LabelIncidents.Text = "loading"
        Application.DoEvents()
        Dim incidentOverlay As Integer = -1

        ' The incident source follows the Calculate tab: all incidents, a filtered view, or a copy
        ' of the chosen unroutable overlay, whose snap distance then replaces the stored radius.
        If RadioButtonAllIncidents.Checked Then
            incidentOverlay = LoadViewPointsOverlay(sis, "tblIncidents", "temp - tblIncidents", False)
        ElseIf RadioButtonUseFilters.Checked Then
            Dim viewName As String = CreateFilteredView(sis, "tblIncidentApplianceAssociation", False, "StoredRouteCostCalculationView")
            incidentOverlay = LoadViewPointsOverlay(sis, viewName, "temp - filtered Incidents", False)
        ElseIf RadioButtonUnroutable.Checked Then
            incidentOverlay = CopyOverlayToInternal(sis, _unroutableOverlayNo)
            snapRadius = _unroutableSnapDistance
        Else
            topMostMsgBox("Error selecting incident source", MessageBoxButtons.OK, MessageBoxIcon.Error, gvMsgBoxTitle)
            progressDialogue.Close()
            sisLib.sisEmptyList(sis, "stations")
            sisLib.sisRemoveOverlay(sis, stationOverlayNo)
            ButtonCalculate.Enabled = True
            Cursor.Current = Cursors.Default
            Exit Sub
        End If
        ' The incident items must carry an IncidentNo& column, because it is read as the target id
        ' of each route.
        If Not schemaContainsIncidentNo(incidentOverlay) Then
            topMostMsgBox("tblIncidents.IncidentNo is not defined as Long Integer", MessageBoxButtons.OK, MessageBoxIcon.Error, gvMsgBoxTitle)
            progressDialogue.Close()
            sisLib.sisEmptyList(sis, "stations")
            sisLib.sisRemoveOverlay(sis, stationOverlayNo)
            sisLib.sisRemoveOverlay(sis, incidentOverlay - 1)
            ButtonCalculate.Enabled = True
            Cursor.Current = Cursors.Default
            Exit Sub
        End If

        'Need to convert an open overlay so the item and and us are at the same 'level' and can take off from each other
        ConvertOverlayToInternal(sis, incidentOverlay, sisLib.sisGetStr(sis,
                                                            5,
                                                            incidentOverlay,
                                                            "_name$"))

        Dim cmd As Data.SQLite.SQLiteCommand
        cmd = _sqliteConnection.CreateCommand

        SetSqlitePragmas(cmd)

        ' Node-to-node mode snaps incidents to nodes and records them in tblIncidentNode. Costs
        ' are then stored per node and mapped back to incidents through the vwRouteCosts view.
        If nodeToNode Then
            makeRoutePointOverlay(topoAdjOverlay, snapRadius, _sqliteConnection)
        End If

        sisLib.sisCreateListFromOverlay(sis, incidentOverlay, "incidents")
        progressDialogue.LabelIncidents.Text = CStr(sisLib.sisGetListSize(sis, "incidents")) + " loaded"
        Application.DoEvents()
        progressDialogue.ProgressBar1.Minimum = 0
        ' One step per station and expression; for example, 12 stations and 3 expressions give 36
        ' steps.
        progressDialogue.ProgressBar1.Maximum = startlistSize * listFormulaPreferenceCosts.Count
        progressDialogue.ProgressBar1.Step = 1
        progressDialogue.ProgressBar1.Invalidate()
        Application.DoEvents()

        ' Redraw is turned off for the bulk edits and restored on both the finishing and the
        ' failure paths.
        sisLib.sisSetInt(sis, 4, 0, "_bRedraw&", 0)

        Dim nonRoutablePoints As NonRoutablePoints = New NonRoutablePoints(sis)

        Dim loadNo As Integer = 0

        progressDialogue.LabelNetwork.Text = "Setting network link lengths"
        Application.DoEvents()

        ' Resets every link, setting routingLength# back to _length# and UrbanSpeed& to 0, so
        ' changes from an earlier run do not carry over before speed reduction is applied.
        sisLib.sisCreateClassTreeFilter(sis, "CwmLinkFilter", "-Item +Link")
        Dim numLinksInRange As Long = sisLib.sisScanOverlay(sis, "listLinks", topoAdjOverlay, "CwmLinkFilter", "")
        sisLib.sisSetListFormula(sis, "listLinks", alternativeRoadLengthAttribute, "_length#")
        sisLib.sisSetListInt(sis, "listLinks", "UrbanSpeed&", 0)
        sisLib.sisEmptyList(sis, "listLinks")

        If speedReductionOverlayNo > -1 Then
            progressDialogue.LabelNetwork.Text = "Applying speed reduction areas"
            Application.DoEvents()

            ApplySpeedReduction(speedReductionOverlayNo, speedReductionPercent, topoAdjOverlay)
        End If

        sisLib.sisCreateClassTreeFilter(sis, "CwmTopologyFilter", "-Item +Link +Node")

        ' The outer loop runs over expressions and the inner loop over stations, so link costs are
        ' set only once per expression.
        For PreferenceCostNo = 0 To listFormulaPreferenceCosts.Count - 1

            progressDialogue.LabelNetwork.Text = "Setting network link costs"
            Application.DoEvents()

            numLinksInRange = sisLib.sisScanOverlay(sis, "listLinks", topoAdjOverlay, "CwmLinkFilter", "")
            ' This replace changes nothing when GetFormulaDetails has already rewritten _length#.
            Dim preferenceCostExpression As String = listFormulaPreferenceCosts(PreferenceCostNo).Replace("_length#", alternativeRoadLengthAttribute)
            sisLib.sisSetListFormula(sis, "listLinks", "routingCost#", preferenceCostExpression)
            sisLib.sisEmptyList(sis, "listLinks")

            progressDialogue.LabelNetwork.Text = "Ready"
            Application.DoEvents()

            For StationCount = 0 To startlistSize - 1

                ' The estimate is read again at each step, so it improves as more progress rows
                ' are saved; the value is minutes per pair.
                Dim averageSaveSecondsPerFormulaPerStationPerRouteRecord As Double = sqliteGetAverageLoadTime()

                If averageSaveSecondsPerFormulaPerStationPerRouteRecord > 0 Then
                    Dim incidentsAheadToCalculate As Integer = (startlistSize * listFormulaPreferenceCosts.Count) - loadNo
                    ' Minutes per pair times the pairs left, divided by 60 and then by 24, gives
                    ' days, the unit of OLE dates. For 0.63 minutes and 100 pairs, that is 63
                    ' minutes, or 0.04375 days added to now.
                    Dim minutesCount As Double = averageSaveSecondsPerFormulaPerStationPerRouteRecord * incidentsAheadToCalculate / 60 / 24
                    Dim estimatedComplete As DateTime = DateTime.FromOADate(Now.ToOADate + minutesCount)
                    progressDialogue.LabelEstimatedCompletion.Text = FormatDateTime(estimatedComplete, DateFormat.LongDate) + " - " + FormatDateTime(estimatedComplete, DateFormat.LongTime)
                    progressDialogue.LabelExplanation.Visible = False
                Else
                    Dim sb As New StringBuilder
                    sb.Append("Completion time cannot be estimated until routes from one station")
                    sb.Append(vbNewLine)
                    sb.Append("have been calculated with one expression. This is dependent on the")
                    sb.Append(vbNewLine)
                    sb.Append("size of network, the number of incidents and the PC being used.")
                    sb.Append(vbNewLine)
                    progressDialogue.LabelExplanation.Text = sb.ToString
                    progressDialogue.LabelExplanation.Visible = True
                End If

                ' Counts every pair reached, skipped ones included, so the remaining count shrinks
                ' either way.
                loadNo += 1

                sisLib.sisOpenList(sis, "stations", StationCount)
                Dim currentStationId As String = sisLib.sisGetStr(sis, 0, 0, "BaseId$")
                Dim currentStationItemId As Integer = sisLib.sisGetInt(sis, 0, 0, "_id&")
                Dim currentStationDatasetId As Integer = sisLib.sisGetDataset(sis)

                progressDialogue.LabelCurrentStation.Text = currentStationId
                progressDialogue.LabelCurrentFormula.Text = listFormulaName(PreferenceCostNo)
                Application.DoEvents()

                'Check if Station/Expression/VehicleClass needs to be done
                If Not AlreadyCalculated(currentStationId, listFormulaPk(PreferenceCostNo)) Then

                    Dim MultiRouteSeconds As Double = 0.0
                    Dim SaveSeconds As Double = 0.0

                    'Add current station to list
                    sisLib.sisEmptyList(sis, "ForMultiRoute")
                    ' The station is added first and the incidents are then combined in; the
                    ' station's index is looked up afterwards rather than assumed.
                    sisLib.sisAddToList(sis, "ForMultiRoute")

                    'Add incidents
                    Dim SizeIncidentList As Integer = sisLib.sisGetListSize(sis, "incidents")
                    Dim NumRouted As Integer = 0

                    sisLib.SisCombineLists(sis, "ForMultiRoute", "ForMultiRoute", "incidents", 2)

                    'get index of original station
                    Dim originIndex As Integer = sisLib.getListIndex(sis, "ForMultiRoute", currentStationItemId, currentStationDatasetId)
                    Dim originStringIndex = CStr(originIndex)

                    Dim snapDistance As Double
                    ' Node-to-node uses a distance of 1, because stations were moved onto nodes
                    ' and route points were created at node positions. Full mode snaps with the
                    ' stored radius.
                    If nodeToNode Then
                        snapDistance = 1
                    Else
                        snapDistance = snapRadius
                    End If

                    'Add duplicate list
                    sisLib.SisCombineLists(sis, listDuplicates, "ForMultiRoute", "ForMultiRoute", 1)

                    ' parentOverlayNo holds the current overlay count. With advanced results, a
                    ' Routes overlay is created and made the default for the routing call, and the
                    ' overlay at that index is removed afterwards.
                    Dim parentOverlayNo As Int16 = CShort(sis.GetInt(4, 0, "_nOverlay&"))

                    If advancedSnapResults Then
                        sis.CreateInternalOverlay("Routes", parentOverlayNo)
                        sis.SetInt(4, 0, "_nDefaultOverlay&", parentOverlayNo)
                    End If

                    Dim ParseString As String

                    'Now do the MultiRoute
                    Dim multiRouteTimer As New Stopwatch()
                    multiRouteTimer.Start()

                    ' Routes from originIndex over SizeIncidentList + 1 items, the incidents plus
                    ' the station, using routingCost# and the no-go locus. A result starting with
                    ' ( is treated as success.
                    ParseString = sisLib.sisMultiRoute(sis, listDuplicates, originIndex, SizeIncidentList + 1, 999999999.99, snapDistance, "routingCost#", "CwmTopologyFilter", nogoLocus)

                    multiRouteTimer.Stop()
                    MultiRouteSeconds = multiRouteTimer.ElapsedMilliseconds / 1000

                    If advancedSnapResults Then
                        sis.RemoveOverlay(parentOverlayNo)
                    End If

                    If ParseString.StartsWith("(") Then

                        multiRouteTimer.Reset()
                        multiRouteTimer.Start()

                        'start sqlite transaction 
                        Dim SqliteTransaction As Data.SQLite.SQLiteTransaction
                        SqliteTransaction = _sqliteConnection.BeginTransaction(IsolationLevel.ReadCommitted)

                        ' Each result is (index,cost), or (index,cost,distance) with advanced
                        ' results, written as plain non-negative decimals. From (0,0)(3,152.5),
                        ' index 3 with cost 152.5 is stored, and index 0 is skipped when it is the
                        ' origin.
                        Dim pattern = "\((?<index>\d+),(?<cost>\d+\.?\d*)\)"

                        If advancedSnapResults Then
                            pattern = "\((?<index>\d+),(?<cost>\d+\.?\d*),(?<distance>\d+\.?\d*)\)"
                        End If

                        sisLib.sisEmptyList(sis, "routedTo")

                        Dim ParseRegex As Regex = New Regex(pattern)
                        Dim matchPoints As MatchCollection = ParseRegex.Matches(ParseString)

                        For Each match As Match In matchPoints

                            Dim groups As GroupCollection = match.Groups
                            Dim wholeMatch = match.Value
                            Dim index As String = groups("index").Value
                            Dim cost As String = groups("cost").Value

                            Dim distance As String = Nothing
                            If advancedSnapResults Then
                                distance = groups("distance").Value
                            End If

                            ' The origin's own entry is not stored.
                            If index <> originStringIndex Then

                                NumRouted += 1
                                ' Each reached item is collected in routedTo, which is later used
                                ' to find the items that were not reached.
                                sisLib.sisOpenList(sis, "ForMultiRoute", index)
                                sisLib.sisAddToList(sis, "routedTo")

                                Dim ToId As String = ""
                                ' In node mode the target id is the route point's NodeId&;
                                ' otherwise it is the incident's IncidentNo&.
                                If nodeToNode Then
                                    ToId = sisLib.sisGetInt(sis, 0, 0, "NodeId&")
                                Else
                                    ToId = sisLib.sisGetInt(sis, 0, 0, "IncidentNo&")
                                End If

                                ' INSERT OR REPLACE overwrites an earlier cost for the same
                                ' station, target and expression.
                                If _databaseVersion = 1 Then
                                    cmd.CommandText = $"INSERT OR REPLACE INTO tblRouteCosts (FromId, ToId, FormulaId, RouteCost) VALUES ( '{Replace(currentStationId, "'", "''")}', '{ToId}', {listFormulaPk(PreferenceCostNo)}, {cost})"
                                Else
                                    cmd.CommandText = $"INSERT OR REPLACE INTO tblRouteCosts (FromId, ToId, FormulaId, RouteCost, Distance) VALUES ( '{Replace(currentStationId, "'", "''")}', '{ToId}', {listFormulaPk(PreferenceCostNo)}, {cost}, {distance})"
                                End If

                                ' Insert errors are ignored, so one bad row does not lose the rest
                                ' of the station's results.
                                Try
                                    cmd.ExecuteNonQuery()
                                Catch ex As Exception
                                End Try

                            End If

                        Next

                        ' SaveSeconds covers parsing and inserting, and it feeds the completion
                        ' estimate.
                        multiRouteTimer.Stop()
                        SaveSeconds = multiRouteTimer.ElapsedMilliseconds / 1000

                        Try
                            'Save progress
                            cmd.CommandText = "INSERT INTO tblCalcProgress VALUES ( '" & Replace(currentStationId, "'", "''") & "', " & listFormulaPk(PreferenceCostNo).ToString & ", " & SizeIncidentList.ToString & ", " & NumRouted.ToString & ", " & MultiRouteSeconds.ToString(CultureInfo.InvariantCulture) & ", " & SaveSeconds.ToString(CultureInfo.InvariantCulture) & ")"
                            cmd.ExecuteNonQuery()
                        Catch ex As Exception
                        End Try

                        ' The costs and the progress row are committed in one transaction.
                        SqliteTransaction.Commit()

                        sisLib.sisEmptyList(sis, "ForMultiRoute")
                        sisLib.sisEmptyList(sis, listDuplicates)

                        'Find incidents in 'incidents' that were not routed to
                        sisLib.SisCombineLists(sis, "notRoutedTo", "incidents", "routedTo", 4)
                        ' In node mode, each unreached node expands to every incident snapped to
                        ' it; otherwise the incident itself is added with its position.
                        Dim count As Integer = sisLib.sisGetListSize(sis, "notRoutedTo")
                        If count > 0 Then
                            For listIndex As Integer = 0 To count - 1
                                sisLib.sisOpenList(sis, "notRoutedTo", listIndex)
                                If nodeToNode Then
                                    AddNodeIncidentsAsUnroutable(nonRoutablePoints, sisLib.sisGetInt(sis, 0, 0, "NodeId&"))
                                Else
                                    nonRoutablePoints.Add(sisLib.sisGetInt(sis, 0, 0, "IncidentNo&"),
                                           sisLib.sisGetFlt(sis, 0, 0, "_ox#"),
                                           sisLib.sisGetFlt(sis, 0, 0, "_oy#"))
                                End If
                            Next
                        End If
                        sisLib.sisEmptyList(sis, "routedTo")
                        sisLib.sisEmptyList(sis, "notRoutedTo")

                    Else

                        ' With no parsable result, the method reports the station and expression,
                        ' removes the loaded overlays, restores redraw and stops. Pairs already
                        ' committed stay, and a resumed run skips them.
                        Dim sb As New StringBuilder
                        sb.Append("Route Cost calculation failed to return any results - ")
                        sb.Append(vbNewLine)
                        sb.Append("Station: ")
                        sb.Append(currentStationId)
                        sb.Append(vbNewLine)
                        sb.Append("Expression: ")
                        sb.Append(listFormulaName(PreferenceCostNo))

                        topMostMsgBox(sb.ToString, MessageBoxButtons.OK, MessageBoxIcon.Error, gvMsgBoxTitle)
                        progressDialogue.Close()
                        sisLib.sisEmptyList(sis, "stations")
                        sisLib.sisEmptyList(sis, "incidents")
                        sisLib.sisRemoveOverlay(sis, stationOverlayNo)
                        sisLib.sisRemoveOverlay(sis, incidentOverlay - 1)
                        ButtonCalculate.Enabled = True
                        Cursor.Current = Cursors.Default
                        sisLib.sisSetInt(sis, 4, 0, "_bRedraw&", -1)
                        Exit Sub

                    End If

                End If

                ' Capped at the maximum, so the bar never goes past its range.
                If progressDialogue.ProgressBar1.Value < progressDialogue.ProgressBar1.Maximum Then
                    progressDialogue.ProgressBar1.Value += 1
                    progressDialogue.ProgressBar1.Invalidate()
                End If
                Application.DoEvents()

            Next

        Next

        progressDialogue.LabelCurrentStation.Text = ""
        progressDialogue.LabelCurrentFormula.Text = ""

        'Cleanup
        sisLib.sisEmptyList(sis, "stations")
        sisLib.sisEmptyList(sis, "incidents")
        cmd.Dispose()
        sisLib.sisRemoveOverlay(sis, stationOverlayNo)
        sisLib.sisRemoveOverlay(sis, incidentOverlay - 1)

        ' The filtered view made for this run is dropped afterwards, ignoring any error.
        If RadioButtonUseFilters.Checked Then
            Dim SqlToExecute As String = "DROP VIEW StoredRouteCostCalculationView"
            Dim ignoreError As Boolean = False
            Dim ignoreVariable As Integer = 0
            ExecuteSql(SqlToExecute, ignoreError, ignoreVariable)
        End If

        'Write points to the database for points not routable
        nonRoutablePoints.CreateOverlay()

        ButtonCalculate.Enabled = True
        Cursor.Current = Cursors.Default
        sisLib.sisSetInt(sis, 4, 0, "_bRedraw&", -1)

        ' The final message depends on whether any point could not be reached.
        If nonRoutablePoints.Count = 0 Then
            topMostMsgBox("Route Cost calculation is complete", MessageBoxButtons.OK, MessageBoxIcon.Information, gvMsgBoxTitle)
        Else
            topMostMsgBox("Route Cost calculation is complete." & vbNewLine & "There were unroutable points.", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, gvMsgBoxTitle)
        End If

        progressDialogue.Close()

    End Sub

    ''' <summary>
    ''' True when tblCalcProgress already has a row for this station and expression; the condition
    ''' is built as a WHERE clause for CountRecords.
    ''' </summary>
    Private Function AlreadyCalculated(ByVal StationId As String,
                                       ByVal FormulaId As Integer) As Boolean

        Dim sb As New StringBuilder
        sb.Append(" tblCalcProgress WHERE FromId='")
        sb.Append(Replace(StationId, "'", "''"))
        sb.Append("' AND FormulaId=")
        sb.Append(FormulaId)


        Return CountRecords(sb.ToString()) > 0

    End Function

    ''' <summary>
    ''' Number of stored costs for one expression, used to warn before that expression is deleted.
    ''' </summary>
    Private Function RoutesWithFormula(ByVal FormulaId As Integer) As Integer

        Dim sb As New StringBuilder
        sb.Append(" tblRouteCosts WHERE FormulaId=")
        sb.Append(FormulaId)
        Return CountRecords(sb.ToString())

    End Function

    ''' <summary>
    ''' Adds every incident recorded against nodeId in tblIncidentNode. The parameter is passed as a
    ''' string because NodeId is stored as TEXT, and IncidentNo is stored as text too, hence CInt.
    ''' </summary>
    Private Sub AddNodeIncidentsAsUnroutable(ByVal points As NonRoutablePoints, ByVal nodeId As Integer)

        Using nodeCmd As Data.SQLite.SQLiteCommand = _sqliteConnection.CreateCommand()
            nodeCmd.CommandText = "SELECT IncidentNo, IncidentX, IncidentY FROM tblIncidentNode WHERE NodeId=@nodeId"
            nodeCmd.Parameters.AddWithValue("@nodeId", nodeId.ToString)
            Using rec As Data.SQLite.SQLiteDataReader = nodeCmd.ExecuteReader
                Do While rec.Read
                    points.Add(CInt(rec.GetString(0)), rec.GetDouble(1), rec.GetDouble(2))
                Loop
            End Using
        End Using

    End Sub

    ''' <summary>
    ''' Opens an existing database and reads its DatabaseVersion, where a missing value means
    ''' version 1. Any failure, including a version other than 1 or 2, clears the selection and
    ''' disables the tabs.
    ''' </summary>
    Private Sub ButtonOpenExisting_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOpenExisting.Click

        OpenFileDialog1.Title = "Create " + gvBranding + " Routing Database"
        OpenFileDialog1.Filter = "Saved Route Costs Database|*.sqlite"
        OpenFileDialog1.FilterIndex = 0
        OpenFileDialog1.Multiselect = False
        OpenFileDialog1.CheckFileExists = True
        OpenFileDialog1.FileName = ""

        If OpenFileDialog1.ShowDialog() = DialogResult.OK Then

            SqliteDatabaseName = ""
            LabelRouteCostDatabase.Text = "Route Costs database: none"

            If IO.File.Exists(OpenFileDialog1.FileName) Then
                SqliteDatabaseName = OpenFileDialog1.FileName
                LabelRouteCostDatabase.Text = "Route Costs database: " + SqliteDatabaseName

                ' Releases the previous connection before the chosen file is opened.
                closeDb()

                Try

                    _sqliteConnection = New Data.SQLite.SQLiteConnection
                    _sqliteConnection.ConnectionString = SqliteConString(OpenFileDialog1.FileName)
                    _sqliteConnection.Open()

                    ' GetParameterValue needs SqliteDatabaseName to be set, which is why the name
                    ' is assigned above before the connection opens.
                    Dim databaseVersionString As String = GetParameterValue("DatabaseVersion")
                    If String.IsNullOrWhiteSpace(databaseVersionString) Then
                        setDatabaseVersion(1)
                    Else
                        setDatabaseVersion(CInt(databaseVersionString))
                    End If

                    SqliteDatabaseName = OpenFileDialog1.FileName
                    LabelRouteCostDatabase.Text = "Route Costs database: " + SqliteDatabaseName
                    EnableTab(True)

                Catch ex As Exception

                    SqliteDatabaseName = ""
                    LabelRouteCostDatabase.Text = "Route Costs database: "
                    EnableTab(False)

                    MsgBox("SQLite error encountered: " + ex.Message,
                           MsgBoxStyle.Critical,
                           gvMsgBoxTitle)

                End Try

            Else
                EnableTab(False)
            End If
        End If

    End Sub

#Region "Network Tab"

    ''' <summary>
    ''' Loads the stored network settings into the controls each time the tab is entered.
    ''' </summary>
    Private Sub TabPageNoGo_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TabPageNoGo.Enter

        TextBoxSnapRadius.Text = GetParameterValue("SnapRadius")

        LoadNamedLoci(ComboBoxNoGo)

        LoadSpeedReductionOverlay(ComboBoxSpeedReductionOverlay)
        TextBoxSpeedReductionPercent.Text = GetParameterValue("SpeedReductionPercent")

        ' Any mode other than Node, including no stored mode at all, is shown as full snapping.
        If GetParameterValue("CalculationMode").ToUpper = "NODE" Then
            RadioButtonNodeToNode.Checked = True
        Else
            RadioButtonFull.Checked = True
        End If

        ' Once costs exist, the network settings are locked, so all stored costs were computed
        ' with the same settings. Deleting the costs unlocks them.
        If CountRecords("tblRouteCosts") > 0 Then
            TextBoxSnapRadius.Enabled = False
            ComboBoxNoGo.Enabled = False
            ComboBoxSpeedReductionOverlay.Enabled = False
            TextBoxSpeedReductionPercent.Enabled = False
            RadioButtonFull.Enabled = False
            RadioButtonNodeToNode.Enabled = False
        Else
            TextBoxSnapRadius.Enabled = True
            ComboBoxNoGo.Enabled = True
            ComboBoxSpeedReductionOverlay.Enabled = True
            TextBoxSpeedReductionPercent.Enabled = True
            RadioButtonFull.Enabled = True
            RadioButtonNodeToNode.Enabled = True

        End If

    End Sub

    ''' <summary>
    ''' Stores the radius only when it parses as a number above 0; otherwise it warns and keeps the
    ''' stored value.
    ''' </summary>
    Private Sub TextBoxSnapRadius_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBoxSnapRadius.Leave

        Dim RadiusIsNumeric As Boolean = False

        Try
            If CDbl(TextBoxSnapRadius.Text) > 0 Then RadiusIsNumeric = True
        Catch ex As Exception
        End Try

        If RadiusIsNumeric Then
            SetParameterValue("SnapRadius", TextBoxSnapRadius.Text)
        Else
            MsgBox("Supplied value for Snap Radius is not valid",
                   MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly,
                   gvMsgBoxTitle)
        End If


    End Sub

    ''' <summary>
    ''' Fills the combo with the no-go sentinel and every named locus in the catalogue, then selects
    ''' the stored one. It warns when a stored name is missing.
    ''' </summary>
    Private Sub LoadNamedLoci(ByVal cbControl As ComboBox)

        Dim Locus As String = GetParameterValue("NoGoLocus")

        Dim SelectedLocus As Integer = -1

        cbControl.Items.Clear()
        cbControl.Items.Add(NoGoNullName)
        Dim LociList As String = sisLib.sisNolCatalog(sis, "ALocus", False)
        Dim Loci() As String

        ' The catalogue is one tab-separated string, and empty entries are skipped.
        Loci = Split(LociList, vbTab)
        For I = 0 To Loci.GetUpperBound(0)
            If Loci(I) <> "" Then
                Try
                    cbControl.Items.Add(Loci(I))
                Catch ex As Exception
                End Try
            End If
        Next

        For I = 0 To cbControl.Items.Count - 1
            If cbControl.Items(I).ToString = Locus Then SelectedLocus = I
        Next

        If SelectedLocus = -1 Then
            If Not Locus = "" Then
                MsgBox("Saved No Go Area '" + Locus + "' is not available",
                       MsgBoxStyle.Critical + MsgBoxStyle.OkOnly,
                       gvMsgBoxTitle)
            End If
        Else
            cbControl.Text = cbControl.Items(SelectedLocus).ToString
        End If

    End Sub

    ''' <summary>
    ''' Returns whether a named locus exists; an empty name means no no-go area and always passes.
    ''' </summary>
    Public Function LocusAvailable(ByVal LocusName As String) As Boolean

        If LocusName = "" Then Return True

        Dim LociList As String = sisLib.sisNolCatalog(sis, "ALocus", False)

        Dim Loci() As String = Split(LociList, vbTab)

        For I = 0 To Loci.GetUpperBound(0)

            If Loci(I) = LocusName Then Return True

        Next

        Return False

    End Function

    ''' <summary>
    ''' Each selection is saved straight away.
    ''' </summary>
    Private Sub ComboBoxNoGo_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBoxNoGo.SelectedValueChanged

        SetParameterValue("NoGoLocus", ComboBoxNoGo.SelectedItem)

    End Sub

#End Region

    ''' <summary>
    ''' Deletes the selected mapping by its class id and formula id, read from the first and third
    ''' columns.
    ''' </summary>
    Private Sub ButtonDeleteVcMapping_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonDeleteVcMapping.Click

        If ListViewVehicleMapping.SelectedItems.Count = 0 Then
            MsgBox("No mapping selected",
                   MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly,
                   gvMsgBoxTitle)
            Exit Sub

        End If

        Dim li As New ListViewItem
        li = ListViewVehicleMapping.SelectedItems.Item(0)
        Dim VehicleClassPk As String = li.Text
        Dim FormulaPk As String = li.SubItems(2).Text

        Dim sb As New StringBuilder

        sb.Append("DELETE FROM tblVehicleClassMapping WHERE VehicleClassId=")
        sb.Append(VehicleClassPk)
        sb.Append(" AND FormulaId=")
        sb.Append(FormulaPk)

        SqliteExecute(sb.ToString(),
                      True)

        PopulateVehicleClassMappingListView(ListViewVehicleMapping)

    End Sub

    ''' <summary>
    ''' The delete button is enabled only while a row is selected.
    ''' </summary>
    Private Sub ListViewVehicleMapping_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListViewVehicleMapping.SelectedIndexChanged

        ButtonDeleteVcMapping.Enabled = ListViewVehicleMapping.SelectedItems.Count > 0

    End Sub

    Private Sub ListViewFormula_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListViewFormula.SelectedIndexChanged

        ButtonDeleteFormula.Enabled = ListViewFormula.SelectedItems.Count > 0

    End Sub

#Region "Calculate Tab"

    ''' <summary>
    ''' Checks the filters option when the stored UseFilters value is Yes.
    ''' </summary>
    Private Sub TabPageCalculate_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TabPageCalculate.Enter

        RadioButtonUseFilters.Checked = GetParameterValue("UseFilters") = "Yes"

    End Sub

    ''' <summary>
    ''' Handles all three options; UseFilters is Yes only for the filtered-incidents choice.
    ''' </summary>
    Private Sub RadioButtonAllIncidents_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButtonAllIncidents.CheckedChanged, RadioButtonUseFilters.CheckedChanged, RadioButtonUnroutable.CheckedChanged

        If RadioButtonAllIncidents.Checked Or RadioButtonUnroutable.Checked Then
            SetParameterValue("UseFilters", "No")
        Else
            SetParameterValue("UseFilters", "Yes")
        End If

    End Sub

#End Region

    ''' <summary>
    ''' Deletes all costs and progress rows after confirmation, so the next calculation starts from
    ''' nothing and the Network tab unlocks.
    ''' </summary>
    Private Sub ButtonDeleteRouteCosts_Click(sender As Object, e As EventArgs) Handles ButtonDeleteRouteCosts.Click

        Dim recordCount As Integer = CountRecords("tblRouteCosts")

        If recordCount > 0 Then
            Dim sb As New StringBuilder
            sb.Append("OK to delete ")
            sb.Append(recordCount)
            sb.Append(" existing route costs.")
            sb.Append(vbNewLine)
            sb.Append("Do you want to continue?")
            If MsgBox(sb.ToString,
                        MsgBoxStyle.Question + MsgBoxStyle.YesNo,
                        gvMsgBoxTitle) = MsgBoxResult.No Then Exit Sub

            SqliteExecute("DELETE FROM tblRouteCosts",
                      True)


            SqliteExecute("DELETE FROM tblCalcProgress",
                      True)

        Else
            MsgBox("Database does not contains any route costs",
                   MsgBoxStyle.Information Or MsgBoxStyle.OkOnly,
                   gvMsgBoxTitle)
            Return
        End If

    End Sub


    ''' <summary>
    ''' Lists every overlay by name after the sentinel and selects the stored one. It warns when
    ''' that overlay is no longer loaded.
    ''' </summary>
    Private Sub LoadSpeedReductionOverlay(ByVal cbControl As ComboBox)

        Dim Locus As String = GetParameterValue("SpeedReductionOverlay")

        Dim SelectedLocus As Integer = -1

        cbControl.Items.Clear()
        cbControl.Items.Add(SpeedReductionNullOverlay)

        For I = 0 To sisLib.sisGetInt(sis, 4, 0, "_nOverlay&") - 1

            Dim OverlayName As String = sisLib.sisGetStr(sis, 5, I, "_name$")
            cbControl.Items.Add(OverlayName)

        Next

        For I = 0 To cbControl.Items.Count - 1
            If cbControl.Items(I).ToString = Locus Then SelectedLocus = I
        Next

        If SelectedLocus = -1 Then
            If Not Locus = "" Then
                MsgBox("Speed Reduction overlay '" + Locus + "' is not available",
                       MsgBoxStyle.Critical + MsgBoxStyle.OkOnly,
                       gvMsgBoxTitle)
            End If
        Else
            cbControl.Text = cbControl.Items(SelectedLocus).ToString
        End If

    End Sub

    Private Sub ComboBoxSpeedReductionOverlay_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBoxSpeedReductionOverlay.SelectedValueChanged

        SetParameterValue("SpeedReductionOverlay", ComboBoxSpeedReductionOverlay.SelectedItem)

    End Sub


    ''' <summary>
    ''' Saves on each change when the text is empty or numeric. Any other change raises a warning
    ''' and is not saved.
    ''' </summary>
    Private Sub TextBoxSpeedReductionPercent_TextChanged(sender As Object, e As EventArgs) Handles TextBoxSpeedReductionPercent.TextChanged

        If TextBoxSpeedReductionPercent.Text = "" Or IsNumeric(TextBoxSpeedReductionPercent.Text) = True Then
            SetParameterValue("SpeedReductionPercent", TextBoxSpeedReductionPercent.Text)
        Else
            MsgBox("Value for 'Reduce Speed by' is not valid",
                   MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly,
                   gvMsgBoxTitle)
        End If

    End Sub


    ''' <summary>
    ''' Resolves an overlay name to the index of the first overlay with exactly that name; an empty
    ''' name passes with index -1.
    ''' </summary>
    Private Function speedReductionOverlayAvailable(ByVal speedReductionOverlay As String, ByRef speedReductionOverlayNumber As Integer) As Boolean

        speedReductionOverlayNumber = -1
        If speedReductionOverlay = "" Then Return True

        For i = 0 To sisLib.sisGetInt(sis, 4, 0, "_nOverlay&") - 1

            If sisLib.sisGetStr(sis, 5, i, "_name$") = (speedReductionOverlay) Then
                speedReductionOverlayNumber = i
                Return True
            End If

        Next

        Return False

    End Function

    ''' <summary>
    ''' A negative index means no overlay was chosen and passes. Otherwise the result is True when
    ''' the overlay holds at least one area, multi-area or QZone item.
    ''' </summary>
    Private Function SpeedRestrictionOverlayHasAreas(ByVal overlayNo As Integer) As Boolean

        If overlayNo < 0 Then Return True

        sisLib.sisCreateClassTreeFilter(sis, "CwmAreaFilter", "-Item +Area +MultiArea +QZone")
        Dim numAreas As Integer = sisLib.sisScanOverlay(sis, "listSpeedReductions", overlayNo, "CwmAreaFilter", "")
        sisLib.sisEmptyList(sis, "listSpeedReductions")
        Return numAreas > 0

    End Function

#Region "Function and Formula Retrieval"

    ''' <summary>
    ''' Rebuilds tblIncidentNode and the vwRouteCosts view, then snaps every incident to a node with
    ''' the same doubling search as SnapStationOverlay. Each node used is flagged with
    ''' SnappedNode&amp; = -1 and gets one route point carrying NodeId&amp;. Finally the incident
    ''' overlay is removed.
    ''' </summary>
    Private Sub makeRoutePointOverlay(ByVal topoOverlay As Integer,
                                      ByVal maxSnapRadius As Double,
                                      ByVal SqlConnect As Data.SQLite.SQLiteConnection)

        'Make a point on each node in the network by re-snapping the incidents. This catches the incidents on two-way links.

        Dim incidentOverlayNo As Integer = sisLib.sisGetInt(sis, 4, 0, "_nOverlay&") - 1     'whatever new overlay was made by loading up the incidents

        Dim InsCmd As Data.SQLite.SQLiteCommand
        InsCmd = SqlConnect.CreateCommand

        ' Each schema step has its own Try, so a missing table or view on the first run does not
        ' stop the rest.
        Try
            InsCmd.CommandText = "DROP TABLE tblIncidentNode"
            InsCmd.ExecuteNonQuery()
        Catch ex As Exception
        End Try

        Try
            InsCmd.CommandText = "CREATE TABLE tblIncidentNode (IncidentNo TEXT, NodeId TEXT, IncidentX DOUBLE, IncidentY DOUBLE, " _
                       + "SnapX DOUBLE, SnapY DOUBLE, SnapDistance DOUBLE, PRIMARY KEY (IncidentNo));"
            InsCmd.ExecuteNonQuery()
            ' The NodeId index serves the view join and the per-node lookups in
            ' AddNodeIncidentsAsUnroutable.
            InsCmd.CommandText = "CREATE INDEX tblIncidentNodeId_idx ON tblIncidentNode (NodeId ASC)"
            InsCmd.ExecuteNonQuery()
        Catch ex As Exception
        End Try

        Try
            InsCmd.CommandText = "DROP VIEW vwRouteCosts"
            InsCmd.ExecuteNonQuery()
        Catch ex As Exception
        End Try

        Try
            ' Maps costs stored per node back to incidents, joining each incident row to the cost
            ' rows whose ToId is its node. LEFT JOIN keeps incidents that have no cost, with null
            ' cost fields.
            InsCmd.CommandText = "CREATE VIEW vwRouteCosts AS SELECT tblRouteCosts.FromId AS FromId, tblIncidentNode.IncidentNo AS ToId, " _
                        + "tblRouteCosts.FormulaId AS FormulaId, tblRouteCosts.RouteCost AS RouteCost " _
                        + "FROM tblIncidentNode LEFT JOIN tblRouteCosts ON tblIncidentNode.NodeId = tblRouteCosts.ToId"
            InsCmd.ExecuteNonQuery()
        Catch ex As Exception
        End Try

        'Loop through all the new incident points and snap each item to the nearest node
        sisLib.sisCreateClassTreeFilter(sis, "CwmNodeFilter", "-Item +Node")
        ' Nothing below runs when the incident overlay is empty.
        Dim overlaySize As Integer = sisLib.sisScanOverlay(sis, "listIncidents", incidentOverlayNo, "", "")

        If Not overlaySize = 0 Then

            Dim Trans As Data.SQLite.SQLiteTransaction
            Trans = SqlConnect.BeginTransaction(IsolationLevel.ReadCommitted)

            For I = 0 To overlaySize - 1

                sisLib.sisOpenList(sis, "listIncidents", I)
                Dim X As Double = sisLib.sisGetFlt(sis, 0, 0, "_ox#")
                Dim Y As Double = sisLib.sisGetFlt(sis, 0, 0, "_oy#")
                Dim IncidentNo As String = sisLib.sisGetInt(sis, 0, 0, "IncidentNo&")

                'Snap point using CWM snap routine on the node filter
                Dim SnapPos As String = ""
                Dim SnapRadius As Double = 20
                SnapPos = sisLib.sisSnap2D(sis, X, Y, SnapRadius, True, "LPV", "CwmNodeFilter", "")

                ' Same doubling search as for stations: 20, 40, 80 and so on, until a node is
                ' found or the radius passes maxSnapRadius.
                While SnapPos = ""
                    SnapRadius = 2 * SnapRadius
                    SnapPos = sisLib.sisSnap2D(sis, X, Y, SnapRadius, True, "LPV", "CwmNodeFilter", "")
                    If SnapRadius > maxSnapRadius Then Exit While
                End While

                'Add note to node table
                If SnapPos <> "" Then

                    Dim SnappedNodeId As String = sisLib.sisGetInt(sis, 0, 0, "_id&")

                    ' Flags the node so the SnappedNode&=-1 filter can pick it out below; only
                    ' flagged nodes get route points.
                    sisLib.sisSetInt(sis, 0, 0, "SnappedNode&", -1)
                    sisLib.sisUpdateItem(sis)


                    Dim Xp As Double = 0.0
                    Dim Yp As Double = 0.0
                    Dim Zp As Double


                    sisLib.sisSplitPos(sis, Xp, Yp, Zp, SnapPos)

                    Dim SnapDist As Double = GetDistanceBetween2Points(X, Y, Xp, Yp)

                    Try
                        InsCmd.CommandText = "INSERT INTO tblIncidentNode (IncidentNo, NodeId, IncidentX, IncidentY, " _
                                        + "SnapX, SnapY, SnapDistance) VALUES ( '" & IncidentNo & "', '" & SnappedNodeId & "', " _
                                        + X.ToString(CultureInfo.InvariantCulture) & ", " & Y.ToString(CultureInfo.InvariantCulture) & ", " _
                                        + Xp.ToString(CultureInfo.InvariantCulture) & ", " & Yp.ToString(CultureInfo.InvariantCulture) & ", " & SnapDist.ToString(CultureInfo.InvariantCulture) & ")"
                        InsCmd.ExecuteNonQuery()
                    Catch ex As Exception
                    End Try

                End If

            Next

            Trans.Commit()

            sisLib.sisEmptyList(sis, "listIncidents")

            Try
                InsCmd.CommandText = "DROP TABLE tblNodePoints"
                InsCmd.ExecuteNonQuery()
            Catch ex As Exception
            End Try

            Try
                InsCmd.CommandText = "CREATE TABLE tblNodePoints (NodeId TEXT, MidX DOUBLE, MidY DOUBLE, PRIMARY KEY (NodeId));"
                InsCmd.ExecuteNonQuery()
            Catch ex As Exception
            End Try

            ' Only nodes that received at least one incident are scanned, so route points exist
            ' only where incidents were snapped.
            sisLib.sisCreatePropertyFilter(sis, "CwmSnapped", "SnappedNode&=-1")

            sisLib.SisCombineFilter(sis, "CwmSnappedNodes", "CwmNodeFilter", "CwmSnapped", 1)

            Dim nodeCount As Integer = sisLib.sisScanOverlay(sis, "listNodes", topoOverlay, "CwmSnappedNodes", "")

            sisLib.createInternalOverlay(sis, "routePoints")

            Trans = SqlConnect.BeginTransaction(IsolationLevel.ReadCommitted)

            For j As Integer = 0 To nodeCount - 1

                sisLib.sisOpenList(sis, "listNodes", j)
                Dim nodeId As Integer = sisLib.sisGetInt(sis, 0, 0, "_id&")
                Dim X As Double = sisLib.sisGetFlt(sis, 0, 0, "_ox#")
                Dim Y As Double = sisLib.sisGetFlt(sis, 0, 0, "_oy#")

                ' Creates a point at the node's position and tags it with NodeId&, which the
                ' calculation later reads as the route target id.
                sisLib.sisCreatePoint(sis, X, Y, 0.0, "", 0, 1)

                sisLib.sisSetInt(sis, 0, 0, "NodeId&", nodeId)
                sisLib.sisUpdateItem(sis)

                Try
                    InsCmd.CommandText = "INSERT INTO tblNodePoints (NodeId, MidX, MidY) VALUES ( '" & nodeId.ToString & "', " & X.ToString & ", " & Y.ToString & ")"
                    InsCmd.ExecuteNonQuery()
                Catch ex As Exception
                End Try

            Next

            Trans.Commit()

            sisLib.sisEmptyList(sis, "listNodes")

            ' Removes the incident overlay, whose index was taken as the last overlay when this
            ' method started.
            sisLib.sisRemoveOverlay(sis, incidentOverlayNo)

        End If

    End Sub

    ''' <summary>
    ''' Returns True when the overlay schema has a column whose formula is IncidentNo&amp;, in any
    ''' letter case. The temporary schema is loaded for the scan and cleared again with an empty
    ''' name afterwards.
    ''' </summary>
    Private Function schemaContainsIncidentNo(ByVal overlayNo As Integer) As Boolean

        Dim containsOk As Boolean = False
        sisLib.sisGetOverlaySchema(sis, overlayNo, "TempSchema")
        sisLib.sisLoadSchema(sis, "TempSchema")

        For propertyNo As Integer = 0 To sisLib.sisGetInt(sis, 11, 0, "_nColumns&") - 1
            Dim propertyFormula As String = sisLib.sisGetStr(sis, 12, propertyNo, "_formula$")
            If propertyFormula.ToUpper = "INCIDENTNO&" Then
                containsOk = True
                Exit For
            End If
        Next
        sis.LoadSchema("")
        Return containsOk
    End Function

#End Region

    ''' <summary>
    ''' Does nothing when no connection exists, so it can be called before any database has been
    ''' opened.
    ''' </summary>
    Private Sub closeDb()

        If Not IsNothing(_sqliteConnection) Then
            If _sqliteConnection.State = ConnectionState.Open Then _sqliteConnection.Close()
            _sqliteConnection.Dispose()
            _sqliteConnection = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Accepts only 1 or 2, updating the field and the contents label. Any other value throws,
    ''' which ButtonOpenExisting_Click turns into an error message, and the label then stays hidden.
    ''' </summary>
    Private Sub setDatabaseVersion(version As Integer)

        LabelDatabaseContents.Visible = False
        Select Case version
            Case 1
                _databaseVersion = version
                LabelDatabaseContents.Text = "Database contains route costs only"
                LabelDatabaseContents.Visible = True
            Case 2
                _databaseVersion = version
                LabelDatabaseContents.Text = "Database contains route costs and travel distances"
                LabelDatabaseContents.Visible = True
            Case Else
                Throw New Exception($"Invalid version number: {version}")

        End Select

    End Sub

End Class
