ALTER TABLE Employees ADD Une_Id int NULL;
