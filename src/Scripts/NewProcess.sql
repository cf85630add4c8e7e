INSERT INTO Process (Id, Name) SELECT 1, 'Gestion de la calidad' WHERE NOT EXISTS (SELECT 1 FROM Process WHERE Id = 1);
