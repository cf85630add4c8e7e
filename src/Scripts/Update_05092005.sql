ALTER TABLE Modules ADD Une_Id int NULL;
