INSERT INTO IndicatorType (Id, Name) VALUES (1, 'Proceso');
INSERT INTO IntPartiesType (Id, Name) VALUES (1, 'Cliente');
INSERT INTO ManagementSystem (Id, Name) VALUES (1, 'Calidad');
INSERT INTO Authorizedmodules (mod_Id, am_Users) VALUES (1, 5), (2, 5);
INSERT INTO Abilities (abi_Id, abi_Name) VALUES (1, 'Liderazgo');
