CREATE TABLE Devolutions (dev_Id int NOT NULL, dev_Date datetime NULL, dev_Quantity int NULL);
