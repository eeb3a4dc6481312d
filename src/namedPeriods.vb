''' <summary>
''' All named periods, loaded once at construction and sorted by name.
''' </summary>
Public Class namedPeriods
    Private _namedPeriodlist As New List(Of namedPeriod)

    ''' <summary>
    ''' constructs a list of named periods
    ''' </summary>
    Public Sub New()
        Dim listNames As New ArrayList
        ' Only the names are read here. Each period is then built from its name by namedPeriod.
        PopulateArrayListFromDatabase(listNames, "SELECT entName FROM tblNamedPeriods ORDER BY entName")
        For Each periodName As String In listNames

            Dim p As New namedPeriod(periodName, Nothing)
            _namedPeriodlist.Add(p)
        Next
        listNames.Clear()
    End Sub

    ''' <summary>
    ''' sets the supplied matchedPerioodName to the name of the applicable period
    ''' </summary>
    ''' <returns>true if the named period matches the input Date. else false</returns>
    ''' <remarks>
    ''' if all values are null any datetime is a match.
    ''' if start/end values are specified both must exist. 
    ''' e.g. start day, start month, end day nd end month must all exist (if any are supplied)
    ''' </remarks>
    Private Function _isDateTimeInNamedPeriod(ByVal periodName As String, incidentDateTime As Date, ByRef matchedPeriodName As String) As Boolean
        matchedPeriodName = ""
        For Each p As namedPeriod In _namedPeriodlist
            ' match the period name.
            ' comparison is case insensitive
            If periodName.ToUpper = p.Name.ToUpper Or periodName = "*" Then
                For Each e As namedPeriodElement In p.elements
                    If _isDateTimeInElement(e, incidentDateTime) Then
                        matchedPeriodName = p.Name
                        Return True
                    End If
                Next
            End If
        Next

        Return False

    End Function


    ''' <summary>
    ''' returns true if the supplied datetime matches this element
    ''' </summary>
    Private Function _isDateTimeInElement(el As namedPeriodElement, dt As Date) As Boolean

        Dim t As Double = dt.ToOADate()
        Dim d As Long = Math.Floor(t) 'Obtains the integer part of the given time, therefore all OLE times have a whole number for date.
        Dim f As Double = t - d ' fraction represents time
        ' startTime is inclusive and endTime is exclusive.
        If f < el.startTime Or f >= el.endTime Then
            Return False
        End If
        ' if allDays as true we don't care about the day of the week
        If el.allDays = False Then
            ' DayOfWeek.ToString gives the enum member name, which does not depend on the current
            ' culture.
            Select Case dt.DayOfWeek.ToString.ToUpper
                Case "MONDAY"
                    If Not el.monday Then
                        Return False
                    End If
                Case "TUESDAY"
                    If Not el.tuesday Then
                        Return False
                    End If
                Case "WEDNESDAY"
                    If Not el.wednesday Then
                        Return False
                    End If
                Case "THURSDAY"
                    If Not el.thursday Then
                        Return False
                    End If
                Case "FRIDAY"
                    If Not el.friday Then
                        Return False
                    End If
                Case "SATURDAY"
                    If Not el.saturday Then
                        Return False
                    End If
                Case "SUNDAY"
                    If Not el.sunday Then
                        Return False
                    End If
                Case Else
                    Throw New ApplicationException("unrecognised day in _isDateTimeInElement")
            End Select
        End If
        ' if we get here then the input datatime is within the start and end time for the specified day of the week
        ' now check for the range of dates (if any) deefined by startDate and endDate
        If Not _fromDateOk(el, dt) Then
            Return False
        End If

        If Not _toDateOk(el, dt) Then
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' returns true if the supplied date is in the range defined by the supplied element. else returns false
    ''' </summary>
    Private Function _fromDateOk(element As namedPeriodElement, dt As Date) As Boolean
        If element.fromDay = -1 And element.fromMonth = -1 And element.fromYear = -1 Then
            ' if no dates defiined, we take this to mean an indefnitely wide date range
            Return True
        End If
        If element.fromDay <> -1 And element.fromMonth <> -1 And element.fromYear <> -1 Then
            ' if we have a start year, month and day, these define a fixed date, so the incident days must be on or after this
            Dim startDate As New Date(element.fromYear, element.fromMonth, element.fromDay)
            If (dt.DayOfYear >= startDate.DayOfYear And dt.Year >= element.fromYear) Or dt.Year > element.fromYear Then
                Return True
            Else
                Return False
            End If
        End If

        If element.fromDay = -1 And element.fromMonth <> -1 And element.fromYear <> -1 Then
            ' if we have a start year and month, these define a fixed date range in the start year,only, so the incidents month and year
            ' must be the same or later
            If (dt.Month >= element.fromMonth And dt.Year >= element.fromYear) Or dt.Year > element.fromYear Then
                Return True
            Else
                Return False
            End If
        End If

        If element.fromDay <> -1 And element.fromMonth <> -1 And element.fromYear = -1 Then
            ' if we have start month and day, these define a fixed period of year so the date must be the same
            ' day of year or later
            If (dt.Day >= element.fromDay And dt.Month >= element.fromMonth) Or dt.Month > element.fromMonth Then
                Return True
            Else
                Return False
            End If
        End If




        If element.fromDay <> -1 And element.fromMonth = -1 And element.fromYear <> -1 Then
            ' if we have a start year and day and nothing else, the incident must be at least the correct day in the startyear, or after
            If (dt.Day >= element.fromDay And dt.Year >= element.fromYear) Or dt.Year > element.fromYear Then
                Return True
            Else
                Return False
            End If
        End If

        If element.fromDay <> -1 And element.fromMonth = -1 And element.fromYear = -1 Then
            ' if we have a day of month and nothing else, the incident must be at least the correct day of month
            If dt.Day >= element.fromDay Then
                Return True
            Else
                Return False
            End If
        End If

        If element.fromDay = -1 And element.fromMonth <> -1 And element.fromYear = -1 Then
            ' if we have a month of year and nothing else, the incident must be at least the correct month
            If dt.Month >= element.fromMonth Then
                Return True
            Else
                Return False
            End If
        End If

        If element.fromDay = -1 And element.fromMonth = -1 And element.fromYear <> -1 Then
            ' if we have a startyear and nothing else, the incident must be at least the correct year
            If dt.Year >= element.fromYear Then
                Return True
            Else
                Return False
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' returns true if the supplied date is in the range defined by the supplied element. else returns false
    ''' </summary>
    Private Function _toDateOk(element As namedPeriodElement, dt As Date) As Boolean
        If element.toDay = -1 And element.toMonth = -1 And element.toYear = -1 Then
            ' if no dates defiined, we take this to mean an indefnitely wide date range
            Return True
        End If
        If element.toDay <> -1 And element.toMonth <> -1 And element.toYear <> -1 Then
            ' if we have an end year, month and day, these define a fixed date, so the incident days must be before this
            Dim endDate As New Date(element.toYear, element.toMonth, element.toDay)
            If (dt.DayOfYear < endDate.DayOfYear And dt.Year <= element.toYear) Or dt.Year < element.toYear Then
                Return True
            Else
                Return False
            End If
        End If

        If element.toDay = -1 And element.toMonth <> -1 And element.toYear <> -1 Then
            ' if we have an end year and month, these define a fixed date range in the end year,only, so the incidents month and year
            ' must be earlier
            If (dt.Month < element.toMonth And dt.Year <= element.toYear) Or dt.Year < element.toYear Then
                Return True
            Else
                Return False
            End If
        End If

        If element.toDay <> -1 And element.toMonth <> -1 And element.toYear = -1 Then
            ' if we have end month and day, these define a fixed period of year so the date must be
            ' earlier in the year
            If (dt.Day < element.toDay And dt.Month <= element.toMonth) Or dt.Month < element.toMonth Then
                Return True
            Else
                Return False
            End If
        End If

        If element.toDay <> -1 And element.toMonth = -1 And element.toYear <> -1 Then
            ' if we have an end year and day and nothing else, the incident must be before the day in the endyear, or in an earlier year
            If (dt.Day < element.toDay And dt.Year <= element.toYear) Or dt.Year < element.toYear Then
                Return True
            Else
                Return False
            End If
        End If

        If element.toDay <> -1 And element.toMonth = -1 And element.toYear = -1 Then
            ' if we have a day of month and nothing else, the incident must be on an earlier day of month
            If dt.Day < element.toDay Then
                Return True
            Else
                Return False
            End If
        End If

        If element.toDay = -1 And element.toMonth <> -1 And element.toYear = -1 Then
            ' if we have a month of year and nothing else, the incident must be in an earlier month
            If dt.Month < element.toMonth Then
                Return True
            Else
                Return False
            End If
        End If

        If element.toDay = -1 And element.toMonth = -1 And element.toYear <> -1 Then
            ' if we have an end year and nothing else, the incident must be in an earlier year
            If dt.Year < element.toYear Then
                Return True
            Else
                Return False
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' returns true if supplied datetime matches any element of the named period.
    ''' </summary>
    Public Function dateTimeInPeriod(periodName As String, incidentDateTime As Date, ByRef matchedPeriodName As String) As Boolean
        Return _isDateTimeInNamedPeriod(periodName, incidentDateTime, matchedPeriodName)
    End Function
End Class
