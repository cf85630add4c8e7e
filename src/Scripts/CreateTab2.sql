CREATE TABLE ActionsType (Id int NOT NULL, Name varchar(100) NULL);
CREATE TABLE Source (Id int NOT NULL, Name varchar(100) NULL);
CREATE TABLE IndicatorType (Id int NOT NULL, Name varchar(100) NULL);
CREATE TABLE IntPartiesType (Id int NOT NULL, Name varchar(100) NULL);
CREATE TABLE ManagementSystem (Id int NOT NULL, Name varchar(100) NULL);
