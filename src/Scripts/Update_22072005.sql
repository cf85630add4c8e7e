ALTER TABLE Authorizedmodules ADD Une_Id int NULL;
ALTER TABLE Abilities ADD Une_Id int NULL;
