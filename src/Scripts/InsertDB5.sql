INSERT INTO ActionsType (Id, Name) VALUES (1, 'Correctiva'), (2, 'Preventiva');
INSERT INTO Source (Id, Name) VALUES (1, 'Auditoria'), (2, 'Cliente');
