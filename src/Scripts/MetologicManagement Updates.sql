CREATE TABLE Instruments (ins_Id int NOT NULL, ins_Name varchar(100) NULL, ins_CalibrationDate datetime NULL);
