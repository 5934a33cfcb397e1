-- Stand-in for the contest's SQL Server database (navalmembers), as an SQLite file that the
-- SqlClient stand-in (stubs/SqlClient.vb) opens. The tables hold the columns the programs read and
-- write; the sample rows give a few members and a contest window from yesterday to tomorrow,
-- counted from when this script runs, with E-Logs allowed until the deadline a week on. The
-- switches (Allowelog, Allowtest, Allowreply) hold Visual Basic's True, -1, when set.
-- Create it with: sqlite3 /path/server.db < stubs/server.sql

CREATE TABLE members (Id INTEGER PRIMARY KEY AUTOINCREMENT, Callsign NVARCHAR(20) NOT NULL,
  Name NVARCHAR(50), Reference NVARCHAR(20) NOT NULL, Pref NVARCHAR(10) NOT NULL,
  Suff SMALLINT NOT NULL, Status NVARCHAR(20));

CREATE TABLE logpage (Id INTEGER PRIMARY KEY AUTOINCREMENT, Callsign NVARCHAR(100),
  Logtime DATETIME DEFAULT (datetime('now')));

CREATE TABLE ContestParameters (ContestName NCHAR(20), [Begin] DATETIME NOT NULL,
  Ending DATETIME NOT NULL, Dedline DATETIME NOT NULL, Allowelog INT, Allowtest INT,
  Allowreply INT, smtp NCHAR(50), smtppwd NCHAR(50), frommail NCHAR(100), smtpport INT,
  servicerunning INT, membersupdated DATETIME);

CREATE TABLE ELogs (Id INTEGER PRIMARY KEY AUTOINCREMENT, lContest NVARCHAR(50),
  lCallsign NVARCHAR(20) NOT NULL UNIQUE, lOperator NVARCHAR(50), lBand NVARCHAR(20),
  lMode NVARCHAR(20), lPower NVARCHAR(20), lClass NVARCHAR(5), lAssisted NVARCHAR(20),
  lOperators NVARCHAR(255), lDuplicates NVARCHAR(255), lName NVARCHAR(100), lAddress NVARCHAR(255),
  lEmail NVARCHAR(100), lFilename NVARCHAR(100), lQsos INT, lHandAdded INT, lEl INT,
  lMultiplayers INT, lPoints INT, lOpBand NVARCHAR(20), lOpMode NVARCHAR(20), lMember NVARCHAR(30),
  l1points INT, l10points INT, lReference NVARCHAR(20), lCheckLog INT DEFAULT 0,
  readed INT DEFAULT 0, savetime DATETIME DEFAULT (datetime('now')));

CREATE TABLE EQsos (Id INTEGER PRIMARY KEY AUTOINCREMENT, qWdate NVARCHAR(10), qUtc NVARCHAR(4),
  qDate DATETIME, qStation NVARCHAR(20), qMode NVARCHAR(10), qCallsign NVARCHAR(20),
  qMessageIn NVARCHAR(20), qMessageOut NVARCHAR(20), qRVD NVARCHAR(5), qSND NVARCHAR(5),
  qBand INT, qDupe INT DEFAULT 0, qPoint INT DEFAULT 0, qConf INT DEFAULT 0, qInf NVARCHAR(50),
  qLogKey NVARCHAR(20) NOT NULL);
CREATE UNIQUE INDEX Inx_EQsos ON EQsos (qCallsign, qStation, qLogKey, qBand, qMode, qDupe);

INSERT INTO members (Callsign, Name, Reference, Pref, Suff, Status) VALUES
  ('OH1AA', 'Aarne', 'FN101', 'FN', 101, 'Member'),
  ('OH1AA', 'Aarne', 'FN102', 'FN', 102, 'Member'),
  ('DL2BB', 'Bernd', 'MF201', 'MF', 201, 'Member'),
  ('G3CC', 'Charles', 'RN301', 'RN', 301, 'Member'),
  ('YO4DD', NULL, 'YO41', 'YO', 41, 'Member');

INSERT INTO ContestParameters VALUES ('NAVAL', datetime('now', 'localtime', '-1 day'),
  datetime('now', 'localtime', '+1 day'), datetime('now', 'localtime', '+7 days'), -1, 0, 0,
  '', '', '', 0, 0, datetime('now', 'localtime', 'start of day'));
