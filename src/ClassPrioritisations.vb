''' <summary>
''' Holds named prioritisation rule sets that are stored in two database tables, a header row per
''' set and one row per matching element, and decides which sets apply to a given incident. Sets are
''' built from grid rows on a form, or by name from the database; Save, UpdateFromForm and CopySet
''' write them back. LoadAll or LoadSet fill the in-memory list. ApplicablePrioritisations,
''' PrioritisationApplicable and PrioritisationLimit then query that list without touching the
''' database. A set applies when any one of its elements matches the incident's number, type code or
''' life risk category.
''' </summary>
Public Class ClassPrioritisations

    Private _sets As List(Of prioritisationSet) = Nothing

    Public Sub New()
        _sets = New List(Of prioritisationSet)
    End Sub

    Public Function NameExists(ByVal name As String) As Boolean
        Return _setExists(name)
    End Function

    ''' <summary>
    ''' Doubles single quotes so text can sit inside a quoted SQL literal, e.g. O'Neil becomes
    ''' O''Neil; Nothing passes through as Nothing.
    ''' </summary>
    Private Shared Function sqlText(ByVal value As String) As String
        If value Is Nothing Then Return Nothing
        Return value.Replace("'", "''")
    End Function

    ''' <summary>
    ''' The optional ByRef arguments act as extra outputs: key, limit and comment are filled only
    ''' when the name is found, and otherwise keep their defaults. The code treats an empty result
    ''' list as not found and the text "NULL" as a missing column.
    ''' </summary>
    Private Shared Function _setExists(ByVal name As String, _
                                Optional ByRef key As Integer = -1, _
                                Optional ByRef Limit As Double = -1, _
                                Optional ByRef comment As String = "") As Boolean
        Dim retval As Boolean = False

        Dim tmp As List(Of String) = readSingleRecordFromDatabase("tblPrioritisationRules", "entPK, entComment, entParam1", String.Format("entName='{0}'", sqlText(name)), True)

        If tmp.Count > 0 Then
            retval = True
            key = tmp.Item(0)
            If tmp.Item(1) <> "NULL" Then comment = tmp.Item(1)
            If tmp.Item(2) <> "NULL" Then
                Limit = tmp.Item(2)
            End If
        End If

        Return retval
    End Function

    Public Sub SaveFromForm(ByVal name As String, ByVal comment As String, ByVal limit As String, ByVal dgv As DataGridView)
        Dim tmp As New prioritisationSet(name, comment, limit, dgv)
        tmp.Save()
    End Sub

    ''' <summary>
    ''' The database key is taken from the last set in Sets, so Sets must not be empty, and that
    ''' last entry must be the set being edited. The header update writes only the comment and the
    ''' limit; the name argument is not stored.
    ''' </summary>
    Public Sub UpdateFromForm(ByVal name As String, ByVal comment As String, ByVal limit As String, ByVal dgv As DataGridView)

        Dim x As Integer = Sets.Item(Sets.Count - 1).pk

        Dim tmp As New prioritisationSet(name, comment, limit, dgv)
        tmp.pk = x

        Dim i As Integer = -1
        ExecuteSql(String.Format("UPDATE tblPrioritisationRules SET entComment = '{1}', entParam1 = {2} WHERE entPK = {0}", x, sqlText(comment), tmp.Limit), True, i)
        ' The elements are replaced wholesale: all old element rows are deleted, then every row
        ' from the grid is inserted again under the same key.
        ExecuteSql(String.Format("DELETE FROM tblPrioritisationRuleElements WHERE entPk = {0}", x), True, i)
        For Each s In tmp.elements
            s.insertElementRecord(x)
        Next

    End Sub

    ''' <summary>
    ''' Turns the enum into the text that is stored in the appliesType column. Unrecognised has no
    ''' text and throws.
    ''' </summary>
    Public Shared Function AppliesString(ByVal applies As AppliesTo) As String
        Dim prule As String = Nothing
        Select Case applies
            Case AppliesTo.IncidentNumber
                prule = "Incident number"
            Case AppliesTo.IncidentType
                prule = "Incident type"
            Case AppliesTo.LifeRiskCategory
                prule = "Life risk category"
            Case Else
                Throw New Exception("AppliesTo value not recognised")
        End Select
        Return prule
    End Function

    ''' <summary>
    ''' This is the inverse of AppliesString, and matching ignores case, e.g. "incident TYPE" gives
    ''' IncidentType. Any other text gives Unrecognised instead of throwing.
    ''' </summary>
    Public Shared Function AppliesEnum(ByVal appliesString As String) As AppliesTo
        Dim ap As AppliesTo
        Select Case appliesString.ToUpper
            Case "INCIDENT NUMBER"
                ap = AppliesTo.IncidentNumber
            Case "INCIDENT TYPE"
                ap = AppliesTo.IncidentType
            Case "LIFE RISK CATEGORY"
                ap = AppliesTo.LifeRiskCategory
            Case Else
                ap = AppliesTo.Unrecognised
        End Select
        Return ap
    End Function

    Public ReadOnly Property Sets() As List(Of prioritisationSet)
        Get
            Return _sets
        End Get
    End Property

    ''' <summary>
    ''' Reads the old set, including its elements, from the database, renames it and saves it as a
    ''' new header row with copies of its elements. Nothing is written when the old name is not
    ''' found (pk stays -1).
    ''' </summary>
    Public Sub CopySet(ByVal oldName As String, ByVal newName As String, ByVal newComment As String)
        Dim tmp As New prioritisationSet(oldName)
        If tmp.pk <> -1 Then
            tmp.Name = newName
            tmp.Comment = newComment
            tmp.Save()
        End If
    End Sub

    Public Sub LoadSet(ByVal name As String)
        _sets.Add(New prioritisationSet(name))
    End Sub

    ''' <summary>
    ''' Appends to the existing list rather than replacing it, so call Clear first to avoid holding
    ''' a set twice. Blank names are skipped.
    ''' </summary>
    Public Sub LoadAll()
        Dim names As List(Of String) = PopulateListFromDatabase("SELECT entName FROM tblPrioritisationRules ORDER BY entName", False)

        For Each s In names
            If Not String.IsNullOrWhiteSpace(s) Then
                _sets.Add(New prioritisationSet(s))
            End If
        Next

    End Sub

    ''' <summary>
    ''' Emptying each set's elements also affects any collection returned by
    ''' ApplicablePrioritisations, because that collection holds these same set objects.
    ''' </summary>
    Public Sub Clear()
        For Each s In _sets
            s.elements.Clear()
        Next
        _sets.Clear()
    End Sub

    ''' <summary>
    ''' Returns Nothing, not an empty collection, when no set matches. The result shares the set
    ''' objects with this instance.
    ''' </summary>
    Public Function ApplicablePrioritisations(ByVal incidentCode As String, ByVal lifeRiskCategory As String, ByVal incidentNumber As Long) As ClassPrioritisations
        Dim retval As ClassPrioritisations = Nothing
        For Each s In _sets
            If s.IncidentIncluded(incidentCode, lifeRiskCategory, incidentNumber) Then
                If IsNothing(retval) Then retval = New ClassPrioritisations
                retval.Sets.Add(s)
            End If
        Next

        Return retval
    End Function


    ''' <summary>
    ''' Only the first set whose pk matches is tested; a matching pk whose set does not include the
    ''' incident gives False.
    ''' </summary>
    Public Function PrioritisationApplicable(ByVal PrioritisationPk As Integer, ByVal incidentCode As String, ByVal lifeRiskCategory As String, ByVal incidentNumber As Long) As Boolean
        Dim retval As Boolean = False

        For Each s In _sets
            If (s.pk = PrioritisationPk) AndAlso s.IncidentIncluded(incidentCode, lifeRiskCategory, incidentNumber) Then
                retval = True
                Exit For
            End If
        Next

        Return retval
    End Function

    ''' <summary>
    ''' Returns 0 when no set has the key. A set that was found but has no stored limit keeps its
    ''' default of -1.
    ''' </summary>
    Public Function PrioritisationLimit(ByVal PrioritisationPk As Integer) As Double
        Dim retval As Double = 0
        For Each s In _sets
            If (s.pk = PrioritisationPk) Then
                retval = s.Limit
                Exit For
            End If
        Next
        Return retval
    End Function

    ''' <summary>
    ''' The stored form is the text from AppliesString, not these numbers.
    ''' </summary>
    Public Enum AppliesTo
        IncidentType = 0
        LifeRiskCategory = 1
        IncidentNumber = 2
        Unrecognised = 3
    End Enum

    ''' <summary>
    ''' One rule set: a database key, name, comment, numeric limit and the elements that decide
    ''' whether an incident is included. pk is -1 until the set has been read from or saved to the
    ''' database.
    ''' </summary>
    Public Class prioritisationSet

        Private _entityPk As Integer = -1
        Private _name As String = Nothing
        Private _comment As String = Nothing
        Private _limit As Double = -1
        Private _elements As List(Of prioritisationSetElement) = Nothing

        Public Sub New()
            _elements = New List(Of prioritisationSetElement)
            _name = ""
            _comment = ""
        End Sub

        ''' <summary>
        ''' The limit arrives as text and is converted implicitly to Double, so non-numeric text
        ''' throws. Column 0 of the grid holds the type name and column 1 holds the value.
        ''' </summary>
        Public Sub New(ByVal name As String, ByVal comment As String, ByVal limit As String, ByVal dgv As DataGridView)
            _elements = New List(Of prioritisationSetElement)
            _name = name
            _comment = comment
            _limit = limit

            For Each r As DataGridViewRow In dgv.Rows
                Dim pa As AppliesTo = AppliesEnum(Convert.ToString(r.Cells(0).Value))
                ' Rows whose first cell is not one of the three type names, or whose value cell is
                ' empty, are skipped.
                If pa <> AppliesTo.Unrecognised AndAlso r.Cells(1).Value IsNot Nothing Then
                    _elements.Add(New prioritisationSetElement(pa, r.Cells(1).Value.ToString))
                End If
            Next

        End Sub

        Public Sub New(ByVal name As String)
            _elements = New List(Of prioritisationSetElement)
            Dim tmp As List(Of String) = readSingleRecordFromDatabase("tblPrioritisationRules", "entPK, entComment, entParam1", String.Format("entName='{0}'", sqlText(name)), True)

            ' When the name is not found, pk stays -1 and elements stays empty, so the set never
            ' applies. LoadSet still adds such a set.
            If tmp.Count > 0 Then
                _entityPk = tmp.Item(0)
                _name = name
                If tmp.Item(1) <> "NULL" Then _comment = tmp.Item(1)
                If tmp.Item(2) <> "NULL" Then _limit = tmp.Item(2)
                _elements = New List(Of prioritisationSetElement)

                ' Elements are read in type order, then value order. They take their keys from the
                ' element table, unlike elements built from a grid, which keep -1.
                Dim sql As String = String.Format("SELECT pk, appliesType, appliesTo FROM tblPrioritisationRuleElements WHERE entPk = {0} ORDER BY appliesType ASC, appliesTo ASC", _entityPk)

                ' This code reuses the shared connection and opens it only when it is closed, so a
                ' connection that is already open stays in use.
                If gvAccessCn Is Nothing Then gvAccessCn = New OleDb.OleDbConnection
                If gvAccessCn.State = ConnectionState.Closed Then
                    gvAccessCn.ConnectionString = AccessConString
                    gvAccessCn.Open()
                End If

                Dim gvAccessCmd As OleDb.OleDbCommand
                Dim gvAccessDr As OleDb.OleDbDataReader
                Try
                    gvAccessCmd = New OleDb.OleDbCommand(sql, gvAccessCn)
                    gvAccessDr = gvAccessCmd.ExecuteReader
                Catch ex As Exception
                    Throw New Exception(ex.Message)
                End Try

                Do While gvAccessDr.Read
                    Dim a As AppliesTo = AppliesEnum(gvAccessDr.Item("appliesType"))
                    _elements.Add(New prioritisationSetElement(gvAccessDr.Item("pk"), _entityPk, a, gvAccessDr.Item("appliesTo")))
                Loop

                gvAccessDr.Close()
                gvAccessCmd.Dispose()
            End If

        End Sub

        Public Property Name() As String
            Get
                Return _name
            End Get
            Set(ByVal value As String)
                _name = value
            End Set
        End Property

        Public Property Comment() As String
            Get
                Return _comment
            End Get
            Set(ByVal value As String)
                _comment = value
            End Set
        End Property

        Public Property Limit() As Double
            Get
                Return _limit
            End Get
            Set(ByVal value As Double)
                _limit = value
            End Set
        End Property

        Public Property pk As Integer
            Get
                Return _entityPk
            End Get
            Set(value As Integer)
                _entityPk = value
            End Set
        End Property

        Public ReadOnly Property elements() As List(Of prioritisationSetElement)
            Get
                Return _elements
            End Get
        End Property

        ''' <summary>
        ''' Finds the key by name, then removes the header row and every element row carrying that
        ''' key.
        ''' </summary>
        Private Sub _deleteWholeSet(ByVal name As String)
            ' get the relevant PK
            Dim tmp As List(Of String) = readSingleRecordFromDatabase("tblPrioritisationRules", "entPK", String.Format("entName='{0}'", sqlText(name)), True)
            If tmp.Count > 0 Then
                Dim i As Integer = -1
                ExecuteSql(String.Format("DELETE FROM tblPrioritisationRules WHERE entPk = {0}", tmp(0)), True, i)
                ExecuteSql(String.Format("DELETE FROM tblPrioritisationRuleElements WHERE entPk = {0}", tmp(0)), True, i)
            End If
        End Sub


        ''' <summary>
        ''' The comment column is left out of the INSERT when the comment is blank. For example,
        ''' name A, limit 5 and no comment give INSERT INTO tblPrioritisationRules ( entName,
        ''' entParam1) VALUES ('A', 5). Returns -1 if the insert fails or the name cannot be found
        ''' again.
        ''' </summary>
        Public Function Save() As Integer
            ' returns the entity PK

            Dim retval As Integer = -1

            Dim sql As New System.Text.StringBuilder("INSERT INTO tblPrioritisationRules ( entName, entParam1")
            If Not String.IsNullOrWhiteSpace(_comment) Then
                sql.Append(", entComment")
            End If
            sql.AppendFormat(") VALUES ('{0}', {1}", sqlText(_name), _limit)
            If Not String.IsNullOrWhiteSpace(_comment) Then
                sql.AppendFormat(", '{0}'", sqlText(_comment))
            End If
            sql.Append(")")

            If ExecuteSql(sql.ToString, True, 0) Then
                ' get the PK number
                If _setExists(_name, retval) Then
                    ' add the set elements
                    For Each s In _elements
                        s.insertElementRecord(retval)
                    Next
                End If
            End If
            Return retval
        End Function

        ''' <summary>
        ''' The elements are ORed: the first element that matches returns True, and a set with no
        ''' elements never applies.
        ''' </summary>
        Public Function IncidentIncluded(ByVal incidentCode As String, ByVal lifeRiskCategory As String, ByVal incidentNumber As Long) As Boolean
            Dim retval As Boolean = False
            For Each s In _elements
                Select Case s.AppliesToTypeEnum
                    Case AppliesTo.IncidentNumber
                        Try
                            ' A value that cannot be converted to Long throws inside the Try and
                            ' simply counts as no match, so the loop goes on to the next element.
                            If incidentNumber = CLng(s.AppliesToValue) Then
                                retval = True
                                Exit For
                            End If
                        Catch
                            ' ignore errors here, eg incidentNumber value cannot be realised into a long
                        End Try

                    Case AppliesTo.IncidentType
                        ' The pattern has no anchors, so it can match anywhere in the code. For
                        ' example, the value A1* gives the pattern A1.*, which also matches XA12.
                        If Text.RegularExpressions.Regex.IsMatch(incidentCode, s.Pattern, System.Text.RegularExpressions.RegexOptions.IgnoreCase) Then
                            retval = True
                            Exit For
                        End If

                    Case AppliesTo.LifeRiskCategory
                        ' This is a plain string comparison with no wildcards, unlike the incident
                        ' type check.
                        If lifeRiskCategory = s.AppliesToValue Then
                            retval = True
                            Exit For
                        End If
                End Select
            Next
            Return retval
        End Function

    End Class

    ''' <summary>
    ''' One condition within a set: a type (number, type code or life risk category) plus its value.
    ''' For incident types it also holds a regular expression built from that value.
    ''' </summary>
    Public Class prioritisationSetElement

        Private _elementPk As Integer = -1
        Private _entityPk As Integer = -1
        Private _elementScope As AppliesTo = AppliesTo.Unrecognised
        Private _elementValue As String = Nothing
        ''' <summary>
        ''' Computed only in the constructors, from the value given at that time.
        ''' </summary>
        Private _valuePattern As String = Nothing


        Public Sub New(ByVal appliesTo As AppliesTo, ByVal value As String)
            _elementScope = appliesTo
            _elementValue = value
            _valuePattern = getPattern(value)
        End Sub

        Public Sub New(ByVal pk As Integer, ByVal entityPk As Integer, ByVal appliesTo As AppliesTo, ByVal value As String)
            _elementPk = pk
            _entityPk = entityPk
            _elementScope = appliesTo
            _elementValue = value
            _valuePattern = getPattern(value)
        End Sub

        ''' <summary>
        ''' Records the set key on this element before inserting. The type is stored as its display
        ''' text, e.g. "Incident type".
        ''' </summary>
        Public Sub insertElementRecord(ByVal entityPk As Integer)
            _entityPk = entityPk
            ExecuteSql(String.Format("INSERT INTO tblPrioritisationRuleElements (entPK, appliesType, appliesTo) VALUES ( {0}, '{1}', '{2}' )", _entityPk, AppliesString(_elementScope), sqlText(_elementValue)), True, 0)
        End Sub

        ''' <summary>
        ''' Reading this throws when the type is Unrecognised, which the setter produces for any
        ''' text it does not know.
        ''' </summary>
        Public Property AppliesToType() As String
            Get
                Return AppliesString(_elementScope)
            End Get
            Set(ByVal value As String)
                _elementScope = AppliesEnum(value)
            End Set
        End Property

        Public ReadOnly Property AppliesToTypeEnum As AppliesTo
            Get
                Return _elementScope
            End Get
        End Property


        Public Property AppliesToValue() As String
            Get
                Return _elementValue
            End Get
            Set(ByVal value As String)
                _elementValue = value
            End Set
        End Property

        Public ReadOnly Property Pattern() As String
            Get
                Return _valuePattern
            End Get
        End Property


        ''' <summary>
        ''' Backslash is escaped first, so the backslashes added by later replacements are not
        ''' doubled. Dot is escaped before ? and * become .? and .*, so those new dots stay
        ''' wildcards. For example, F?R* becomes F.?R.*, where ? means one optional character and *
        ''' means any run of characters.
        ''' </summary>
        Private Function getPattern(ByVal value As String) As String

            Return value.Replace("\", "\\") _
                    .Replace(".", "\.") _
                    .Replace("$", "\$") _
                    .Replace("^", "\^") _
                    .Replace("{", "\{") _
                    .Replace("[", "\[") _
                    .Replace("(", "\(") _
                    .Replace("|", "\|") _
                    .Replace(")", "\)") _
                    .Replace("+", "\+") _
                    .Replace("?", ".?") _
                    .Replace("*", ".*")

        End Function

    End Class

End Class
