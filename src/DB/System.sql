-- System database (g_SysDataLocation, DB\System.mdb): made from this script on the first
-- start when the file is missing.
-- Column types: TEXT (Jet Text/Memo; compared without regard to case, as Jet does), INT (Jet
-- Integer/Long), REAL (Jet Single/Double), BOOLEAN (Jet Yes/No: -1 / 0, never Null: No when an insert leaves it out) and DATETEXT (Jet Date/Time,
-- stored as the sortable text 'yyyy-MM-dd HH:mm:ss'). Keys are given by the program (MAX+1)
-- and are indexed, not constrained.

CREATE TABLE [M_RIGHTUSE] (
    [OBJECT] TEXT COLLATE NOCASE PRIMARY KEY,
    [ADMIN] TEXT COLLATE NOCASE
);

CREATE TABLE [M_CYLINDER] (
    [CYLINDERNO] INT PRIMARY KEY,
    [NAME] TEXT COLLATE NOCASE,
    [PARTNO] TEXT COLLATE NOCASE,
    [EXPIRATION] DATETEXT,
    [ACTIVE] BOOLEAN DEFAULT 0,
    [ACTUALGAS] BOOLEAN DEFAULT 0
);

CREATE TABLE [T_CYLINDER] (
    [CYLINDERNO] INT PRIMARY KEY,
    [NAME] TEXT COLLATE NOCASE,
    [LOTNO] TEXT COLLATE NOCASE,
    [EXPIRATION] DATETEXT,
    [ACTIVE] BOOLEAN DEFAULT 0,
    [ACTUALGAS] BOOLEAN DEFAULT 0
);

CREATE TABLE [R_GAS] (
    [CYLINDERNO] INT,
    [NO] INT,
    [SYMBOL] TEXT COLLATE NOCASE,
    [CONCENTRATION] REAL,
    [UNIT] TEXT COLLATE NOCASE
);
CREATE INDEX [IX_R_GAS] ON [R_GAS] (CYLINDERNO, NO);
-- Rights, password and counters read by Setting.ReadSetting and LogHeader. ADMIN holds '-1'
-- for True (CInt(True)); the password is empty until one is set.
INSERT INTO M_RIGHTUSE ([OBJECT], ADMIN) VALUES ('Password', '');
INSERT INTO M_RIGHTUSE ([OBJECT], ADMIN) VALUES ('CanDeviceParameterSetting', '-1');
INSERT INTO M_RIGHTUSE ([OBJECT], ADMIN) VALUES ('CanDeviceSensorChoice', '-1');
INSERT INTO M_RIGHTUSE ([OBJECT], ADMIN) VALUES ('CanDeviceSensorSetting', '-1');
INSERT INTO M_RIGHTUSE ([OBJECT], ADMIN) VALUES ('CanCalibration', '-1');
INSERT INTO M_RIGHTUSE ([OBJECT], ADMIN) VALUES ('CanBumpTest', '-1');
INSERT INTO M_RIGHTUSE ([OBJECT], ADMIN) VALUES ('VisiblePowerEvent', '-1');
INSERT INTO M_RIGHTUSE ([OBJECT], ADMIN) VALUES ('VisibleSettingChangeEvent', '-1');
INSERT INTO M_RIGHTUSE ([OBJECT], ADMIN) VALUES ('frmLog_chkSerialNo', '-1');
INSERT INTO M_RIGHTUSE ([OBJECT], ADMIN) VALUES ('frmLog_chkStationID', '0');
INSERT INTO M_RIGHTUSE ([OBJECT], ADMIN) VALUES ('frmLog_chkUserID', '0');
INSERT INTO M_RIGHTUSE ([OBJECT], ADMIN) VALUES ('frmLog_rdbType', '-1');
INSERT INTO M_RIGHTUSE ([OBJECT], ADMIN) VALUES ('frmNetwork_chkTest', '-1');
INSERT INTO M_RIGHTUSE ([OBJECT], ADMIN) VALUES ('frmNetwork_chkLog', '-1');
INSERT INTO M_RIGHTUSE ([OBJECT], ADMIN) VALUES ('CERTIFICATE_COUNT', '0');

-- One cylinder per inlet of the station (1..6), empty until set (frmCylinder clears a cylinder
-- by UPDATE, UpdateCylinder fills them from the station). M_CYLINDER holds the cylinder list
-- (CylinderList.ini entries under negative numbers).
INSERT INTO T_CYLINDER (CYLINDERNO, ACTIVE, ACTUALGAS) VALUES (1, 0, 0);
INSERT INTO T_CYLINDER (CYLINDERNO, ACTIVE, ACTUALGAS) VALUES (2, 0, 0);
INSERT INTO T_CYLINDER (CYLINDERNO, ACTIVE, ACTUALGAS) VALUES (3, 0, 0);
INSERT INTO T_CYLINDER (CYLINDERNO, ACTIVE, ACTUALGAS) VALUES (4, 0, 0);
INSERT INTO T_CYLINDER (CYLINDERNO, ACTIVE, ACTUALGAS) VALUES (5, 0, 0);
INSERT INTO T_CYLINDER (CYLINDERNO, ACTIVE, ACTUALGAS) VALUES (6, 0, 0);
