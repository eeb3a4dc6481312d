Option Strict On
Imports System.Data.OleDb
Imports System.Text.RegularExpressions

''' <summary>
''' A named set of rule elements, each giving an appliance class and count for an incident type,
''' property type and named period. It can be stored in the database, edited in a grid, and
''' matched against an incident.
''' </summary>
Public Class DeploymentRule
  ''' <summary>
  ''' -1 means the set has no database row: the name was never found, or the insert failed.
  ''' </summary>
  Private _key As Integer = -1
  Private _name As String = ""
  Private _comment As String = ""
  Private _elements As List(Of DeploymentRuleElement)
  Private _param1 As String = ""
  ''' <summary>
  ''' Stays Nothing until namedPeriodList is set. incidentResponse throws once a property type
  ''' matches unless this is set, while TestCoverage fills in an empty one.
  ''' </summary>
  Private _namedPeriods As namedPeriods = Nothing

  ''' <summary>
  ''' A blank name gives an empty set. The grid is filled only when both the header and its
  ''' elements load, so a failed load leaves the grid as it was.
  ''' </summary>
  Public Sub New(Optional name As String = "", Optional dgv As DataGridView = Nothing)
    _elements = New List(Of DeploymentRuleElement)
    _name = name
    If Not String.IsNullOrWhiteSpace(name) Then
      If _load(_name) Then
        If Not IsNothing(dgv) Then _loadElementsIntoGrid(dgv)
      End If
    End If
  End Sub

  Private Function _load(name As String) As Boolean
    If _getKeyAndCommentFromDatabase(name) = False Then Return False
    Return _getElementsFromDatabase()
  End Function

  Private Function _getKeyAndCommentFromDatabase(name As String) As Boolean
    Dim rowData = readSingleRecordFromDatabase("tblDeploymentRules",
                                               "entPK, entName, entComment, entParam1",
                                               String.Format("entName='{0}'", name.Replace("'", "''")), True)
    If rowData.Count > 0 Then
      ' fetch the values  
      _key = CInt(rowData(0))
      _name = rowData(1)
      ' Null columns arrive as the text "NULL" and are kept as empty strings.
      If rowData(2) <> "NULL" Then
        _comment = rowData(2)
      Else
        _comment = ""
      End If
      If rowData(3) <> "NULL" Then
        _param1 = rowData(3)
      Else
        _param1 = ""
      End If
      Return True
    Else
      Return False
    End If
  End Function
  Private Function _getElementsFromDatabase() As Boolean
    ' Ordering by pk keeps elements in the order they were saved, which is the order of the grid
    ' rows and the order attendances are built.
    Dim sqlStr As String =
        "SELECT incidentType, propertyType, namedPeriod, applianceClass, numAppliances " _
      & "FROM tblDeploymentRuleElements " _
      & "WHERE entPK = " & _key & " " _
      & "ORDER BY pk"
    ' ensure access database connection is ready for use
    If gvAccessCn Is Nothing Then gvAccessCn = New OleDbConnection
    ' The shared connection is opened only when closed and is left open afterwards. TestCoverage
    ' relies on it already being open.
    If gvAccessCn.State = ConnectionState.Closed Then
      gvAccessCn.ConnectionString = AccessConString
      gvAccessCn.Open()
    End If
    Dim cmd As OleDbCommand
    Dim rdr As OleDbDataReader
    Try
      cmd = New OleDbCommand(sqlStr, gvAccessCn)
      rdr = cmd.ExecuteReader
      ' fetch the values
      If rdr.HasRows Then
        ' collect the values
        While rdr.Read
          Dim dru = New DeploymentRuleElement(rdr)
          _elements.Add(dru)
        End While
      End If
    Catch ex As Exception
      If rdr IsNot Nothing Then rdr.Close()
      If cmd IsNot Nothing Then cmd.Dispose()
      MsgBox("Error reading tblDeploymentRuleElements " & vbNewLine & ex.Message,
             MsgBoxStyle.Critical, gvMsgBoxTitle)
      Return False
    End Try
    ' Close reader and command
    rdr.Close()
    cmd.Dispose()
    Return True
  End Function
  Private Sub _loadElementsIntoGrid(dgv As DataGridView)
    dgv.Rows.Clear()
    Dim newRow As DataGridViewRow
    Dim rowno As Integer
    For Each det As DeploymentRuleElement In _elements
      newRow = New DataGridViewRow
      dgv.Rows.Add(newRow)
      ' The grid keeps an empty new-row at the end, so the row just added is second from last.
      ' If adding rows were disabled on the grid, this index would be off by one.
      rowno = dgv.Rows.Count - 2
      dgv.Rows(rowno).Cells("cbIncidentType").Value = det.incidentType
      dgv.Rows(rowno).Cells("cbPropertyType").Value = det.propertyType
      dgv.Rows(rowno).Cells("cbNamedPeriod").Value = det.namedPeriod
      dgv.Rows(rowno).Cells("cbApplianceClass").Value = det.applianceClass
      dgv.Rows(rowno).Cells("textNumberAppliances").Value = det.numAppliances
    Next

  End Sub
  ''' <summary>
  ''' Rebuilds the elements from the grid, discarding the loaded ones first. A row that fails to
  ''' load stops the rebuild and leaves only the rows before it. rulesAreComplete is cleared when
  ''' a row loads with rowOK false or when a row is skipped.
  ''' </summary>
  Private Function _createElementsFromGrid(dgv As DataGridView, ByRef rulesAreComplete As Boolean) As Boolean
    Dim newElement As DeploymentRuleElement
    Dim rowOK As Boolean
    ' clear all existing elements
    _elements.Clear()
    rulesAreComplete = True
    Dim rowNo As Integer = 0
    For Each row As DataGridViewRow In dgv.Rows
      rowNo += 1
      ' get incidentType value from the gridview
      If Not IsNothing(row.Cells("cbIncidentType").Value) Then
        ' create a new element
        newElement = New DeploymentRuleElement
        rowOK = True
        If newElement.loadFromGridRow(row, rowOK) Then
          _elements.Add(newElement)
          If rowOK = False Then rulesAreComplete = False
        Else
          Return False
        End If
      End If
    Next
    ' RowCount - 1 leaves out the new-row. Fewer elements than that means at least one edited
    ' row had no incident type.
    If _elements.Count < dgv.RowCount - 1 Then rulesAreComplete = False
    If _elements.Count = 0 Then
      topMostMsgBox("Deployment Rule set does not contain any elements", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, gvMsgBoxTitle)
      Return False
    End If
    Return True
  End Function
  ''' <summary>
  ''' The header is inserted first to get the key the elements need. If an element insert fails
  ''' part way, the header and the earlier elements stay stored.
  ''' </summary>
  Public Function InsertIntoDatabase() As Boolean
    _key = insertModellingSetEntityName(ModellingSet.DeploymentRules, _name, _comment, _param1)
    If _key = -1 Then Return False
    Return _insertElementsIntoDatabase()
  End Function
  Private Function _insertElementsIntoDatabase() As Boolean
    Dim sql As String
    For Each element As DeploymentRuleElement In _elements
      sql = element.sqlInsert(_key)
      If ExecuteSql(sql, True, 0) = False Then
        Return False
      End If
    Next
    Return True
  End Function
  Public Function loadFromGrid(dgv As DataGridView, ByRef rulesAreComplete As Boolean) As Boolean
    Return _createElementsFromGrid(dgv, rulesAreComplete)
  End Function
  Public Property Name As String
    Get
      Return _name
    End Get
    Set(value As String)
      _name = value
    End Set
  End Property
  Public Property Comment As String
    Get
      Return _comment
    End Get
    Set(value As String)
      _comment = value
    End Set
  End Property
  ''' <summary>
  ''' Kept in entParam1. TestCoverage places this text into its SELECT as the expression returned
  ''' as IncidentType.
  ''' </summary>
  Public Property incidentField As String
    Get
      Return _param1
    End Get
    Set(value As String)
      _param1 = value
    End Set
  End Property
  Public ReadOnly Property pk As Integer
    Get
      Return _key
    End Get
  End Property
  ''' <summary>
  ''' Matching takes an exact, case-insensitive incident type over any wildcard rule. Otherwise it
  ''' takes the wildcard rule with the longest non-wildcard part, then picks property type the
  ''' same way within those. Every chosen element whose named period holds the time adds its
  ''' appliances. Returns True only if at least one appliance was added.
  ''' </summary>
  Public Function incidentResponse(incidentType As String, propertyType As String, incidentDateTime As DateTime, response As List(Of Integer), reportTableName As String, incidentNo As Long) As Boolean
    ' adds data to the response list in the form
    '    '-1', applianceCount
    '    '-2', applianceCount
    '    applianceClassPk, applianceCount
    ' if the reportname (reportTableName) is populated then this is added to the table also 
    response.Clear()
    Dim attendances As New List(Of String)
    Dim itype As String = ""
    Dim ptype As String = ""
    Dim deploymentRuleSubset As New List(Of DeploymentRuleElement) ' containing all DeploymentRules for the required incidentType & propertyType 
    Dim found As Boolean = False
    For Each det As DeploymentRuleElement In _elements
      ' incidentType match aka no wild-card character
      If det.incidentTypeHasWildcard = False AndAlso det.incidentType.ToUpper = incidentType.ToUpper Then
        found = True
        deploymentRuleSubset.Add(det)
        ' Records the rule's own text, not the incident's, for the report row.
        itype = det.incidentType
      End If
    Next
    If found = False Then
      ' look for incidentTypes with a wild-card in them
      ' this is done by using RegEx  
      Dim longestNonWildMatch = -1
      Dim longestNonWildType As String = ""
      For Each det As DeploymentRuleElement In _elements
        ' The strict > keeps the first element met when two patterns have equal non-wildcard
        ' length.
        If det.incidentTypeHasWildcard AndAlso
          det.incidentTypeNonWildcardLength > longestNonWildMatch AndAlso
          Regex.IsMatch(incidentType, det.incidentTypeRegExPattern) Then
          longestNonWildMatch = det.incidentTypeNonWildcardLength
          longestNonWildType = det.incidentType
          itype = det.incidentType
        End If
      Next
      If longestNonWildType <> "" Then
        For Each det As DeploymentRuleElement In _elements
          ' Every element sharing the chosen pattern text is taken, so all of its property and
          ' period rows stay candidates.
          If det.incidentType = longestNonWildType Then
            deploymentRuleSubset.Add(det)
          End If
        Next
      End If
    End If
    ' if there are deploymentrules for this incidentType then find which ones cover the propertyType 
    If deploymentRuleSubset.Count > 0 Then
      ' we have a list of matching incidentTypes
      Dim deploymentRuleBestMatch As New List(Of DeploymentRuleElement)
      found = False
      For Each det As DeploymentRuleElement In deploymentRuleSubset
        ' propertyType exact match aka no wild-card character
        If det.propertyTypeHasWildcard = False AndAlso det.propertyType.ToUpper = propertyType.ToUpper Then
          found = True
          deploymentRuleBestMatch.Add(det)
          ptype = det.propertyType
        End If
      Next
      If found = False Then
        ' look for propertyTypes with a wild-card in them
        ' this is done by using RegEx  
        Dim longestNonWildMatch = -1
        Dim longestNonWildProp As String = ""
        For Each det As DeploymentRuleElement In deploymentRuleSubset
          If det.propertyTypeHasWildcard AndAlso
          det.propertyTypeNonWildcardLength > longestNonWildMatch AndAlso
          Regex.IsMatch(propertyType, det.propertyTypeRegExPattern) Then
            longestNonWildMatch = det.propertyTypeNonWildcardLength
            longestNonWildProp = det.propertyType
            ptype = det.propertyType
          End If
        Next
        If longestNonWildProp <> "" Then
          For Each det As DeploymentRuleElement In deploymentRuleSubset
            If det.propertyType = longestNonWildProp Then
              deploymentRuleBestMatch.Add(det)
            End If
          Next
        End If
      End If
      deploymentRuleSubset.Clear()
      ' if any for this propertyType then
      ' we now have possibly many deploymentRules for the best match propertyType eg S1, S1 S2 S3
      ' check which are in the correct time period
      If deploymentRuleBestMatch.Count > 0 Then
        ' Only checked once a property match exists, so incidents with no type or property match
        ' never throw.
        If _namedPeriods Is Nothing Then Throw New ApplicationException("NamedPeriods have not been loaded into DeploymentRule")
        Dim namedPeriod As String
        For Each det As DeploymentRuleElement In deploymentRuleBestMatch
          ' Reset for each element so one element's period text is not reported against the
          ' next.
          namedPeriod = ""
          If _namedPeriods.dateTimeInPeriod(det.namedPeriod, incidentDateTime, namedPeriod) Then
            ' Stored as "classPk,count,period". Only the first two fields are read back, so a
            ' comma in the period text does no harm.
            attendances.Add(String.Format("{0},{1},{2}", det.applianceClassPk, det.numAppliances, namedPeriod))
            If reportTableName <> "" Then
              ' need to get the namedperiod qualified time for the report table
              Dim constr = String.Format("INSERT INTO {0} (IncidentNo, Status, incidentCode, propertyType, namedPeriod, prescribedAppliance, numberOfPrescribedAppliance) VALUES ({1}, 'MATCH', '{2}', '{3}', '{4}', '{5}', {6})",
                                         reportTableName, incidentNo, itype.Replace("'", "''"), ptype.Replace("'", "''"), If(namedPeriod, "").Replace("'", "''"), det.applianceClass, det.numAppliances)
              ' The result is not checked, so a failed report insert does not change the
              ' response.
              ExecuteSql(constr, False, 0)
            End If
          End If
        Next
        ' Report rows step down by how far matching got: a type and property match with no
        ' period match, a type match only, or no type match.
        If attendances.Count = 0 And reportTableName <> "" Then
          Dim findstr = String.Format("INSERT INTO {0} (IncidentNo, Status, incidentCode, propertyType) VALUES ({1}, 'NO MATCH', '{2}', '{3}')",
                                      reportTableName, incidentNo, itype.Replace("'", "''"), ptype.Replace("'", "''"))
          ExecuteSql(findstr, False, 0)
        End If
        deploymentRuleBestMatch.Clear()
      Else
        If reportTableName <> "" Then
          Dim findstr = String.Format("INSERT INTO {0} (IncidentNo, Status, incidentCode) VALUES ({1}, 'NO MATCH', '{2}')",
                                      reportTableName, incidentNo, itype.Replace("'", "''"))
          ExecuteSql(findstr, False, 0)
        End If
      End If
    Else
      If reportTableName <> "" Then
        Dim findstr = String.Format("INSERT INTO {0} (IncidentNo, Status) VALUES ({1}, 'NO MATCH')",
                                    reportTableName, incidentNo)
        ExecuteSql(findstr, False, 0)
      End If
    End If
    ' add dummy appliances from the attendances list first, then real appliances
    For Each att As String In attendances
      Dim bits = att.Split(CChar(","))
      ' Dummy classes -1 and -2 go first. For example, "5,1,Day" then "-1,2,Day" give the
      ' response -1, -1, 5.
      If bits(0) = "-1" Or bits(0) = "-2" Then
        ' A count of 0 adds nothing.
        For i = 0 To CInt(bits(1)) - 1
          response.Add(CInt(bits(0)))
        Next
      End If
    Next
    For Each att As String In attendances
      Dim bits = att.Split(CChar(","))
      If bits(0) <> "-1" And bits(0) <> "-2" Then
        For i = 0 To CInt(bits(1)) - 1
          response.Add(CInt(bits(0)))
        Next
      End If
    Next
    Return response.Count > 0
  End Function
  Public ReadOnly Property elements As List(Of DeploymentRuleElement)
    Get
      Return _elements
    End Get
  End Property
  Public Property namedPeriodList As namedPeriods
    Get
      Return _namedPeriods
    End Get
    Set(value As namedPeriods)
      _namedPeriods = value
    End Set
  End Property
  ''' <summary>
  ''' Runs the same matching as incidentResponse over every row of incidentView, without writing
  ''' report rows. Returns True only if every incident gets an attendance. numMatches counts those
  ''' incidents, and testReport stays Nothing when all match.
  ''' </summary>
  Public Function TestCoverage(incidentView As String, ByRef testReport As String, ByRef numIncidents As Integer, ByRef numMatches As Integer) As Boolean
    ' offline test
    ' checks that all incidents (from the incidents table) are covered 
    ' codes the incident is selected for (IncidentType)
    ' the Property Type of that incident selected for the rule
    ' the date time of the incident selected for the rule
    ' looks for matches in the deployment rule
    Dim allMatched As Boolean = True ' set to false if any combinations of type property time are not matched
    Dim sb As New Text.StringBuilder
    testReport = Nothing
    Dim nonMatches As New Dictionary(Of String, Integer)
    ' An empty list is created here, so the Nothing check below cannot throw during a test run.
    If _namedPeriods Is Nothing Then _namedPeriods = New namedPeriods
    numIncidents = 0
    numMatches = 0

    ' build the incident selection sql based on rule selection
    Dim sql As New Text.StringBuilder
    sql.Append(String.Format("SELECT IncidentNo, Easting, Northing, OwningStation, IncidentTypeOriginal, Start, Stop, PropertyType, {0} AS IncidentType ",
                             incidentField))
    ' columns available will vary with compat versions of db
    If gvCompatHasLifeRisk Then
      sql.Append(", LifeRiskCategory")
    End If
    sql.Append(" FROM ")
    sql.Append(incidentView)
    sql.Append(" ORDER BY IncidentNo")

    Dim cmd As OleDbCommand
    Dim rdr As OleDbDataReader
    Try
      ' The connection is not opened here and must already be open.
      cmd = New OleDbCommand(sql.ToString, gvAccessCn)
      rdr = cmd.ExecuteReader
    Catch ex As Exception
      topMostMsgBox("Error executing SQL: " & sql.ToString & vbCrLf &
                    ex.Message, MessageBoxButtons.OK, MessageBoxIcon.Hand, gvMsgBoxTitle)
      Return False
    End Try
    If rdr.HasRows Then
      ' collect the values
      While rdr.Read
        numIncidents = numIncidents + 1
        Dim incidentNo As Long = CLng(rdr("IncidentNo"))
        Dim itype As String = ""
        Dim ptype As String = ""
        ' A null Start leaves DateTime.MinValue, which is still passed to the period test.
        Dim incidentDateTime As DateTime = Nothing
        ' check for NULL incidentType
        If Not IsDBNull(rdr("IncidentType")) Then
          itype = CStr(rdr("IncidentType"))
        End If
        If Not IsDBNull(rdr("PropertyType")) Then
          ptype = CStr(rdr("PropertyType"))
        End If
        ' check for NULL incidentDateTime
        If Not IsDBNull(rdr("Start")) Then
          incidentDateTime = CDate(rdr("Start"))
        End If
        Dim attendances As New List(Of String)
        Dim deploymentRuleSubset As New List(Of DeploymentRuleElement) ' containing all DeploymentRules for the required incidentType & propertyType 
        Dim found As Boolean = False
        For Each det As DeploymentRuleElement In _elements
          ' incidentType match aka no wild-card character
          If det.incidentTypeHasWildcard = False AndAlso det.incidentType.ToUpper = itype.ToUpper Then
            found = True
            deploymentRuleSubset.Add(det)
          End If
        Next
        If found = False Then
          ' look for incidentTypes with a wild-card in them
          ' this is done by using RegEx  
          Dim longestNonWildMatch = -1
          Dim longestNonWildType As String = ""
          For Each det As DeploymentRuleElement In _elements
            If det.incidentTypeHasWildcard AndAlso
            det.incidentTypeNonWildcardLength > longestNonWildMatch AndAlso
            Regex.IsMatch(itype, det.incidentTypeRegExPattern) Then
              longestNonWildMatch = det.incidentTypeNonWildcardLength
              longestNonWildType = det.incidentType
            End If
          Next
          If longestNonWildType <> "" Then
            For Each det As DeploymentRuleElement In _elements
              If det.incidentType = longestNonWildType Then
                deploymentRuleSubset.Add(det)
              End If
            Next
          End If
        End If
        ' if there are deploymentrules for this incidentType then find which ones cover the propertyType 
        If deploymentRuleSubset.Count > 0 Then
          ' we have a list of matching incidentTypes
          Dim deploymentRuleBestMatch As New List(Of DeploymentRuleElement)
          found = False
          For Each det As DeploymentRuleElement In deploymentRuleSubset
            ' propertyType exact match aka no wild-card character
            If det.propertyTypeHasWildcard = False AndAlso det.propertyType.ToUpper = ptype.ToUpper Then
              found = True
              deploymentRuleBestMatch.Add(det)
            End If
          Next
          If found = False Then
            ' look for propertyTypes with a wild-card in them
            ' this is done by using RegEx  
            Dim longestNonWildMatch = -1
            Dim longestNonWildProp As String = ""
            For Each det As DeploymentRuleElement In deploymentRuleSubset
              If det.propertyTypeHasWildcard AndAlso
              det.propertyTypeNonWildcardLength > longestNonWildMatch AndAlso
              Regex.IsMatch(ptype, det.propertyTypeRegExPattern) Then
                longestNonWildMatch = det.propertyTypeNonWildcardLength
                longestNonWildProp = det.propertyType
              End If
            Next
            If longestNonWildProp <> "" Then
              For Each det As DeploymentRuleElement In deploymentRuleSubset
                If det.propertyType = longestNonWildProp Then
                  deploymentRuleBestMatch.Add(det)
                End If
              Next
            End If
          End If
          deploymentRuleSubset.Clear()
          ' if any for this propertyType then
          ' we now have possibly many deploymentRules for the best match propertyType eg S1, S1 S2 S3
          ' check which are in the correct time period
          If deploymentRuleBestMatch.Count > 0 Then
            If _namedPeriods Is Nothing Then Throw New ApplicationException("NamedPeriods have not been loaded into DeploymentRule")
            Dim namedPeriod As String
            For Each det As DeploymentRuleElement In deploymentRuleBestMatch
              namedPeriod = ""
              If _namedPeriods.dateTimeInPeriod(det.namedPeriod, incidentDateTime, namedPeriod) Then
                attendances.Add(String.Format("{0},{1},{2}", det.applianceClassPk, det.numAppliances, namedPeriod))
              End If
            Next
            If attendances.Count = 0 Then
              ' we have a good match but not for the named period
              Dim tempStr As String = itype & vbTab & ptype & vbTab & CStr(incidentDateTime)
              ' try to add new key to dictionary, if key already exists then increment 
              Dim checkCount = 0
              If nonMatches.TryGetValue(tempStr, checkCount) Then
                nonMatches(tempStr) = checkCount + 1    ' key exists - process like any other matched record 
              Else
                nonMatches.Add(tempStr, 1)              ' initialise key
              End If
            Else
              numMatches = numMatches + 1
            End If
            deploymentRuleBestMatch.Clear()
          Else
            ' The trailing tab keeps the count in the fourth column. "A\tB\t" prints as
            ' "A\tB\t\t3", and the period key prints as "A\tB\ttime\t3".
            Dim tempStr As String = itype & vbTab & ptype & vbTab
            ' try to add new key to dictionary, if key already exists then increment 
            Dim checkCount = 0
            If nonMatches.TryGetValue(tempStr, checkCount) Then
              nonMatches(tempStr) = checkCount + 1    ' key exists - process like any other matched record 
            Else
              nonMatches.Add(tempStr, 1)              ' initialise key
            End If
          End If
        Else
          ' An incident type with no matching rule gets two tabs, giving "A\t\t\t3".
          Dim tempStr As String = itype & vbTab & vbTab & ""
          ' try to add new key to dictionary, if key already exists then increment 
          Dim checkCount = 0
          If nonMatches.TryGetValue(tempStr, checkCount) Then
            nonMatches(tempStr) = checkCount + 1    ' key exists - process like any other matched record 
          Else
            nonMatches.Add(tempStr, 1)              ' initialise key
          End If
        End If
      End While
    End If
    rdr.Close()
    cmd.Dispose()

    '
    '  process nonMatches dictionary into simple sb for table display
    '
    If nonMatches.Count > 0 Then
      allMatched = False
      Dim strResponse As List(Of String) = nonMatches.Keys.ToList
      ' Sorting groups the report lines by incident type.
      strResponse.Sort()
      For Each key As String In strResponse
        sb.AppendFormat("{0}{1}{2}{3}", key, vbTab, nonMatches(key), vbNewLine)
      Next
    End If

    If sb.Length > 0 Then testReport = sb.ToString
    Return allMatched
  End Function
End Class
