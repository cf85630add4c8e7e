ALTER TABLE Rols ADD rol_Description varchar(200) NULL;
