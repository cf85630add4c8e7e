INSERT INTO Form_Module (frm_Id, mod_Id) SELECT 60, 1 WHERE NOT EXISTS (SELECT 1 FROM Form_Module WHERE frm_Id = 60 AND mod_Id = 1);
