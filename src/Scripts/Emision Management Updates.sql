CREATE TABLE Emissions (emi_Id int NOT NULL, emi_Date datetime NULL, emi_Description varchar(500) NULL);
