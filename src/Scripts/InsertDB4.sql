INSERT INTO InterfaceLanguage (lan_Id, lan_SpanishCaption, lan_EnglishCaption) VALUES (1, 'Documentos', 'Documents'), (2, 'Acciones', 'Actions');
