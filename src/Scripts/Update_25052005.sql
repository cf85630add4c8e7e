UPDATE InterfaceLanguage SET lan_EnglishCaption = 'Corrective and Preventive Actions' WHERE lan_Id = 2;
