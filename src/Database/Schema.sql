-- The tables that the host's own SQL reads and writes, in their plainest form.

-- Stations (DBManager: SelectStationsCommand, InsertStationCommand, UpdateStationCommands,
-- DeleteStationCommands). dbcode holds the station's IP address.
CREATE TABLE Stations (
    stname NVARCHAR(50) NOT NULL PRIMARY KEY,
    description NVARCHAR(255),
    dbcode NVARCHAR(50),
    alias NVARCHAR(50)
);

-- Event log (DBManager.LogEvent: LogCommands).
CREATE TABLE EventLog (
    timestamp DATETIME,
    level NVARCHAR(20),
    message NVARCHAR(4000)
);

-- Tag observations (DBManager.InsertTagObservation: InsertTagObsCommand).
CREATE TABLE TagObservations (
    timestamp DATETIME,
    tagid NVARCHAR(64),
    appid INT,
    subappid INT,
    appname NVARCHAR(64),
    antennaport INT,
    rssi INT,
    readcount INT,
    phase INT,
    firstreadtime DATETIME,
    freqchan INT,
    session INT,
    pc NVARCHAR(8),
    stationname NVARCHAR(50),
    readerid INT,
    antenna INT,
    direction INT,
    groupid NVARCHAR(128),
    location NVARCHAR(128),
    userid NVARCHAR(128),
    locationcode NVARCHAR(128),
    defectcode NVARCHAR(128),
    comment NVARCHAR(255),
    providerbasedscrap NCHAR(1),
    code3 NVARCHAR(128),
    code4 NVARCHAR(128)
);

-- RFID export records (DBManager2.InsertRFIDExportRecord: InsertRFIDExportStatement).
CREATE TABLE RFIDExport (
    MfrCode INT,
    PlantCode INT,
    StationId INT,
    ShiftDate DATETIME,
    Shift INT,
    SerialNumber INT,
    TimeStamp DATETIME,
    RecordType NVARCHAR(32),
    ReadLocation NVARCHAR(128),
    ItemNumber NVARCHAR(32),
    GroupId NVARCHAR(128),
    Code1 NVARCHAR(128),
    Code2 NVARCHAR(128),
    Flag1 BIT,
    UserId NVARCHAR(128),
    SentDate DATETIME
);
