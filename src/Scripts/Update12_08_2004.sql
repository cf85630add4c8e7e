CREATE TABLE Indicators (ind_Id int NOT NULL, ind_Name varchar(100) NULL, ind_Type int NULL);
