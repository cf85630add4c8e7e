CREATE TABLE AuditFindings (af_Id int NOT NULL, ap_Id int NULL, af_Description varchar(500) NULL);
