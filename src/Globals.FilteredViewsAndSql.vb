Imports Talbenor.SIS.GisLink.Library

Partial Module Globals

    ''' <summary>
    ''' Create filtered view based on tblIncidents and tblAppliances
    ''' </summary>
    Public Function CreateFilteredView(ByVal sis As Talbenor.SIS.GisLink.Library.MapModeller, ByVal tablename As String, ByVal ViewOfCallSigns As Boolean, ByVal NameOfView As String) As String

        ' The name is "Filter" plus whatever GetViewNumber returns. A non-empty NameOfView
        ' replaces it, so a caller can rebuild a known view under the same name.
        Dim ViewName As String = "Filter" + GetViewNumber()
        If NameOfView <> "" Then
            ViewName = NameOfView
        End If
        ' The old view is dropped first because CREATE VIEW fails when the name already exists.
        ' Errors are silenced because on first use there is nothing to drop.
        Dim sql As String = "DROP VIEW " + ViewName
        ExecuteSql(sql, False)

        Dim SB As New System.Text.StringBuilder          ' The SQL.
        Dim SB_where As New System.Text.StringBuilder    ' The where clauses on the SQL.
        Dim numFilters As Integer = 0                    ' Keep track of the number of filtering criteria.

        ' Tables whose names start with TBLMO_, in any case, take the second branch. That branch
        ' joins a companion table instead of tblAppliances and tblBases. Every other table is
        ' joined to incidents, appliances, vehicle classes and incident types.
        If UCase(Left(tablename, 6)) <> "TBLMO_" Then
            'Create the View SQL
            SB.Append("CREATE VIEW ")
            SB.Append(ViewName)
            SB.Append(" AS SELECT ")
            ' With call signs the view exposes the source table's columns. Otherwise it exposes
            ' incident columns under DISTINCT, because the joins repeat an incident once per
            ' matching source row and DISTINCT folds those repeats into one row.
            If ViewOfCallSigns Then
                SB.Append(tablename)
            Else
                SB.Append("DISTINCT tblIncidents")
            End If

            ' The call-sign view selects only the source table's own columns. So when life risk is
            ' supported, the incident type and life risk columns are added from tblIncidents. The
            ' incident view already has them through tblIncidents.*.
            If gvCompatHasLifeRisk And ViewOfCallSigns Then
                SB.Append(".*, tblIncidents.IncidentTypeOriginal, tblIncidents.LifeRiskCategory FROM (((((")
            Else
                ' The five opening parentheses are fixed, so every data model branch below must
                ' emit exactly five closing ones. Access SQL needs each join after the first
                ' wrapped in its own pair.
                SB.Append(".* FROM (((((")
            End If
            SB.Append(tablename)
            SB.Append(" INNER JOIN tblIncidents ON ")
            SB.Append(tablename)
            SB.Append(".IncidentNo = tblIncidents.IncidentNo) ")
            Select Case gvDataModel.ToUpper
                Case "WMFS"
                    SB.Append(" INNER JOIN tblBases ON tblIncidents.OwningStation = tblBases.BaseId) INNER JOIN tblAppliances ON ")
                Case "CLEVELAND"
                    ' With no tblBases join, the lone ")" still closes the second parenthesis, so
                    ' the total stays at five.
                    SB.Append(" ) INNER JOIN tblAppliances ON ")
                Case "GENERIC"
                    If IncidentsHaveOwningStations() Then
                        SB.Append(" INNER JOIN tblBases ON tblIncidents.OwningStation = tblBases.BaseId) INNER JOIN tblAppliances ON ")
                    Else
                        SB.Append(" ) INNER JOIN tblAppliances ON ")
                    End If
                ' An unrecognised model shows a message and appends no join text here, yet the
                ' statement is still built and run below.
                Case Else
                    'Message
                    MsgBox("Unrecognised data model: " & gvDataModel, MsgBoxStyle.Critical, gvMsgBoxTitle)
            End Select
            ' For WMFS the remaining closes come after tblAppliances, tblVehicleClasses and
            ' tblIncidentTypeOriginal. That leaves the tblIncidentTypeActual join outermost, with
            ' no closing parenthesis.
            SB.Append(tablename)
            Select Case gvDataModel.ToUpper
                Case "WMFS"
                    SB.Append(".VehicleId = tblAppliances.VehicleId) INNER JOIN tblVehicleClasses ON tblAppliances.VehicleClass = tblVehicleClasses.VehicleClassPk) INNER JOIN tblIncidentTypeOriginal ON tblIncidents.IncidentTypeOriginal = tblIncidentTypeOriginal.IncidentType) INNER JOIN tblIncidentTypeActual ON tblIncidents.IncidentTypeActual = tblIncidentTypeActual.IncidentType ")
                Case "CLEVELAND"
                    ' Without tblIncidentTypeActual, the chain ends on the close of the
                    ' tblIncidentTypeOriginal join, which is still the fifth closing parenthesis.
                    SB.Append(".VehicleId = tblAppliances.VehicleId) INNER JOIN tblVehicleClasses ON tblAppliances.VehicleClass = tblVehicleClasses.VehicleClassPk) INNER JOIN tblIncidentTypeOriginal ON tblIncidents.IncidentTypeOriginal = tblIncidentTypeOriginal.IncidentType) ")
                Case "GENERIC"
                    ' tblIncidentTypeActual is joined only when the compatibility flag is set. The
                    ' actual-type filter below refers to that table, so it relies on this join.
                    If gvCompatHasIncidentTypeActual Then
                        SB.Append(".VehicleId = tblAppliances.VehicleId) INNER JOIN tblVehicleClasses ON tblAppliances.VehicleClass = tblVehicleClasses.VehicleClassPk) INNER JOIN tblIncidentTypeOriginal ON tblIncidents.IncidentTypeOriginal = tblIncidentTypeOriginal.IncidentType) INNER JOIN tblIncidentTypeActual ON tblIncidents.IncidentTypeActual = tblIncidentTypeActual.IncidentType ")
                    Else
                        SB.Append(".VehicleId = tblAppliances.VehicleId) INNER JOIN tblVehicleClasses ON tblAppliances.VehicleClass = tblVehicleClasses.VehicleClassPk) INNER JOIN tblIncidentTypeOriginal ON tblIncidents.IncidentTypeOriginal = tblIncidentTypeOriginal.IncidentType)  ")
                    End If
                Case Else
                    'Message
                    MsgBox("Unrecognised data model: " & gvDataModel, MsgBoxStyle.Critical, gvMsgBoxTitle)
            End Select

            'Work out any filtering criteria.
            If sisLib.sisGetProfileStr(sis, "WorkloadModeller::Filters::ApplyFilterIncidentActual$", "No") = "Yes" AndAlso _
           sisLib.sisGetProfileStr(sis, "WorkloadModeller::Filters::FilterIncidentActual$", "") <> "" Then
                ' This is always the first filter that can be added, so it needs no " AND "
                ' prefix. Each later filter adds one only when numFilters exceeds 1 after its own
                ' increment. For example, it goes 0 to 1 here and 1 to 2 at the next filter.
                numFilters += 1
                ' Both the apply flag and a non-empty list are required. An empty list skips the
                ' filter even when the flag is "Yes", so no empty IN ( ) is written.
                SB_where.Append("tblIncidentTypeActual.IncidentType IN ( ")
                SB_where.Append(ConvertToQuotedElements(sisLib.sisGetProfileStr(sis, "WorkloadModeller::Filters::FilterIncidentActual$", "")))
                SB_where.Append(") ")
            End If
            If sisLib.sisGetProfileStr(sis, "WorkloadModeller::Filters::ApplyFilterIncidentOriginal$", "No") = "Yes" AndAlso _
            sisLib.sisGetProfileStr(sis, "WorkloadModeller::Filters::FilterIncidentOriginal$", "") <> "" Then
                numFilters += 1
                If numFilters > 1 Then
                    SB_where.Append(" AND ")
                End If
                SB_where.Append("tblIncidentTypeOriginal.IncidentType IN ( ")
                SB_where.Append(ConvertToQuotedElements(sisLib.sisGetProfileStr(sis, "WorkloadModeller::Filters::FilterIncidentOriginal$", "")))
                SB_where.Append(") ")
            End If
            If sisLib.sisGetProfileStr(sis, "WorkloadModeller::Filters::ApplyFlterStationOwningIncident$", "No") = "Yes" AndAlso _
            sisLib.sisGetProfileStr(sis, "WorkloadModeller::Filters::FilterStationOwningIncident$", "") <> "" Then
                numFilters += 1
                If numFilters > 1 Then
                    SB_where.Append(" AND ")
                End If
                ' This refers to tblBases, which this branch joins only for WMFS, and for GENERIC
                ' when incidents have owning stations.
                SB_where.Append("tblBases.BaseId IN ( ")
                SB_where.Append(ConvertToQuotedElements(sisLib.sisGetProfileStr(sis, "WorkloadModeller::Filters::FilterStationOwningIncident$", "")))
                SB_where.Append(") ")
            End If
            If sisLib.sisGetProfileStr(sis, "WorkloadModeller::Filters::ApplyFilterVehicle$", "No") = "Yes" AndAlso _
            sisLib.sisGetProfileStr(sis, "WorkloadModeller::Filters::FilterVehicle$", "") <> "" Then
                numFilters += 1
                If numFilters > 1 Then
                    SB_where.Append(" AND ")
                End If
                ' The vehicle filter matches the class name column VehicleClass, not the
                ' VehicleClassPk key used in the join.
                SB_where.Append("tblVehicleClasses.VehicleClass IN ( ")
                SB_where.Append(ConvertToQuotedElements(sisLib.sisGetProfileStr(sis, "WorkloadModeller::Filters::FilterVehicle$", "")))
                SB_where.Append(") ")
            End If
            ' Both date flags give BETWEEN on-after AND before. Only on-after gives >=, only
            ' before gives <, and neither adds nothing. The dates are appended verbatim from the
            ' profile with no quoting, so they must already be literals the database accepts.
            If sisLib.sisGetProfileStr(sis, "WorkloadModeller::Filters::ApplyFilterDateOnAfter$", "No") = "Yes" Then
                If sisLib.sisGetProfileStr(sis, "WorkloadModeller::Filters::ApplyFilterDateBefore$", "No") = "Yes" Then
                    numFilters += 1
                    If numFilters > 1 Then
                        SB_where.Append(" AND ")
                    End If
                    ' BETWEEN includes its upper bound, whereas the before-only case below uses a
                    ' strict <.
                    SB_where.Append("tblIncidents.Start BETWEEN ")
                    SB_where.Append(sisLib.sisGetProfileStr(sis, "WorkloadModeller::Filters::FilterDateOnAfter$", ""))
                    SB_where.Append(" AND ")
                    SB_where.Append(sisLib.sisGetProfileStr(sis, "WorkloadModeller::Filters::FilterDateBefore$", ""))
                Else
                    numFilters += 1
                    If numFilters > 1 Then
                        SB_where.Append(" AND ")
                    End If
                    SB_where.Append("tblIncidents.Start >= ")
                    SB_where.Append(sisLib.sisGetProfileStr(sis, "WorkloadModeller::Filters::FilterDateOnAfter$", ""))
                End If
            ElseIf sisLib.sisGetProfileStr(sis, "WorkloadModeller::Filters::ApplyFilterDateBefore$", "No") = "Yes" Then
                numFilters += 1
                If numFilters > 1 Then
                    SB_where.Append(" AND ")
                End If
                SB_where.Append("tblIncidents.Start < ")
                SB_where.Append(sisLib.sisGetProfileStr(sis, "WorkloadModeller::Filters::FilterDateBefore$", ""))
            End If
            If sisLib.sisGetProfileStr(sis, "WorkloadModeller::Filters::ApplyFilterSpatial$", "No") = "Yes" Then
                numFilters += 1
                If numFilters > 1 Then
                    SB_where.Append(" AND ")
                End If
                ' This keeps only incidents whose SpatiallyIncluded column equals -1.
                SB_where.Append("tblIncidents.SpatiallyIncluded = -1")
            End If

            If sisLib.sisGetProfileStr(sis, "WorkloadModeller::Filters::ApplyFilterLifeRisk$", "No") = "Yes" Then
                Dim LRs As String = sisLib.sisGetProfileStr(sis, "WorkloadModeller::Filters::FilterLifeRisk$", "")
                If LRs <> "" Then
                    ' InStr with text comparison finds the marker anywhere in the list, ignoring
                    ' case. So a list that mixes real categories with the marker also asks for
                    ' blank categories.
                    Dim WantNotSuppliedValue As Boolean = InStr(LRs, gvNotALifeRiskText, CompareMethod.Text) <> 0
                    numFilters += 1
                    If numFilters > 1 Then
                        SB_where.Append(" AND ")
                    End If
                    ' The whole life-risk test is wrapped in parentheses so its inner OR cannot
                    ' pair with the surrounding AND terms.
                    SB_where.Append("(")
                    ' A list holding only the marker yields "( tblIncidents.LifeRiskCategory IS
                    ' NULL OR tblIncidents.LifeRiskCategory ='') ". Categories plus the marker
                    ' yield the IN clause, then " OR ", then the same null/blank test, all inside
                    ' one pair of parentheses.
                    If gvNotALifeRiskText <> LRs Then
                        'If <not a life risk> all by itself, we're only looking for null/blanks 
                        SB_where.Append("tblIncidents.LifeRiskCategory IN ( ")
                        ' The marker is passed as the value to ignore when the list is quoted for
                        ' IN.
                        SB_where.Append(ConvertToQuotedElementsIgnoring(LRs, gvNotALifeRiskText))
                        SB_where.Append(") ")
                    End If
                    If WantNotSuppliedValue Then
                        ' " OR " is needed only when the IN clause was written, which is when the
                        ' list holds more than the bare marker.
                        If gvNotALifeRiskText <> LRs Then SB_where.Append(" OR ")
                        SB_where.Append(" tblIncidents.LifeRiskCategory IS NULL OR tblIncidents.LifeRiskCategory =''")
                    End If
                    SB_where.Append(") ")
                End If
            End If
        Else
            Dim tableMixed As String = tablename
            ' Mid used as a statement overwrites the fifth character in place. With a TBLMO_
            ' prefix that character is the O, so "tblMO_Calls" becomes the companion
            ' "tblMR_Calls".
            Mid(tableMixed, 5, 1) = "R"
            'Create the View SQL
            SB.Append("CREATE VIEW ")
            SB.Append(ViewName)
            SB.Append(" AS SELECT ")
            If ViewOfCallSigns Then
                SB.Append(tablename)
            Else
                SB.Append("DISTINCT tblIncidents")
            End If
            ' There are four opening parentheses here. They are closed after the companion join,
            ' the tblIncidents join, the tblIncidentTypeOriginal join, and either the
            ' tblIncidentTypeActual join or a lone ")". That leaves the tblVehicleClasses join
            ' outermost.
            SB.Append(".* FROM ((((")
            SB.Append(tablename)
            SB.Append(" INNER JOIN ")
            ' The companion table is joined on VehicleId. Below, it also supplies the VehicleClass
            ' and BaseId columns used in place of tblAppliances and tblBases.
            SB.Append(tableMixed)
            SB.Append(" ON ")
            SB.Append(tablename)
            SB.Append(".VehicleId = ")
            SB.Append(tableMixed)
            SB.Append(".VehicleId) INNER JOIN tblIncidents ON ")
            SB.Append(tablename)
            Select Case gvDataModel.ToUpper
                Case "WMFS"
                    SB.Append(".IncidentNo = tblIncidents.IncidentNo) INNER JOIN tblIncidentTypeOriginal ON tblIncidents.IncidentTypeOriginal = tblIncidentTypeOriginal.IncidentType) INNER JOIN tblIncidentTypeActual ON tblIncidents.IncidentTypeActual = tblIncidentTypeActual.IncidentType) INNER JOIN tblVehicleClasses ON ")
                Case "CLEVELAND"
                    ' Without tblIncidentTypeActual, the extra ") " keeps the count of closing
                    ' parentheses at four.
                    SB.Append(".IncidentNo = tblIncidents.IncidentNo) INNER JOIN tblIncidentTypeOriginal ON tblIncidents.IncidentTypeOriginal = tblIncidentTypeOriginal.IncidentType) ) INNER JOIN tblVehicleClasses ON ")
                Case "GENERIC"
                    If gvCompatHasIncidentTypeActual Then
                        SB.Append(".IncidentNo = tblIncidents.IncidentNo) INNER JOIN tblIncidentTypeOriginal ON tblIncidents.IncidentTypeOriginal = tblIncidentTypeOriginal.IncidentType) INNER JOIN tblIncidentTypeActual ON tblIncidents.IncidentTypeActual = tblIncidentTypeActual.IncidentType) INNER JOIN tblVehicleClasses ON ")
                    Else
                        SB.Append(".IncidentNo = tblIncidents.IncidentNo) INNER JOIN tblIncidentTypeOriginal ON tblIncidents.IncidentTypeOriginal = tblIncidentTypeOriginal.IncidentType) ) INNER JOIN tblVehicleClasses ON ")
                    End If
                Case Else
                    'Message Box
                    MsgBox("Unrecognised data model: " & gvDataModel, MsgBoxStyle.Critical, gvMsgBoxTitle)
            End Select

            ' The vehicle class join is keyed on the companion table's VehicleClass, so this
            ' branch needs no tblAppliances.
            SB.Append(tableMixed)
            SB.Append(".VehicleClass = tblVehicleClasses.VehicleClassPk")
            'Work out any filtering criteria.
            If sisLib.sisGetProfileStr(sis, "WorkloadModeller::Filters::ApplyFilterIncidentActual$", "No") = "Yes" AndAlso _
            sisLib.sisGetProfileStr(sis, "WorkloadModeller::Filters::FilterIncidentActual$", "") <> "" Then
                ' The filters follow the first branch's rules and order, with two exceptions. The
                ' station filter uses the companion's BaseId, and the life-risk filter reads the
                ' source table's LifeRiskCategory.
                numFilters += 1
                SB_where.Append("tblIncidentTypeActual.IncidentType IN ( ")
                SB_where.Append(ConvertToQuotedElements(sisLib.sisGetProfileStr(sis, "WorkloadModeller::Filters::FilterIncidentActual$", "")))
                SB_where.Append(") ")
            End If
            If sisLib.sisGetProfileStr(sis, "WorkloadModeller::Filters::ApplyFilterIncidentOriginal$", "No") = "Yes" AndAlso _
            sisLib.sisGetProfileStr(sis, "WorkloadModeller::Filters::FilterIncidentOriginal$", "") <> "" Then
                numFilters += 1
                If numFilters > 1 Then
                    SB_where.Append(" AND ")
                End If
                SB_where.Append("tblIncidentTypeOriginal.IncidentType IN ( ")
                SB_where.Append(ConvertToQuotedElements(sisLib.sisGetProfileStr(sis, "WorkloadModeller::Filters::FilterIncidentOriginal$", "")))
                SB_where.Append(") ")
            End If
            If sisLib.sisGetProfileStr(sis, "WorkloadModeller::Filters::ApplyFlterStationOwningIncident$", "No") = "Yes" AndAlso _
            sisLib.sisGetProfileStr(sis, "WorkloadModeller::Filters::FilterStationOwningIncident$", "") <> "" Then
                numFilters += 1
                If numFilters > 1 Then
                    SB_where.Append(" AND ")
                End If
                ' The station filter is written against the companion's BaseId because tblBases is
                ' not joined in this branch.
                SB_where.Append(tableMixed)
                SB_where.Append(".BaseId IN ( ")
                SB_where.Append(ConvertToQuotedElements(sisLib.sisGetProfileStr(sis, "WorkloadModeller::Filters::FilterStationOwningIncident$", "")))
                SB_where.Append(") ")
            End If
            If sisLib.sisGetProfileStr(sis, "WorkloadModeller::Filters::ApplyFilterVehicle$", "No") = "Yes" AndAlso _
            sisLib.sisGetProfileStr(sis, "WorkloadModeller::Filters::FilterVehicle$", "") <> "" Then
                numFilters += 1
                If numFilters > 1 Then
                    SB_where.Append(" AND ")
                End If
                SB_where.Append("tblVehicleClasses.VehicleClass IN ( ")
                SB_where.Append(ConvertToQuotedElements(sisLib.sisGetProfileStr(sis, "WorkloadModeller::Filters::FilterVehicle$", "")))
                SB_where.Append(") ")
            End If
            If sisLib.sisGetProfileStr(sis, "WorkloadModeller::Filters::ApplyFilterDateOnAfter$", "No") = "Yes" Then
                If sisLib.sisGetProfileStr(sis, "WorkloadModeller::Filters::ApplyFilterDateBefore$", "No") = "Yes" Then
                    numFilters += 1
                    If numFilters > 1 Then
                        SB_where.Append(" AND ")
                    End If
                    SB_where.Append("tblIncidents.Start BETWEEN ")
                    SB_where.Append(sisLib.sisGetProfileStr(sis, "WorkloadModeller::Filters::FilterDateOnAfter$", ""))
                    SB_where.Append(" AND ")
                    SB_where.Append(sisLib.sisGetProfileStr(sis, "WorkloadModeller::Filters::FilterDateBefore$", ""))
                Else
                    numFilters += 1
                    If numFilters > 1 Then
                        SB_where.Append(" AND ")
                    End If
                    SB_where.Append("tblIncidents.Start >= ")
                    SB_where.Append(sisLib.sisGetProfileStr(sis, "WorkloadModeller::Filters::FilterDateOnAfter$", ""))
                End If
            ElseIf sisLib.sisGetProfileStr(sis, "WorkloadModeller::Filters::ApplyFilterDateBefore$", "No") = "Yes" Then
                numFilters += 1
                If numFilters > 1 Then
                    SB_where.Append(" AND ")
                End If
                SB_where.Append("tblIncidents.Start < ")
                SB_where.Append(sisLib.sisGetProfileStr(sis, "WorkloadModeller::Filters::FilterDateBefore$", ""))
            End If
            If sisLib.sisGetProfileStr(sis, "WorkloadModeller::Filters::ApplyFilterSpatial$", "No") = "Yes" Then
                numFilters += 1
                If numFilters > 1 Then
                    SB_where.Append(" AND ")
                End If
                SB_where.Append("tblIncidents.SpatiallyIncluded = -1")
            End If

            If sisLib.sisGetProfileStr(sis, "WorkloadModeller::Filters::ApplyFilterLifeRisk$", "No") = "Yes" Then
                Dim LRs As String = sisLib.sisGetProfileStr(sis, "WorkloadModeller::Filters::FilterLifeRisk$", "")
                If LRs <> "" Then
                    Dim WantNotSuppliedValue As Boolean = InStr(LRs, gvNotALifeRiskText, CompareMethod.Text) <> 0
                    numFilters += 1
                    If numFilters > 1 Then
                        SB_where.Append(" AND ")
                    End If
                    SB_where.Append("(")
                    If gvNotALifeRiskText <> LRs Then
                        ' Here the life-risk category comes from the source table rather than
                        ' tblIncidents. The IN, OR and null/blank rules match the first branch.
                        SB_where.Append(tablename)
                        SB_where.Append(".LifeRiskCategory IN ( ")
                        SB_where.Append(ConvertToQuotedElementsIgnoring(LRs, gvNotALifeRiskText))
                        SB_where.Append(") ")
                    End If
                    If WantNotSuppliedValue Then
                        If gvNotALifeRiskText <> LRs Then SB_where.Append(" OR ")
                        SB_where.Append(tablename)
                        SB_where.Append(".LifeRiskCategory IS NULL OR ")
                        SB_where.Append(tablename)
                        SB_where.Append(".LifeRiskCategory =''")
                    End If
                    SB_where.Append(") ")
                End If
            End If
        End If


        ' WHERE is appended only when at least one filter was written. With none set, the view
        ' holds every joined row.
        If numFilters > 0 Then
            SB.Append(" WHERE ")
            SB.Append(SB_where.ToString)
        End If

        'Execute the view SQL.
        If ExecuteSql(SB.ToString, True) Then
            ' The view's name is returned only when CREATE VIEW ran without error. An empty string
            ' tells the caller no view was built, and the error has already been shown.
            Return ViewName
        Else
            Return ""
        End If

    End Function

    ''' <summary> Invoke Sql in the context of the MDB.
    ''' Any error is output immediately as a msgbox.  Can't cope with multiple statements. If you want to do rollbacks, etc etc, consider doing them on the Mdb and then the data will probably get flushed into
    ''' the database automatically if you're using the existing connection
    ''' </summary>
    ''' <param name="sql">The sql to invoke</param>
    ''' <param name="OutputAnyErrorMessage">If true, then any message popup immediately</param>
    ''' <returns>True if it worked (and didn't output an error)</returns>
    Public Function ExecuteSql(ByVal sql As String, Optional ByVal OutputAnyErrorMessage As Boolean = True, Optional ByRef rowsAffected As Integer = 0) As Boolean
        ' The statement is written to the audit file before it runs, so statements that fail are
        ' logged too.
        If WriteSqlToAuditFile Then AuditFileWrite(sql, False)

        ' The shared connection is created lazily, opened if closed, and left open for later
        ' calls. Each query helper in this module repeats this setup.
        If gvAccessCn Is Nothing Then gvAccessCn = New OleDb.OleDbConnection
        If gvAccessCn.State = ConnectionState.Closed Then
            gvAccessCn.ConnectionString = AccessConString
            ' Open sits outside the Try, so a connection failure propagates to the caller instead
            ' of returning False.
            gvAccessCn.Open()
        End If

        Try
            Dim ocmd As New OleDb.OleDbCommand(sql, gvAccessCn)
            ' rowsAffected is ByRef, so a caller passing a variable receives the ExecuteNonQuery
            ' count. Callers that omit it just get the default.
            rowsAffected = ocmd.ExecuteNonQuery()
            Return True

        Catch ex As Exception
            ' Any exception becomes False. With OutputAnyErrorMessage False the failure is silent,
            ' which the DROP VIEW in CreateFilteredView relies on.
            If OutputAnyErrorMessage Then MsgBox("Error executing " & sql & vbNewLine & ex.Message, MsgBoxStyle.Critical, gvMsgBoxTitle)
            Return False
        End Try

    End Function

    ''' <summary> Not a million miles from ExecuteSql (and shares the simple issues with the function above in terms of how it works) but this variant begins a transaction before running the sql
    ''' </summary>
    ''' <param name="sql">The sql to invoke</param>
    ''' <param name="OutputAnyErrorMessage">If true, then any message popup immediately</param>
    ''' <returns>True if it worked (and didn't output an error)</returns>
    Public Function ExecuteSqlInTransaction(ByVal sql As String, ByVal OutputAnyErrorMessage As Boolean, Optional ByRef rowsAffected As Integer = 0) As Boolean
        If WriteSqlToAuditFile Then AuditFileWrite(sql, False)
        If gvAccessCn Is Nothing Then gvAccessCn = New OleDb.OleDbConnection
        If gvAccessCn.State = ConnectionState.Closed Then
            gvAccessCn.ConnectionString = AccessConString
            gvAccessCn.Open()
        End If

        ' The transaction is begun on the shared connection. OleDb requires a command on a
        ' connection with a pending transaction to have that transaction assigned, hence the
        ' assignment below.
        Dim tx As OleDb.OleDbTransaction = gvAccessCn.BeginTransaction
        Try
            Dim ocmd As New OleDb.OleDbCommand(sql, gvAccessCn)
            ocmd.Transaction = tx
            rowsAffected = ocmd.ExecuteNonQuery()
            ' Commit is inside the Try, so a failed commit is also rolled back and reported as
            ' False.
            tx.Commit()
            Return True
        Catch ex As Exception
            If OutputAnyErrorMessage Then MsgBox("Error executing " & sql & vbNewLine & ex.Message, MsgBoxStyle.Critical, gvMsgBoxTitle)
            ' Rolling back undoes the statement's work, so a False result means none of it was
            ' applied.
            tx.Rollback()
            Return False
        End Try


    End Function

    ''' <summary>
    ''' Get the list of checked items in a listview checkbox and put them into an arraylist
    ''' </summary>
    Public Sub GetCheckedItems(ByVal al As ArrayList, ByVal lv As ListView)
        ' The list is cleared first so it holds only the texts of the currently checked items, in
        ' the list view's checked-item order.
        al.Clear()
        For Each lvi As ListViewItem In lv.CheckedItems
            al.Add(lvi.Text)
        Next
    End Sub

    ''' <summary>
    ''' Join the non-empty items of the arraylist into a comma-separated string
    ''' </summary>
    Public Function PutItemsIntoString(ByVal al As ArrayList) As String
        Dim st As String = ""
        Dim item As String
        Dim SB As New System.Text.StringBuilder
        Dim numItems As Integer = 0
        ' Entries are read as strings, and empty ones are skipped without adding a separator. So
        ' {"A", "", "B"} gives "A, B", and a list of only empty entries gives "".
        For Each item In al
            If item <> "" Then
                numItems += 1
                If numItems > 1 Then
                    ' The ", " separator matches the Split delimiter in PutItemsIntoArrayList, so
                    ' a string built here splits back into the same non-empty items.
                    SB.Append(", ")
                End If
                SB.Append(item)
            End If
        Next
        If numItems > 0 Then
            st = SB.ToString
        End If
        Return st
    End Function

    ''' <summary>
    ''' Take the given SQL and output the results into the given list view
    ''' Useful for populating boxes
    ''' </summary>
    ''' <param name="cbl">The listview</param>
    ''' <param name="SQL">The SQL to populate it</param>
    Public Sub PopulateCbList(ByVal cbl As ListView, ByVal SQL As String)
        ' The list is cleared before querying, so a failed query leaves the list view empty after
        ' the message.
        cbl.Items.Clear()
        If gvAccessCn Is Nothing Then gvAccessCn = New OleDb.OleDbConnection
        If gvAccessCn.State = ConnectionState.Closed Then
            gvAccessCn.ConnectionString = AccessConString
            gvAccessCn.Open()
        End If

        Dim ocmd As New OleDb.OleDbCommand(SQL, gvAccessCn)
        Dim tmpReader As OleDb.OleDbDataReader

        Try
            tmpReader = ocmd.ExecuteReader()
        Catch ex As Exception
            MsgBox("Error executing " & SQL & vbNewLine & ex.Message, MsgBoxStyle.Critical, gvMsgBoxTitle)
            Exit Sub
        End Try

        If tmpReader.HasRows Then
            Do While tmpReader.Read = True
                Dim lvi As New ListViewItem
                ' The first column becomes the item text and each further column becomes a subitem
                ' in column order. The list view's columns therefore follow the SELECT's column
                ' order.
                lvi.Text = tmpReader.Item(0).ToString
                Dim j As Integer
                If tmpReader.FieldCount > 1 Then
                    For j = 1 To tmpReader.FieldCount - 1
                        Dim NextSubitem As String = ""
                        If IsDBNull(tmpReader.Item(j).ToString) Then
                            NextSubitem = ""
                        Else
                            ' ToString turns a database null into an empty string, so null columns
                            ' show as blank subitems.
                            NextSubitem = tmpReader.Item(j).ToString
                        End If
                        lvi.SubItems.Add(NextSubitem)
                    Next
                End If
                cbl.Items.Add(lvi)
            Loop
        End If

        ' The reader is closed and the command disposed, but the shared connection stays open for
        ' later calls.
        tmpReader.Close()
        ocmd.Dispose()
    End Sub

    ''' <summary>
    ''' Take the given SQL and output the results into the given combo box
    ''' Useful for populating boxes
    ''' </summary>
    ''' <param name="cbl">The combobox</param>
    ''' <param name="SQL">The SQL to populate it</param>
    Public Sub PopulateComboBoxList(ByVal cbl As ComboBox, ByVal SQL As String)
        ' As with the list view, the box is cleared before the query, so a failed query leaves it
        ' empty.
        cbl.Items.Clear()
        If gvAccessCn Is Nothing Then gvAccessCn = New OleDb.OleDbConnection
        If gvAccessCn.State = ConnectionState.Closed Then
            gvAccessCn.ConnectionString = AccessConString
            gvAccessCn.Open()
        End If

        Dim ocmd As New OleDb.OleDbCommand(SQL, gvAccessCn)
        Dim tmpReader As OleDb.OleDbDataReader

        Try
            tmpReader = ocmd.ExecuteReader()
        Catch ex As Exception
            MsgBox("Error executing " & SQL & vbNewLine & ex.Message, MsgBoxStyle.Critical, gvMsgBoxTitle)
            Exit Sub
        End Try

        If tmpReader.HasRows Then
            Do While tmpReader.Read = True
                Dim st As String = ""
                st = tmpReader.Item(0).ToString
                ' Only the first column is used. Empty values, including nulls that ToString turns
                ' into "", are not added, so the box never shows a blank entry.
                If st <> "" Then
                    cbl.Items.Add(st)
                End If
            Loop
        End If

        tmpReader.Close()
        ocmd.Dispose()
    End Sub

    ''' <summary>
    ''' Take the comma-delimited string and work out which items are in it.
    ''' </summary>
    Public Sub PutItemsIntoArrayList(ByVal strEntities As String, ByVal al As ArrayList)
        ' The string is split on the two-character ", " delimiter. An empty string yields one
        ' empty entry, and "A,B" with no space stays a single entry "A,B".
        Dim astr() As String = Split(strEntities, ", ")
        Dim MaxU As Integer = astr.GetUpperBound(0)
        al.Clear()
        Dim i As Integer
        ' GetUpperBound(0) is the last index, so every piece is copied, empty ones included.
        For i = 0 To MaxU
            al.Add(astr(i))
        Next
    End Sub

    ''' <summary>
    ''' Work out which items should be checked from the string's information
    ''' </summary>
    Public Sub CheckItemsInList(ByVal lv As ListView, ByVal strEntries As String)
        Dim al As New ArrayList
        PutItemsIntoArrayList(strEntries, al)
        Dim item As String
        For Each item In al
            ' Matching ignores case by upper-casing both sides. Every list view item whose text
            ' matches is checked, duplicates included.
            Dim itemUpper As String = UCase(item)
            For Each lvi As ListViewItem In lv.Items
                If itemUpper = UCase(lvi.Text) Then
                    ' Items are only ever checked here, never unchecked, so items already checked
                    ' stay checked. A caller wanting an exact state must clear the checks first.
                    lvi.Checked = True
                End If
            Next
        Next
    End Sub

End Module
