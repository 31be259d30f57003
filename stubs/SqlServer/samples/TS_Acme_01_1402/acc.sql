CREATE TABLE tblVoucherDtl(ID INTEGER PRIMARY KEY, VoucherNo INT, Amount INT);
CREATE TABLE tblVoucherLog(Action TEXT, VoucherDtlID INT);
CREATE TRIGGER trgVoucherDtlInsert AFTER INSERT ON tblVoucherDtl BEGIN INSERT INTO tblVoucherLog VALUES ('insert', NEW.ID); END;
CREATE TRIGGER trgVoucherDtlUpdate AFTER UPDATE ON tblVoucherDtl BEGIN INSERT INTO tblVoucherLog VALUES ('update', NEW.ID); END;
CREATE TRIGGER trgVoucherDtlDelete AFTER DELETE ON tblVoucherDtl BEGIN INSERT INTO tblVoucherLog VALUES ('delete', OLD.ID); END;
INSERT INTO tblVoucherDtl VALUES (1, 1, 100);
