-- UpdateLog.mdb: the update log (WebUpdateLog) and the IDs the user chose not to download (NoLoad).
CREATE TABLE WebUpdateLog (ID INTEGER, Date DATETIME, FileName TEXT, UpdDate DATETIME, Text TEXT, Priority INTEGER);
CREATE TABLE NoLoad (ID INTEGER PRIMARY KEY);
