-- The program's database. At start, when the database file is missing, MainForm makes it from
-- this script. Dates are stored as yyyy/MM/dd and times as HH:mm. Glucose, cholesterol and uric
-- acid values and targets are stored in mg/dL, ketone in mmol/L, height in cm and weight in kg.

CREATE TABLE SoftSetting (
    DBVersion INTEGER NOT NULL,
    SlotTypeShow INTEGER NOT NULL,  -- bit mask of the slots offered (bit n = MeterSlotType n)
    ConWayShow INTEGER NOT NULL,    -- 1 wired only, 2 wireless only, else both
    MPShow INTEGER NOT NULL         -- bit mask of the measurement types offered (bit 0 glucose, 1 ketone, 2 cholesterol, 3 uric acid)
);

CREATE TABLE UserProfile (
    UserNo INTEGER PRIMARY KEY AUTOINCREMENT,
    UserID TEXT,
    UserName TEXT,
    Birthday TEXT,
    Gender INTEGER,                 -- 0 male, 1 female
    Height REAL,
    Weight REAL,
    MeterNo INTEGER,                -- Meter.AutoNo of the meter last used
    MeterUserNo INTEGER,
    ConWay INTEGER,                 -- 1 cable, 2 Bluetooth
    MeterComPort INTEGER,
    BGTargetLow REAL, BGTargetHigh REAL,
    KETTargetLow REAL, KETTargetHigh REAL,
    CHOLTargetLow REAL, CHOLTargetHigh REAL,
    UATargetLow REAL, UATargetHigh REAL
);

CREATE TABLE Meter (
    AutoNo INTEGER PRIMARY KEY AUTOINCREMENT,
    MeterName TEXT NOT NULL,
    MeterID TEXT NOT NULL,
    UserNo INTEGER NOT NULL,        -- how many users the meter keeps apart
    SpecGlucoseLow TEXT, SpecGlucoseHigh TEXT,
    SpecKetoneLow TEXT, SpecKetoneHigh TEXT,
    SpecCHOLLow TEXT, SpecCHOLHigh TEXT,
    SpecUALow TEXT, SpecUAHigh TEXT,
    SpecLACLow TEXT, SpecLACHigh TEXT,
    SpecHbLow TEXT, SpecHbHigh TEXT,
    SpecHCTLow TEXT, SpecHCTHigh TEXT
);

CREATE TABLE MResult (
    AutoNo INTEGER PRIMARY KEY AUTOINCREMENT,
    UserNo INTEGER NOT NULL,
    MDate TEXT NOT NULL,
    MTime TEXT NOT NULL,
    PParasType INTEGER,             -- 0 glucose family, 1 blood pressure, 2 temperature, 3 two-in-one
    PParasSubType INTEGER,          -- test type in the meter library's numbering
    PValue1 TEXT, PValue2 TEXT, PValue3 TEXT,
    PMeterSlotType INTEGER,
    PAPSlot INTEGER,
    SMPType INTEGER,
    SValue1 TEXT,
    Note TEXT,
    MeterNo INTEGER,
    SaveDTime TEXT,
    PMeasuredStatus INTEGER,        -- 0 normal, 1 Lo, 2 Hi, 3 none
    SMeasuredStatus INTEGER
);

INSERT INTO SoftSetting (DBVersion, SlotTypeShow, ConWayShow, MPShow) VALUES (111, 55, 0, 15);

INSERT INTO UserProfile (UserID, UserName, Birthday, Gender, Height, Weight, MeterNo, MeterUserNo, ConWay, MeterComPort,
    BGTargetLow, BGTargetHigh, KETTargetLow, KETTargetHigh, CHOLTargetLow, CHOLTargetHigh, UATargetLow, UATargetHigh)
VALUES ('U001', 'User', '1970/01/01', 0, 170, 70, 1, 0, 1, 0, 70, 180, 0, 0.6, 0, 200, 2.4, 7);

INSERT INTO Meter (MeterName, MeterID, UserNo, SpecGlucoseLow, SpecGlucoseHigh) VALUES
    ('TD-4243', 'TD4243', 1, NULL, NULL),
    ('TD-4237', 'TD4231', 1, NULL, NULL),
    ('TD-4223', 'TD4223', 1, NULL, NULL),
    ('TD-4225', 'TD4225', 1, '20', '600'),
    ('TD-4227', 'TD4227', 1, NULL, NULL),
    ('TD-4222', 'TD4222', 1, '20', '600'),
    ('TD-4209', 'TD4209', 1, NULL, NULL),
    ('TD-4207', 'TD4207', 1, NULL, NULL),
    ('TD-4238', 'TD4238', 1, '20', '600'),
    ('TD-4253', 'TD4253', 1, '20', '600'),
    ('TD-4255', 'TD4255', 1, '20', '600'),
    ('TD-4261', 'TD4261', 1, '20', '600'),
    ('TD-3213', 'TD3213', 1, NULL, NULL),
    ('TD-3215', 'TD3215', 1, NULL, NULL),
    ('TD-3128', 'TD3128', 2, NULL, NULL),
    ('TD-3022', 'TD3022', 2, NULL, NULL),
    ('TD-3018', 'TD3018', 2, NULL, NULL),
    ('TD-3026', 'TD3026', 2, NULL, NULL),
    ('TD-3261', 'TD3261', 2, NULL, NULL);
