CREATE TABLE tblStorageDocsHdr(ID INTEGER PRIMARY KEY, ProcessID INT, ProcessNo INT, FiscalYear INT, SerialNo INT, OldSerialNo INT, DocDate TEXT);
INSERT INTO tblStorageDocsHdr VALUES
 (1, 1, 1, 1402, 1, 1, '1401/12/20'), (2, 1, 1, 1402, 2, 2, '1402/02/10'), (3, 1, 1, 1402, 3, 3, '1402/01/15'), (4, 1, 1, 1402, 4, 4, '1402/03/01'),
 (5, 2, 1, 1402, 1, 1, '1402/05/01'), (6, 2, 1, 1402, 2, 2, '1402/04/01'),
 (7, 1, 1, 1402, 9, 9, '1402/06/01');
CREATE TABLE tblStorageDocsDtl(ID INTEGER PRIMARY KEY, ProcessID INT, ProcessNo INT, FiscalYear INT, SerialNo INT, Qty INT);
INSERT INTO tblStorageDocsDtl VALUES (1, 1, 1, 1402, 1, 5), (2, 1, 1, 1402, 2, 5), (3, 1, 1, 1402, 3, 5), (4, 1, 1, 1402, 4, 5), (5, 2, 1, 1402, 1, 5), (6, 2, 1, 1402, 2, 5);
CREATE TABLE tblTransferDocsHdr(ID INTEGER PRIMARY KEY, SerialNo INT, OldSerialNo INT, DocDate TEXT);
INSERT INTO tblTransferDocsHdr VALUES (1, 1, 1, '1401/11/01'), (2, 2, 2, '1402/03/05'), (3, 3, 3, '1402/01/20'), (4, 4, 4, '1402/02/02'), (5, 5, 5, '1402/04/04');
CREATE TABLE tblTransferDocsDtl(ID INTEGER PRIMARY KEY, SerialNo INT, Qty INT);
INSERT INTO tblTransferDocsDtl VALUES (1, 1, 2), (2, 2, 2), (3, 3, 2), (4, 4, 2);
