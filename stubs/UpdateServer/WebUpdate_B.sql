-- WebUpdate_B.mdb, the update server's list of files: Year 0 is for every year; Path is the folder's address.
CREATE TABLE WebUpdate (ID INTEGER PRIMARY KEY, Date DATETIME, Year INTEGER, Path TEXT, FileName TEXT, Text TEXT, Priority INTEGER);
