INSERT INTO Modules (mod_Id, mod_Name) SELECT 4, 'Legislacion' WHERE NOT EXISTS (SELECT 1 FROM Modules WHERE mod_Id = 4);
