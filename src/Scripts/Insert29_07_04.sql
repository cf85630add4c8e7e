INSERT INTO Suggestions (sug_Id, sug_Text, emp_IC) VALUES (1, 'Buzon de sugerencias abierto', 0);
