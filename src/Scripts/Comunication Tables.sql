CREATE TABLE Communications (com_Id int NOT NULL, com_Subject varchar(200) NULL, emp_IC int NULL);
CREATE TABLE Communication_Employee (com_Id int NOT NULL, emp_IC int NOT NULL);
