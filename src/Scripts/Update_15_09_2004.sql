CREATE TABLE Strategies (str_Id int NOT NULL, obj_Id int NULL, str_Name varchar(200) NULL);
