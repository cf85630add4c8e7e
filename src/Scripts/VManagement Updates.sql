CREATE TABLE VManagement (vm_Id int NOT NULL, vm_Date datetime NULL, vm_Description varchar(500) NULL);
