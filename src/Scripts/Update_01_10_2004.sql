CREATE TABLE Requirements (req_Id int NOT NULL, req_Name varchar(200) NULL);
