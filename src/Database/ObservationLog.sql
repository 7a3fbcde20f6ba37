-- The table the dashboard reads (DBManager.GetObsvByDate). Code1 must stay the ninth column.
CREATE TABLE ObservationLog (
    RecordId INT NOT NULL PRIMARY KEY,
    ObservationTime DATETIME NOT NULL,
    HIDID INT NOT NULL,
    StationName NVARCHAR(50) NULL,
    Antenna INT NULL,
    ObsType NVARCHAR(50) NULL,
    Action NVARCHAR(50) NULL,
    ErrorCode INT NULL,
    Code1 NVARCHAR(100) NULL
);
