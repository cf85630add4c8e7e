CREATE TABLE Objectives (obj_Id int NOT NULL, obj_Name varchar(200) NULL);
