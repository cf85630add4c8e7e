CREATE TABLE Une (une_Id int NOT NULL, une_Name varchar(100) NULL);
