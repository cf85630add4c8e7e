ALTER TABLE Modules ADD mod_Version varchar(20) NULL;
