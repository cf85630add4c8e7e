CREATE TABLE Employees (emp_IC int NOT NULL, emp_Name varchar(100) NULL, emp_UserName varchar(50) NULL,
    emp_Password varchar(50) NULL, emp_Responsible bit NULL);
CREATE TABLE Modules (mod_Id int NOT NULL, mod_Name varchar(100) NULL, SerialNumber varchar(50) NULL);
CREATE TABLE Module_Employee (mod_Id int NOT NULL, emp_IC int NOT NULL, me_Check bit NULL);
CREATE TABLE Authorizedmodules (mod_Id int NOT NULL, am_Users int NULL);
CREATE TABLE Abilities (abi_Id int NOT NULL, abi_Name varchar(100) NULL);
CREATE TABLE Rols (rol_Id int NOT NULL, rol_Name varchar(100) NULL);
CREATE TABLE Role_Module (rol_Id int NOT NULL, mod_Id int NOT NULL);
CREATE TABLE Forms (frm_Id int NOT NULL, frm_Name varchar(100) NULL);
CREATE TABLE Form_Module (frm_Id int NOT NULL, mod_Id int NOT NULL);
CREATE TABLE Form_Employee (frm_Id int NOT NULL, emp_IC int NOT NULL);
CREATE TABLE Form_Role (frm_Id int NOT NULL, rol_Id int NOT NULL);
CREATE TABLE InterfaceLanguage (lan_Id int NOT NULL, lan_SpanishCaption varchar(200) NULL, lan_EnglishCaption varchar(200) NULL);
