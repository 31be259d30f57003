CREATE TABLE tblDatabases(DBName TEXT, NativeName TEXT);
INSERT INTO tblDatabases VALUES ('TS_Acme_01', 'شرکت آکمه'), ('TS_Acme_02', '');
