-- Staff Tracker system database (INI [Options] ApplicationPath & DatabaseName), kept as SQLite for the
-- Jet stand-in (stubs/OleDb). Declared types give Jet's types: TEXT = Text, INTEGER = Long,
-- SMALLINT = Integer, DOUBLE = Double, BIT = Yes/No (True is -1), DATETIME = Date/Time. Text compares
-- without regard to case, as in Jet. Columns read by SELECT * keep their order.
PRAGMA journal_mode = WAL;

CREATE TABLE tblSystem (
    strDomain TEXT COLLATE NOCASE,
    strEmail TEXT COLLATE NOCASE,
    intPromptDelay INTEGER,
    bolForceDueBack BIT DEFAULT 0,
    bolAuditUsers BIT DEFAULT 0,
    intAuditMaxAge SMALLINT,
    dblDataBaseVersion DOUBLE,
    strBaseTimeZone TEXT(255) COLLATE NOCASE
);

CREATE TABLE tblRego (
    Cust_Name TEXT COLLATE NOCASE,
    Cust_Add1 TEXT COLLATE NOCASE,
    Cust_Add2 TEXT COLLATE NOCASE,
    Cust_Phone TEXT COLLATE NOCASE,
    Cust_Fax TEXT COLLATE NOCASE,
    RegoNo TEXT COLLATE NOCASE,
    intNumUser INTEGER,
    Cust_Autho0 TEXT COLLATE NOCASE,
    Cust_Autho1 TEXT COLLATE NOCASE,
    Cust_Autho4 TEXT COLLATE NOCASE,
    IsDemo BIT DEFAULT 0,
    NagDays SMALLINT
);

-- [Phone Number] holds the department and [Position] the phone extension. [Employment Type] "1"
-- means a password is needed to sign in.
CREATE TABLE tblStaff (
    [Staff ID] TEXT COLLATE NOCASE NOT NULL UNIQUE,
    lngStaffId INTEGER PRIMARY KEY AUTOINCREMENT,
    [Password] TEXT COLLATE NOCASE,
    [Title] TEXT COLLATE NOCASE,
    [Surname] TEXT COLLATE NOCASE,
    [strFirstName] TEXT COLLATE NOCASE,
    [Initials] TEXT COLLATE NOCASE,
    [Address] TEXT COLLATE NOCASE,
    [Suburb] TEXT COLLATE NOCASE,
    [State] TEXT COLLATE NOCASE,
    [Postcode] TEXT COLLATE NOCASE,
    [Phone Number] TEXT COLLATE NOCASE,
    [Mobile Number] TEXT COLLATE NOCASE,
    [Fax Number] TEXT COLLATE NOCASE,
    [Position] TEXT COLLATE NOCASE,
    [Email] TEXT COLLATE NOCASE,
    [Employment Type] TEXT COLLATE NOCASE,
    [Supervisor Rights] BIT DEFAULT 0,
    [Start Date] DATETIME,
    [Finish Date] DATETIME,
    [Creation Date] DATETIME,
    [Last Modification Date] DATETIME,
    [ModifyOther] BIT DEFAULT 0
);

CREATE TABLE tblDepartment (
    id INTEGER PRIMARY KEY AUTOINCREMENT,
    strDepartmentName TEXT COLLATE NOCASE,
    strComment TEXT COLLATE NOCASE
);

CREATE TABLE tblOther (
    lngId INTEGER PRIMARY KEY AUTOINCREMENT,
    strOtherName TEXT COLLATE NOCASE
);

INSERT INTO tblSystem VALUES ('example.com', 'stafftracker@example.com', 2, 0, -1, 1, 2.29, NULL);

-- A demo registration without authorisation codes
INSERT INTO tblRego VALUES ('Example Pty Ltd', '1 Example Street', 'Adelaide SA 5000', '08 8000 0000', '08 8000 0001', '', 5, '', '', '', -1, 30);

INSERT INTO tblStaff ([Staff ID], [Password], [Title], [Surname], [strFirstName], [Phone Number], [Position], [Employment Type], [Supervisor Rights], [ModifyOther], [Creation Date], [Last Modification Date])
    VALUES ('admin', 'admin', 'Ms', 'Walker', 'Alice', 'Administration', '201', '1', -1, -1, datetime('now', 'localtime'), datetime('now', 'localtime'));
INSERT INTO tblStaff ([Staff ID], [Password], [Title], [Surname], [strFirstName], [Phone Number], [Position], [Employment Type], [Supervisor Rights], [ModifyOther], [Creation Date], [Last Modification Date])
    VALUES ('bsmith', '', 'Mr', 'Smith', 'Bob', 'Sales', '202', '0', 0, 0, datetime('now', 'localtime'), datetime('now', 'localtime'));
INSERT INTO tblStaff ([Staff ID], [Password], [Title], [Surname], [strFirstName], [Phone Number], [Position], [Employment Type], [Supervisor Rights], [ModifyOther], [Creation Date], [Last Modification Date])
    VALUES ('cjones', '', 'Ms', 'Jones', 'Carol', 'Sales', '203', '0', 0, 0, datetime('now', 'localtime'), datetime('now', 'localtime'));

INSERT INTO tblDepartment (strDepartmentName, strComment) VALUES ('Administration', 'Office and management');
INSERT INTO tblDepartment (strDepartmentName, strComment) VALUES ('Sales', 'Sales team');

INSERT INTO tblOther (strOtherName) VALUES ('Working from home');
