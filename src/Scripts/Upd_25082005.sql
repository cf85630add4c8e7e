INSERT INTO Une (une_Id, une_Name) VALUES (1, 'Principal');
