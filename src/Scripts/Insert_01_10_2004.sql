INSERT INTO Requirements (req_Id, req_Name) VALUES (1, 'Requisitos generales'), (2, 'Control de documentos');
