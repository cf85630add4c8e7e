CREATE TABLE Risks (risk_Id int NOT NULL, risk_Description varchar(500) NULL, risk_Level int NULL);
