' The project's own resources: one placeholder icon under each name the ribbon uses.
Namespace My.Resources
    Friend Module Resources
        Private _resourceManager As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager As Global.System.Resources.ResourceManager
            Get
                If _resourceManager Is Nothing Then
                    _resourceManager = New Global.System.Resources.ResourceManager("Talbenor.WorkloadModeller.Resources", GetType(Resources).Assembly)
                End If
                Return _resourceManager
            End Get
        End Property

        Friend ReadOnly Property AComControlBarTables As Global.System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("AComControlBarTables"), Global.System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property AComPreferences As Global.System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("AComPreferences"), Global.System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property Attendance As Global.System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("Attendance"), Global.System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property DataExport As Global.System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("DataExport"), Global.System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property DataImport As Global.System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("DataImport"), Global.System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property DataOpen As Global.System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("DataOpen"), Global.System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property Database As Global.System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("Database"), Global.System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property DatabaseNew As Global.System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("DatabaseNew"), Global.System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property Incidents As Global.System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("Incidents"), Global.System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property Predict As Global.System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("Predict"), Global.System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property SetFilters As Global.System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("SetFilters"), Global.System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property SetupAppliances As Global.System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("SetupAppliances"), Global.System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property SetupCallout As Global.System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("SetupCallout"), Global.System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property SetupRouteCosts As Global.System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("SetupRouteCosts"), Global.System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property SetupStations As Global.System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("SetupStations"), Global.System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property Temporal As Global.System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("Temporal"), Global.System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property Turnout As Global.System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("Turnout"), Global.System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property Utilisation As Global.System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("Utilisation"), Global.System.Drawing.Icon)
            End Get
        End Property

    End Module
End Namespace
