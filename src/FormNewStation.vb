Imports System.Text
Imports System.Globalization
Imports GisLink = Talbenor.SIS.GisLink.Library.InGeoLink
Imports Talbenor.SIS.GisLink.Library

Public Class FormNewStation

    Private _x As Double = 0.0
    Private _y As Double = 0.0

    ''' <summary>
    ''' Create a new instance of the <c>FormNewStation</c> class.
    ''' </summary>
    ''' <param name="stationX">Initial X-coordinate for the new station.</param>
    ''' <param name="stationY">Initial Y-coordinate for the new station.</param>
    Public Sub New(stationX As Double,
                   stationY As Double)

        ' This call is required by the designer.
        InitializeComponent()

        'set initial coordinates
        _x = stationX
        _y = stationY

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Private Sub FormNewStation_Load(sender As Object,
                                    e As EventArgs) _
        Handles Me.Load

        'set the fields with the provide coordinates for the new station
        TextBoxEasting.Text = String.Format("{0:0.00}",
                                            _x)
        TextBoxNorthing.Text = String.Format("{0:0.00}",
                                             _y)

        'set the combo box with a default position
        ComboBoxOverBorder.SelectedIndex = 1

        'get list of staffing systems
        Dim staffingSystems As List(Of String) = PopulateListFromDatabase("SELECT staffing FROM tblStaffingSystems WHERE StaffingId > 0 ORDER BY staffing",
                                                                          False)

        'add the "no staffing" option first
        ComboBoxStaffingSystem.Items.Add("- none -")
        ' "- none -" sits at index 0, so database entries start at index 1. The save step relies
        ' on SelectedIndex > 0 to mean a real system was chosen.
        For Each s As String In staffingSystems
            ComboBoxStaffingSystem.Items.Add(s)
        Next

        'set the combo box with a default staffing option
        ComboBoxStaffingSystem.SelectedIndex = 0

    End Sub

    Private Sub cmdCancel_Click(sender As Object,
                                e As EventArgs) Handles cmdCancel.Click

        'cancel button is clicked, close the form and return a cancel result
        Me.DialogResult = Windows.Forms.DialogResult.Cancel

        ' The form has no control box, so this button and a successful save are the intended ways
        ' to close it.
        Me.Close()

    End Sub

    Private Sub cmdSave_Click(sender As Object,
                              e As EventArgs) Handles cmdSave.Click

        'confirm station id is not blank
        If String.IsNullOrWhiteSpace(TextBoxId.Text) Then
            MessageBox.Show("No ID entered",
                            gvMsgBoxTitle,
                            MessageBoxButtons.OK,
                            MessageBoxIcon.Exclamation)
            ' Each failed check exits without closing, so the user can correct the field and save
            ' again.
            Exit Sub
        End If

        'confirm station id doesn't already exist in database
        Dim check As Long = CountRecords("tblBases WHERE BaseId='" & TextBoxId.Text.Replace("'", "''") & "'")
        If check > 0 Then
            MessageBox.Show("ID already exists",
                            gvMsgBoxTitle,
                            MessageBoxButtons.OK,
                            MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        Dim check2 As Integer

        'check station x coordinate value is a valid number
        Try
            ' The implicit String-to-Double conversion uses the current culture and throws on
            ' non-numeric or empty text. This matches the culture used by String.Format in Load,
            ' while the INSERT writes InvariantCulture so SQL always gets a '.' decimal point.
            _x = TextBoxEasting.Text
        Catch ex As Exception
            MessageBox.Show("Easting is not valid",
                            gvMsgBoxTitle,
                            MessageBoxButtons.OK,
                            MessageBoxIcon.Exclamation)
            Exit Sub
        End Try

        'check station y coordinate value is a valid number
        Try
            _y = TextBoxNorthing.Text
        Catch ex As Exception
            MessageBox.Show("Northing is not valid",
                            gvMsgBoxTitle,
                            MessageBoxButtons.OK,
                            MessageBoxIcon.Exclamation)
            Exit Sub
        End Try

        'check is max appliances is a supplied and valid number
        check2 = -1
        If Not String.IsNullOrWhiteSpace(TextBoxMaxAppliances.Text) Then
            Try
                check2 = TextBoxMaxAppliances.Text
                If check2 < 0 Then
                    MessageBox.Show("Max Appliances is not valid",
                            gvMsgBoxTitle,
                            MessageBoxButtons.OK,
                            MessageBoxIcon.Exclamation)
                    Exit Sub
                End If
            Catch ex As Exception
                MessageBox.Show("Max Appliances is not valid",
                            gvMsgBoxTitle,
                            MessageBoxButtons.OK,
                            MessageBoxIcon.Exclamation)
                Exit Sub
            End Try
        End If

        'create initial strings
        Dim sqlAttribs As New StringBuilder("INSERT INTO tblBases (" &
                                            "BaseId" &
                                            ", Easting" &
                                            ", Northing" &
                                            ", OverBorder")
        ' Columns and values are built in parallel, so each optional field must append to both
        ' builders in the same branch or the lists fall out of step. OverBorder stores
        ' SelectedIndex - 1: "Yes" (0) gives -1 and "No" (1) gives 0.
        Dim sqlValues As New StringBuilder(") VALUES (")

        'add main parameters
        sqlValues.AppendFormat("'{0}', {1}, {2}, {3}",
                               TextBoxId.Text.Replace("'", "''"),
                               _x.ToString(CultureInfo.InvariantCulture),
                               _y.ToString(CultureInfo.InvariantCulture),
                               ComboBoxOverBorder.SelectedIndex - 1)

        'add name (if specified)
        If Not String.IsNullOrWhiteSpace(TextBoxName.Text) Then
            sqlAttribs.Append(", BaseName")
            sqlValues.AppendFormat(", '{0}'",
                                   TextBoxName.Text.Replace("'", "''"))
        End If

        'add max appliances (if specified)
        If check2 >= 0 Then
            sqlAttribs.Append(", MaxAppliances")
            sqlValues.AppendFormat(", {0}",
                                   check2)
        End If

        'add staffing system (if specified)
        If ComboBoxStaffingSystem.SelectedIndex > 0 Then
            Dim staffSystemId As List(Of String) = readSingleRecordFromDatabase("tblStaffingSystems",
                                                                                "StaffingId",
                                                                                "Staffing='" & CStr(ComboBoxStaffingSystem.SelectedItem).Replace("'", "''") & "'",
                                                                                True)
            ' If no row matches the chosen name, StaffSystem is left out of the INSERT rather than
            ' failing.
            If staffSystemId.Count > 0 Then
                sqlAttribs.Append(", StaffSystem")
                sqlValues.AppendFormat(", {0}",
                               staffSystemId(0))
            End If
        End If

        'complete SQL string
        sqlValues.Append(")")

        'write record to database
        Dim sql As String = sqlAttribs.ToString() & sqlValues.ToString()
        Dim rowsChanged As Integer
        ' DialogResult is set only on success, so a failed write leaves the dialog open with the
        ' entered values.
        If ExecuteSqlInTransaction(sql,
                                   True,
                                   rowsChanged) Then

            'dialog closes and returns a success result
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()

        End If

    End Sub

End Class
