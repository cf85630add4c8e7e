ALTER TABLE Employees ADD emp_Phone varchar(30) NULL;
