CREATE TABLE NonConformities (nc_Id int NOT NULL, nc_Date datetime NULL, nc_Description varchar(500) NULL);
