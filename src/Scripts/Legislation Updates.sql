CREATE TABLE Legislation (leg_Id int NOT NULL, leg_Name varchar(200) NULL, leg_VencDate datetime NULL);
