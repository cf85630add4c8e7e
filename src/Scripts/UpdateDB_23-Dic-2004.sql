CREATE TABLE Audits (aud_Id int NOT NULL, aud_Date datetime NULL, aud_Type char(1) NULL);
