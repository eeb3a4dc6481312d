Imports System.Text.RegularExpressions

''' <summary>
''' One deployment rule element. Every field is held as text, and "" means not set. An empty field
''' is left out of sqlInsert, so the table default applies.
''' </summary>
Public Class DeploymentRuleElement
    Private _incidentType As String = ""
    Private _propertyType As String = ""
    Private _namedPeriod As String = ""
    Private _applianceClass As String = ""
    Private _numAppliances As String = ""
    ''' <summary>
    ''' creates a new element with all properties set as empty strings
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' constructs a new element from database fields obtained using the supplied oledatareader
    ''' </summary>
    ''' <param name="oledatareader">assumes this has been initialised with valid database record</param>
    ''' <remarks>tests each db field for null values before conversion to string</remarks>
    Public Sub New(ByVal oledatareader As System.Data.OleDb.OleDbDataReader)
        ' Each column is copied only when it is not DBNull, so a null column keeps its "" default.
        If Not IsDBNull(oledatareader("IncidentType")) Then
            _incidentType = oledatareader("IncidentType")
        End If
        If Not IsDBNull(oledatareader("PropertyType")) Then
            _propertyType = oledatareader("PropertyType")
        End If
        If Not IsDBNull(oledatareader("namedPeriod")) Then
            _namedPeriod = oledatareader("namedPeriod")
        End If

        ' The database stores applianceClass as a key. -1 and -2 are reserved for the two generic
        ' classes, and any other key is looked up by name in tblVehicleClasses.
        If Not IsDBNull(oledatareader("applianceClass")) Then
            Dim classPk As Integer = CInt(oledatareader("applianceClass"))
            Select Case classPk
                Case -1
                    _applianceClass = "any applicable"
                Case -2
                    _applianceClass = "general purpose"
                Case Else
                    Dim listClass As List(Of String) = readSingleRecordFromDatabase("tblVehicleClasses", "VehicleClass", String.Format("VehicleClassPk={0}", classPk), False)
                    ' A key with no matching class row leaves the field "". applianceClassPk then
                    ' reads "" as general purpose (-2).
                    If listClass.Count > 0 Then
                        _applianceClass = listClass(0)
                    End If
            End Select
        End If
        If Not IsDBNull(oledatareader("numAppliances")) Then
            _numAppliances = oledatareader("numAppliances")
        End If

    End Sub

    ''' <summary>
    ''' returns a new element populated with the supplied property values
    ''' </summary>
    Public Sub New(incidentType As String, propertyType As String, namedPeriod As String, applianceClass As String, numAppliances As String)
        _incidentType = incidentType
        _propertyType = propertyType
        _namedPeriod = namedPeriod
        _applianceClass = applianceClass
        _numAppliances = numAppliances
    End Sub

    ''' <summary>
    ''' Type of incident
    ''' </summary>
    Public Property incidentType As String
        Get
            Return _incidentType
        End Get
        Set(value As String)
            _incidentType = value
        End Set
    End Property

    ''' <summary>
    ''' Type of property in which incident occurs
    ''' </summary>
    Public Property propertyType As String
        Get
            Return _propertyType
        End Get
        Set(value As String)
            _propertyType = value
        End Set
    End Property

    ''' <summary>
    ''' Name of temporal period within which incident occurs
    ''' </summary>
    Public Property namedPeriod As String
        Get
            Return _namedPeriod
        End Get
        Set(value As String)
            _namedPeriod = value
        End Set
    End Property

    ''' <summary>
    ''' Attending apllaince specified by name of1 applicable class of appliance, 
    ''' 'general purpose' meaning any general purpose applaince or 'any applicable' meaning any applaince
    ''' </summary>
    Public Property applianceClass As String
        Get
            Return _applianceClass
        End Get

        Set(value As String)
            _applianceClass = value
        End Set
    End Property


    ''' <summary>
    ''' Reverses the mapping done in the reader constructor: "" or "*" or "general purpose" gives
    ''' -2, and "any applicable" gives -1. Otherwise the name is looked up, and 0 is returned when
    ''' no class has that name.
    ''' </summary>
    Public ReadOnly Property applianceClassPk As Integer
        Get
            If _applianceClass = "" Or _applianceClass = "general purpose" Or _applianceClass = "*" Then
                Return -2
            End If
            If _applianceClass = "any applicable" Then
                Return -1
            End If
            ' if we reach here we have a specified applaince class name so look it up in the databse
            Dim listClasses As List(Of String) = readSingleRecordFromDatabase("tblVehicleClasses", "VehicleClassPk", String.Format("VehicleClass='{0}'", _applianceClass.Replace("'", "''")), False)
            If listClasses.Count > 0 Then
                Return CInt(listClasses(0))
            End If
            Return 0

        End Get
    End Property

    ''' <summary>
    ''' Number of appliances sent to incident
    ''' </summary>
    Public Property numAppliances As String
        Get
            Return _numAppliances
        End Get
        Set(value As String)
            _numAppliances = value
        End Set
    End Property

    ''' <summary>
    ''' sets element values from the supplied values in the supplied grid row
    ''' </summary>
    ''' <returns>true if conversion successful else returns false</returns>
    Public Function loadFromGridRow(ByVal dgvr As System.Windows.Forms.DataGridViewRow, ByRef allFieldsSupplied As Boolean) As Boolean

        Try
            ' Reset on every call, so a False result reflects only this row.
            allFieldsSupplied = True
            ' we can assume all cells have been validated prior to return to edit control so just need to set the values of the edit item (no changes to the dgv itself)
            If Not IsNothing(dgvr.Cells("cbIncidentType").Value) Then
                If dgvr.Cells("cbIncidentType").Value <> "" Then
                    _incidentType = dgvr.Cells("cbIncidentType").Value
                Else
                    allFieldsSupplied = False
                End If
            End If
            If Not IsNothing(dgvr.Cells("cbPropertyType").Value) Then
                If dgvr.Cells("cbPropertyType").Value <> "" Then
                    _propertyType = dgvr.Cells("cbPropertyType").Value
                Else
                    allFieldsSupplied = False
                End If
            End If
            If Not IsNothing(dgvr.Cells("cbNamedPeriod").Value) Then
                If dgvr.Cells("cbNamedPeriod").Value <> "" Then
                    _namedPeriod = dgvr.Cells("cbNamedPeriod").Value
                Else
                    allFieldsSupplied = False
                End If
            End If
            If Not IsNothing(dgvr.Cells("cbApplianceClass").Value) Then
                If dgvr.Cells("cbApplianceClass").Value <> "" Then
                    _applianceClass = dgvr.Cells("cbApplianceClass").Value
                Else
                    allFieldsSupplied = False
                End If
            End If
            ' The number of appliances is checked last. On a non-integer or negative value the
            ' text fields above have already been overwritten when False is returned.
            If Not IsNothing(dgvr.Cells("textNumberAppliances").Value) Then
                Dim n As Integer = -1
                If Not Integer.TryParse(dgvr.Cells("textNumberAppliances").Value, n) Then
                    topMostMsgBox("Number of appliances is not valid", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, gvMsgBoxTitle)
                    Return False
                End If
                ' Zero is accepted. The cell text is stored as entered, so it stays a valid
                ' integer for the unquoted value in sqlInsert.
                If n >= 0 Then
                    _numAppliances = dgvr.Cells("textNumberAppliances").Value
                Else
                    topMostMsgBox("Number of appliances is not valid", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, gvMsgBoxTitle)
                    Return False
                End If
            End If

        Catch ex As Exception
            topMostMsgBox(ex.Message, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, gvMsgBoxTitle)
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' returns the sql command which will recreate the element when executed against the supplied ent_pk database key
    ''' </summary>
    ''' <remarks>values that are the empty or null are not populated</remarks>
    Public Function sqlInsert(ByVal entPk As Integer) As String
        Dim columnNames As New System.Text.StringBuilder
        Dim columnValues As New System.Text.StringBuilder
        columnNames.Append("INSERT INTO tblDeploymentRuleElements (entPk ")
        columnValues.Append(String.Format(" VALUES ( {0}", entPk))

        If _incidentType <> "" Then
            columnNames.Append(", incidentType")
            columnValues.Append(", '")
            columnValues.Append(_incidentType.Replace("'", "''"))
            columnValues.Append("'")
        End If
        If _propertyType <> "" Then
            columnNames.Append(", propertyType")
            columnValues.Append(", '")
            columnValues.Append(_propertyType.Replace("'", "''"))
            columnValues.Append("'")
        End If
        If _namedPeriod <> "" Then
            columnNames.Append(", namedPeriod")
            columnValues.Append(", '")
            columnValues.Append(_namedPeriod.Replace("'", "''"))
            columnValues.Append("'")
        End If
        ' The class is written as its key from applianceClassPk, not its name, so it may cause a
        ' database lookup here.
        If _applianceClass <> "" Then
            columnNames.Append(", applianceClass")
            columnValues.Append(", ")
            columnValues.Append(CStr(applianceClassPk))
        End If
        ' This is appended without quotes, so _numAppliances must hold numeric text.
        If _numAppliances <> "" Then
            columnNames.Append(", numAppliances")
            columnValues.Append(", ")
            columnValues.Append(_numAppliances)
        End If

        columnNames.Append(")")
        columnValues.Append(")")
        Return columnNames.ToString + columnValues.ToString
    End Function
    ''' <summary>
    ''' true if incident type of element includes a wildcard, else false
    ''' </summary>
    Public ReadOnly Property incidentTypeHasWildcard As Boolean
        Get
            Return hasWildCard(_incidentType)
        End Get
    End Property

    ''' <summary>
    ''' true if property type of element includes a wildcard, else false
    ''' </summary>
    Public ReadOnly Property propertyTypeHasWildcard As Boolean
        Get
            Return hasWildCard(_propertyType)
        End Get
    End Property

    ''' <summary>
    ''' true if named period of element includes a wildcard, else false
    ''' </summary>
    Public ReadOnly Property namedPeriodHasWildcard As Boolean
        Get
            Return hasWildCard(_namedPeriod)
        End Get
    End Property

    ''' <summary>
    ''' length of incidentType without wildcards
    ''' </summary>
    Public ReadOnly Property incidentTypeNonWildcardLength As Integer
        Get
            Return nonWildcardLength(_incidentType)
        End Get
    End Property

    ''' <remarks>string can be used to form part of a regular expression</remarks>
    Public ReadOnly Property incidentTypeRegExPattern As String
        Get
            Return makeRegexWildCardPattern(_incidentType)
        End Get
    End Property


    ''' <summary>
    ''' length of propertyType without wildcards
    ''' </summary>
    Public ReadOnly Property propertyTypeNonWildcardLength As Integer
        Get
            Return nonWildcardLength(_propertyType)
        End Get
    End Property


    ''' <remarks>string can be used to form part of a regular expression</remarks>
    Public ReadOnly Property propertyTypeRegExPattern As String
        Get
            Return makeRegexWildCardPattern(_propertyType)
        End Get
    End Property

    ''' <summary>
    ''' returns true if the value string includes wildcard characters
    ''' </summary>
    Private Function hasWildCard(ByVal value As String) As Boolean
        ' The class lists the characters used by the VB Like operator: * ? # [ ] ! -.
        Return Regex.IsMatch(value, "[\*\?\[\]!\-#]")
    End Function

    ''' <summary>
    ''' length of string less whilecard chatacters if any
    ''' </summary>
    Private Function nonWildcardLength(ByVal value As String) As Integer
        Dim numWildCardCharacters As Integer = CountCharacters(value, "*?[]!-#")
        Return value.Length - numWildCardCharacters
    End Function

    ''' <summary>
    ''' returns a vb regular expression pattern for the string value, replacing vb wildcards with equivalent regexp wildcards
    ''' </summary>
    Private Function makeRegexWildCardPattern(ByVal value As String) As String
        Dim workingvalue As String = Regex.Escape(value)
        workingvalue = workingvalue.Replace("\*", ".*")
        workingvalue = workingvalue.Replace("\?", ".{1}")
        workingvalue = workingvalue.Replace("\#", "\d")
        workingvalue = workingvalue.Replace("\[", "[")
        Return String.Format("^{0}$", workingvalue)
    End Function

End Class
