CREATE TABLE QualityCostTypes (qct_Id int NOT NULL, qct_Name varchar(100) NULL);
CREATE TABLE QualityCosts (qc_Id int NOT NULL, qct_Id int NULL, qc_Date datetime NULL, qc_Amount decimal(18, 2) NULL);
