-- The schema a new Workload Modeller database starts from. The build turns it into
-- DatabaseTemplate.mdb beside the plug-in, which Data > New copies.
-- Jet type names are kept (DATE, SHORT, LONG, DOUBLE, YESNO, TEXT); COUNTER keys are SQLite
-- auto-numbered keys and text compares without case, as in Jet.
CREATE TABLE tblIncidents (IncidentNo LONG PRIMARY KEY, Start DATE, Stop DATE, Easting DOUBLE, Northing DOUBLE,
  OwningStation TEXT(255) COLLATE NOCASE, IncidentTypeOriginal TEXT(255) COLLATE NOCASE, IncidentTypeActual TEXT(255) COLLATE NOCASE,
  PropertyType TEXT(255) COLLATE NOCASE, LifeRiskCategory TEXT(255) COLLATE NOCASE, SpatiallyIncluded SHORT DEFAULT -1,
  LifeRiskMainType TEXT(255) COLLATE NOCASE, LifeRiskSubType TEXT(255) COLLATE NOCASE, OriginalIncidentNumber TEXT(255) COLLATE NOCASE);
CREATE INDEX idxtblIncidentsPropertyType ON tblIncidents(PropertyType);
CREATE TABLE tblIncidentApplianceAssociation (IncidentNo LONG, VehicleId TEXT(255) COLLATE NOCASE, Assigned DATE, Mobilised DATE,
  InAttendance DATE, Released DATE, AssignedDate DATE, AssignedTime DATE, AssignedDayOfWeek TEXT(10) COLLATE NOCASE,
  ReleasedDate DATE, ReleasedTime DATE, ReleasedDayOfWeek TEXT(10) COLLATE NOCASE, OriginalIncidentNumber TEXT(255) COLLATE NOCASE);
CREATE INDEX idxtblIncidentApplianceAssociationIncidentNo ON tblIncidentApplianceAssociation(IncidentNo);
CREATE TABLE tblOriginalIncidentNumbers (OriginalIncidentNumber TEXT(255) COLLATE NOCASE NOT NULL PRIMARY KEY, IncidentNo LONG);
CREATE TABLE tblAppliances (VehicleId TEXT(255) COLLATE NOCASE PRIMARY KEY, VehicleClass SHORT);
CREATE TABLE tblApplianceBaseAssociation (VehicleId TEXT(255) COLLATE NOCASE PRIMARY KEY, BaseId TEXT(255) COLLATE NOCASE);
CREATE TABLE tblBases (BaseId TEXT(255) COLLATE NOCASE PRIMARY KEY, BaseName TEXT(255) COLLATE NOCASE, Easting DOUBLE, Northing DOUBLE,
  OverBorder SHORT DEFAULT 0, StaffSystem LONG, MaxAppliances SHORT, SelectionOrder SHORT, CoverSuppliedAfterMins SHORT);
CREATE TABLE tblBaseVehicleCapacity (BaseId TEXT(255) COLLATE NOCASE, VehicleClassPk SHORT, BaseVcCapacity SHORT,
  PRIMARY KEY (BaseId, VehicleClassPk));
CREATE TABLE tblStaffingSystems (StaffingId LONG PRIMARY KEY, Staffing TEXT(255) COLLATE NOCASE, StaffingReactionTime DOUBLE);
CREATE TABLE tblVehicleClasses (VehicleClassPk SHORT PRIMARY KEY, VehicleClass TEXT(255) COLLATE NOCASE, InAttendanceTarget DOUBLE,
  InAttendanceTarget2nd DOUBLE, SpecialRequest YESNO DEFAULT 0, AverageMPH DOUBLE, Description TEXT(255) COLLATE NOCASE, SelectionOrder SHORT);
CREATE TABLE tblVehicleClassResourcedBy (VehicleClassPk SHORT REFERENCES tblVehicleClasses (VehicleClassPk),
  ResourcedBy SHORT REFERENCES tblVehicleClasses (VehicleClassPk), CONSTRAINT tblVehicleClassResourcedBy_pkey PRIMARY KEY (VehicleClassPk, ResourcedBy));
CREATE TABLE tblVehicleIncidentAssociation (VehicleClassPk SHORT, OriginalIncidentType TEXT(255) COLLATE NOCASE, MustAccompany SHORT,
  Qualifier TEXT(255) COLLATE NOCASE, Para1 TEXT(255) COLLATE NOCASE, NamedPeriod TEXT(255) COLLATE NOCASE);
CREATE UNIQUE INDEX tblVehicleIncidentAssociation_unique_idx ON tblVehicleIncidentAssociation
  (VehicleClassPk, OriginalIncidentType, MustAccompany, Qualifier, Para1, NamedPeriod);
CREATE TABLE tblIncidentCategories (IncidentCategoryPk LONG PRIMARY KEY, IncidentCategoryType TEXT(255) COLLATE NOCASE, SortOrder SHORT,
  UuDayRGB TEXT(11) COLLATE NOCASE);
CREATE TABLE tblIncidentTypeOriginal (IncidentType TEXT(255) COLLATE NOCASE PRIMARY KEY, IncidentCategory LONG);
INSERT INTO tblIncidentTypeOriginal (IncidentType) VALUES ('*');
CREATE TABLE tblIncidentTypeActual (IncidentType TEXT(255) COLLATE NOCASE PRIMARY KEY);
CREATE TABLE tblTargetTypes (TargetType TEXT(20) COLLATE NOCASE, CONSTRAINT tblTargetTypes_pkey PRIMARY KEY(TargetType));
INSERT INTO tblTargetTypes (TargetType) VALUES ('Absolute');
INSERT INTO tblTargetTypes (TargetType) VALUES ('Relative');
CREATE TABLE tblIncidentResponseTimes (IncidentCategoryPk LONG, VehicleArrivalPosition SHORT, ResponseTime DOUBLE,
  TargetType TEXT(20) COLLATE NOCASE REFERENCES tblTargetTypes (TargetType), PRIMARY KEY (IncidentCategoryPk, VehicleArrivalPosition));
CREATE TABLE tblLifeRiskCategories (Category TEXT(255) COLLATE NOCASE PRIMARY KEY, SortOrder SHORT);
CREATE TABLE tblLifeRiskResponseTimes (Category TEXT(255) COLLATE NOCASE, VehicleArrivalPosition SHORT, ResponseTime DOUBLE,
  TargetType TEXT(20) COLLATE NOCASE REFERENCES tblTargetTypes (TargetType), PRIMARY KEY (Category, VehicleArrivalPosition));
CREATE TABLE tblLifeRisks (MainType TEXT(255) COLLATE NOCASE, SubType TEXT(255) COLLATE NOCASE, PRIMARY KEY (MainType, SubType));
CREATE TABLE tblLifeRiskSpatialDefinition (SpatialKey TEXT(255) COLLATE NOCASE PRIMARY KEY, LifeRiskCategory TEXT(255) COLLATE NOCASE);
CREATE TABLE tblShiftSystems (ShiftId INTEGER PRIMARY KEY, ShiftName TEXT(255) COLLATE NOCASE, ShiftComment TEXT(255) COLLATE NOCASE);
CREATE TABLE tblShiftSystemElements (pk INTEGER PRIMARY KEY, ShiftId LONG NOT NULL, ShiftElementDayOfWeek TEXT(10) COLLATE NOCASE NOT NULL,
  ShiftElementStart DATE, ShiftElementEnd DATE NOT NULL, ShiftElementReactionTime DOUBLE NOT NULL, ShiftElementAvailability SHORT);
CREATE TABLE tblResourceSetTables (TableName TEXT(255) COLLATE NOCASE PRIMARY KEY, Comment TEXT(255) COLLATE NOCASE);
CREATE TABLE tblStationSetTables (TableName TEXT(255) COLLATE NOCASE PRIMARY KEY, Comment TEXT(255) COLLATE NOCASE);
CREATE TABLE tblApplianceRequestTables (TableName TEXT(255) COLLATE NOCASE PRIMARY KEY, Comment TEXT(255) COLLATE NOCASE);
CREATE TABLE tblNamedPeriods (entPK INTEGER, entName TEXT(255) COLLATE NOCASE, entComment TEXT(255) COLLATE NOCASE,
  CONSTRAINT tblNamedPeriods_pkey PRIMARY KEY(entPK));
CREATE UNIQUE INDEX tblNamedPeriods_entName_idx ON tblNamedPeriods(entName);
CREATE TABLE tblNamedPeriodElements (pk INTEGER, entPK INTEGER, FromDay INTEGER, FromMonth INTEGER, FromYear INTEGER,
  ToDay INTEGER, ToMonth INTEGER, ToYear INTEGER, Days TEXT(7) COLLATE NOCASE NOT NULL, StartTime DATE NOT NULL, EndTime DATE NOT NULL,
  CONSTRAINT tblNamedPeriodElements_pkey PRIMARY KEY(pk));
CREATE TABLE tblDeploymentRules (entPK INTEGER, entName TEXT(255) COLLATE NOCASE NOT NULL, entComment TEXT(255) COLLATE NOCASE,
  entParam1 TEXT(255) COLLATE NOCASE NOT NULL, CONSTRAINT tblNamedPeriods_pkey PRIMARY KEY(entPK));
CREATE UNIQUE INDEX tblDeploymentRules_entName_idx ON tblDeploymentRules(entName);
CREATE TABLE tblDeploymentRuleElements (pk INTEGER, entPK INTEGER, incidentType TEXT(255) COLLATE NOCASE,
  propertyType TEXT(255) COLLATE NOCASE, namedPeriod TEXT(255) COLLATE NOCASE, applianceClass INTEGER, numAppliances INTEGER,
  CONSTRAINT tblNamedPeriodElements_pkey PRIMARY KEY(pk));
CREATE INDEX tblDeploymentRuleElements_entPK_idx ON tblDeploymentRuleElements(entPK);
CREATE INDEX tblDeploymentRuleElements_incidentType_idx ON tblDeploymentRuleElements(incidentType);
CREATE INDEX tblDeploymentRuleElements_propertyType_idx ON tblDeploymentRuleElements(propertyType);
CREATE INDEX tblDeploymentRuleElements_namedPeriode_idx ON tblDeploymentRuleElements(namedPeriod);
CREATE TABLE tblPrioritisationRules (entPK INTEGER, entName TEXT(255) COLLATE NOCASE NOT NULL, entComment TEXT(255) COLLATE NOCASE,
  entParam1 DOUBLE NOT NULL, CONSTRAINT tblNamedPeriods_pkey PRIMARY KEY(entPK));
CREATE UNIQUE INDEX tblPrioritisationRules_entName_idx ON tblPrioritisationRules(entName);
CREATE TABLE tblPrioritisationRuleElements (pk INTEGER, entPK INTEGER NOT NULL, appliesType TEXT(255) COLLATE NOCASE NOT NULL,
  appliesTo TEXT(255) COLLATE NOCASE NOT NULL, CONSTRAINT tblNamedPeriodElements_pkey PRIMARY KEY(pk));
CREATE INDEX tblPrioritisationRuleElements_entPK_idx ON tblPrioritisationRuleElements(entPK);
CREATE INDEX tblPrioritisationRuleElements_appliesType_idx ON tblPrioritisationRuleElements(appliesType);
CREATE INDEX tblPrioritisationRuleElements_appliesTo_idx ON tblPrioritisationRuleElements(appliesTo);
CREATE TABLE tblTurnoutModels (tblMO_table TEXT(255) COLLATE NOCASE, Caclulated DATE, tblRST_table TEXT(255) COLLATE NOCASE,
  tblSST_table TEXT(255) COLLATE NOCASE, tblART_table TEXT(255) COLLATE NOCASE, RouteCostDatabase TEXT(255) COLLATE NOCASE,
  CONSTRAINT tblTurnoutModels_pkey PRIMARY KEY(tblMO_table));
