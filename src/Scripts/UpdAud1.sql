CREATE TABLE AuditPrograms (ap_Id int NOT NULL, ap_Year int NULL, ap_Description varchar(200) NULL);
