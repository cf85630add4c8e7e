ALTER TABLE Employees ADD emp_Email varchar(100) NULL;
