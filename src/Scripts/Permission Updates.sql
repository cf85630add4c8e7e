CREATE TABLE Permissions (prm_Id int NOT NULL, prm_Name varchar(200) NULL, prm_VencDate datetime NULL);
