''' <summary>
''' Provides a grid cell editor that allows users to select HH:MM:SS time with an up down control
'''  </summary>
Public Class GridTimeControl
    Inherits DataGridViewColumn
    Public Sub New()
        MyBase.New(New CalendarCell)
    End Sub

    Public Overrides Property CellTemplate() As System.Windows.Forms.DataGridViewCell
        Get
            Return MyBase.CellTemplate
        End Get
        Set(ByVal value As System.Windows.Forms.DataGridViewCell)
            ' Ensure that the cell used for the template is a CalendarCell type cell.
            If Not value Is Nothing AndAlso Not GetType(CalendarCell).IsAssignableFrom(value.GetType()) Then
                Throw New InvalidCastException("Must be a CalendarCell")
            End If
            MyBase.CellTemplate = value

        End Set
    End Property


End Class

Public Class CalendarCell
    Inherits DataGridViewTextBoxCell

    Public Sub New()
        ' Use the time format "HH:MM:SS".
        Style.Format = "HH:mm:ss"
    End Sub


    Public Overrides Sub InitializeEditingControl(ByVal rowIndex As Integer, _
        ByVal initialFormattedValue As Object, _
        ByVal dataGridViewCellStyle As DataGridViewCellStyle)

        ' Set the value of the editing control to the current cell value.
        MyBase.InitializeEditingControl(rowIndex, initialFormattedValue, _
            dataGridViewCellStyle)
        ' The cast holds because EditType makes the grid create a CalendarEditingControl.
        Dim ctl As CalendarEditingControl = _
            DataGridView.EditingControl
        ' use a time that id set to zero date. This makes it easier to compare dates

        If Not (Me.Value Is DBNull.Value OrElse Me.Value Is Nothing) Then
            ' if the time is a string of 8 characters 
            ' try to convert it to CDate by making it olePAtDatetime of 30Dec1899 plust HH:mm:ss
            If (Len(Me.Value.ToString()) = 8) Then  'time value 00:00:00
                ' A bare "HH:mm:ss" string is given the OLE Automation zero date. Its ToOADate
                ' integer part is then 0, and only the time fraction remains.
                ctl.Value = DateTime.FromOADate(0).Add(CDate(Me.Value.ToString()).TimeOfDay)
            Else
                ctl.Value = CDate(Me.Value)
            End If
        End If

    End Sub

    Public Overrides ReadOnly Property EditType() As Type
        Get
            ' Return the type of the editing contol that CalendarCell uses.
            Return GetType(CalendarEditingControl)
        End Get
    End Property

    ''' <summary>
    ''' Cell values are DateTime, although only the time part is displayed.
    ''' </summary>
    Public Overrides ReadOnly Property ValueType() As Type
        Get
            ' Return the type of the value that CalendarCell contains.

            Return GetType(DateTime)
        End Get
    End Property

End Class

Friend Class CalendarEditingControl
    Inherits DateTimePicker
    Implements IDataGridViewEditingControl


    Private dataGridViewControl As DataGridView

    Private valueIsChanged As Boolean = False

    Private rowIndexNum As Integer
    ''' <summary>
    ''' Time format with up/down arrows, so the picker edits hours, minutes and seconds rather than
    ''' opening a calendar.
    ''' </summary>
    Public Sub New()
        Format = DateTimePickerFormat.Time
        ShowUpDown = True

    End Sub

    Public Property EditingControlFormattedValue() As Object _
            Implements IDataGridViewEditingControl.EditingControlFormattedValue
        Get
            ' ToLongTimeString uses the current culture's long time pattern.
            Return Value.ToLongTimeString()
        End Get
        Set(ByVal value As Object)
            ' Only a string is parsed. Any other value is ignored and the picker keeps its time.
            If TypeOf value Is String Then
                Me.Value = DateTime.Parse(CStr(value))
            End If
        End Set
    End Property

    Public Function GetEditingControlFormattedValue(ByVal context _
            As DataGridViewDataErrorContexts) As Object _
            Implements IDataGridViewEditingControl.GetEditingControlFormattedValue

        Return Value.ToLongTimeString()
    End Function

    Public Sub ApplyCellStyleToEditingControl(ByVal dataGridViewCellStyle _
            As DataGridViewCellStyle) _
            Implements IDataGridViewEditingControl.ApplyCellStyleToEditingControl

        Me.Font = dataGridViewCellStyle.Font
        Me.CalendarForeColor = dataGridViewCellStyle.ForeColor
        Me.CalendarMonthBackground = dataGridViewCellStyle.BackColor

    End Sub

    Public Property EditingControlRowIndex() As Integer _
            Implements IDataGridViewEditingControl.EditingControlRowIndex
        Get
            Return rowIndexNum
        End Get
        Set(ByVal value As Integer)
            rowIndexNum = value
        End Set
    End Property

    Public Function EditingControlWantsInputKey( _
            ByVal key As Keys, ByVal dataGridViewWantsInputKey As Boolean) _
            As Boolean Implements IDataGridViewEditingControl.EditingControlWantsInputKey

        ' Let the DateTimePicker handle the keys listed.
        Select Case key And Keys.KeyCode
            Case Keys.Left, Keys.Up, Keys.Down, Keys.Right, _
                Keys.Home, Keys.End, Keys.PageDown, Keys.PageUp
                Return True
            Case Else
                Return False
        End Select
    End Function

    Public Sub PrepareEditingControlForEdit( _
            ByVal selectAll As Boolean) Implements _
            IDataGridViewEditingControl.PrepareEditingControlForEdit

        ' nothing to do, DateTimePicker takes care of this.

    End Sub

    Public ReadOnly Property RepositionEditingControlOnValueChange() _
            As Boolean _
            Implements IDataGridViewEditingControl.RepositionEditingControlOnValueChange
        Get
            Return False
        End Get
    End Property

    Public Property EditingControlDataGridView() _
            As DataGridView Implements _
            IDataGridViewEditingControl.EditingControlDataGridView
        Get
            Return dataGridViewControl
        End Get
        Set(ByVal value As DataGridView)
            dataGridViewControl = value
        End Set
    End Property

    Public Property EditingControlValueChanged() As Boolean _
            Implements IDataGridViewEditingControl.EditingControlValueChanged
        Get
            Return valueIsChanged
        End Get
        Set(ByVal value As Boolean)
            valueIsChanged = value
        End Set
    End Property

    Public ReadOnly Property EditingPanelCursor() As Cursor _
            Implements IDataGridViewEditingControl.EditingPanelCursor
        Get
            Return MyBase.Cursor
        End Get
    End Property

    Protected Overrides Sub OnValueChanged( _
            ByVal eventargs As EventArgs)
        ' Notify the DataGridView that the contents of the cell
        ' have changed.
        valueIsChanged = True
        Me.EditingControlDataGridView.NotifyCurrentCellDirty(True)
        MyBase.OnValueChanged(eventargs)
    End Sub

End Class
