CREATE TABLE tblSettings(SettingKey TEXT, SettingValue TEXT);
INSERT INTO tblSettings VALUES ('ServerIP', '127.0.0.1'), ('ServicePortNumber', '5000');
