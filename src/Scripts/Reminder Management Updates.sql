CREATE TABLE Reminders (rem_Id int NOT NULL, rem_Date datetime NULL, rem_Text varchar(500) NULL, emp_IC int NULL);
