''' <summary>
''' Numbered commands for the workload modeller, covering database setup, data loading, analysis,
''' model setup and export.
''' </summary>
Friend Enum WorkloadModellerCommand As Integer
    setFilters = 0
    createNewDatabase = 1
    openExistingDatabase = 2
    loadData = 3
    dbAdmin = 4
    analyseIncidents = 5
    analyseAttendance = 6
    analyseUtilisation = 7
    setupAppliances = 8
    setupCallouts = 9
    setupStations = 10
    setupStoredRouteCosts = 11
    modelTurnout = 12
    modelStationAllocation = 13
    setupSelection = 14
    shifts = 15
    placeHolder = 16
    setupBatch = 17
    exportData = 18
End Enum
