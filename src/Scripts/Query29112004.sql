UPDATE Modules SET mod_Name = 'No Conformidades' WHERE mod_Id = 3;
