-- Staff Tracker master database, StaffTracker.mdb in INI [System] ContDBPath, kept as SQLite for the
-- Jet stand-in (stubs/OleDb); types as in StaffTrackerSystem.sql. Columns read by SELECT * keep their
-- order.
PRAGMA journal_mode = WAL;

CREATE TABLE tblSystem (
    dblDatabaseVersion DOUBLE
);

-- strF2 is the Staff ID, strPhone the department and strPhoneExt the phone extension.
CREATE TABLE tblLocation (
    lngId INTEGER PRIMARY KEY AUTOINCREMENT,
    strLocation TEXT COLLATE NOCASE,
    strName TEXT COLLATE NOCASE,
    strPhoneExt TEXT COLLATE NOCASE,
    strPhone TEXT COLLATE NOCASE,
    strDueBack TEXT COLLATE NOCASE DEFAULT '',
    strLastChangeBy TEXT COLLATE NOCASE,
    strComments TEXT COLLATE NOCASE DEFAULT '',
    strF1 TEXT COLLATE NOCASE,
    strF2 TEXT COLLATE NOCASE
);

CREATE TABLE tblAudit (
    lngId INTEGER PRIMARY KEY AUTOINCREMENT,
    strName TEXT COLLATE NOCASE,
    strLocation TEXT COLLATE NOCASE,
    strLastChangeBy TEXT COLLATE NOCASE
);

CREATE TABLE tblMessage (
    lngId INTEGER PRIMARY KEY AUTOINCREMENT,
    dteWhen DATETIME,
    strNameTo TEXT COLLATE NOCASE,
    strNameFrom TEXT COLLATE NOCASE,
    strMessage TEXT COLLATE NOCASE,
    strReturnNo TEXT COLLATE NOCASE,
    strCompany TEXT(200) COLLATE NOCASE,
    strEmail TEXT(50) COLLATE NOCASE,
    strContactMethod TEXT(100) COLLATE NOCASE,
    strActionRequested TEXT(100) COLLATE NOCASE,
    bolUrgent BIT
);

INSERT INTO tblSystem VALUES (2.29);

INSERT INTO tblLocation (strLocation, strName, strPhoneExt, strPhone, strDueBack, strLastChangeBy, strComments, strF1, strF2)
    VALUES ('Unknown', 'Alice Walker', '201', 'Administration', '', '2024/01/01 00:00:00 by System', 'New record', '', 'admin');
INSERT INTO tblLocation (strLocation, strName, strPhoneExt, strPhone, strDueBack, strLastChangeBy, strComments, strF1, strF2)
    VALUES ('Unknown', 'Bob Smith', '202', 'Sales', '', '2024/01/01 00:00:00 by System', 'New record', '', 'bsmith');
INSERT INTO tblLocation (strLocation, strName, strPhoneExt, strPhone, strDueBack, strLastChangeBy, strComments, strF1, strF2)
    VALUES ('Unknown', 'Carol Jones', '203', 'Sales', '', '2024/01/01 00:00:00 by System', 'New record', '', 'cjones');
