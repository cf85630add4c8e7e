ALTER TABLE ManagementSystem ADD ms_Description varchar(200) NULL;
