INSERT INTO Module_Employee (mod_Id, emp_IC, me_Check) VALUES (1, 0, 0), (2, 0, 0), (3, 0, 0);
