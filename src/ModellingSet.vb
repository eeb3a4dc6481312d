''' <summary>
''' Numbered sets of modelling data, from appliances through to prioritisation.
''' </summary>
Friend Enum ModellingSet As Integer
    Appliances = 0
    Callouts = 1
    Stations = 2
    Shifts = 3
    NamedPeriods = 4
    DeploymentRules = 5
    Prioritisation = 6
End Enum
