''' <summary>
''' Kinds of workbook the program can recognise, with zero meaning not recognised.
''' </summary>
Public Enum wmWorkbookType As Integer
    NotRecognized = 0
    AnalysisAttendanceByTargets = 1
    UtilisationByStation = 2
    AnalysisAttendanceByCoalescedTargets = 3
End Enum
