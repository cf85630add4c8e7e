INSERT INTO Forms (frm_Id, frm_Name) VALUES (1, 'frmDocuments'), (2, 'frmActions');
INSERT INTO Form_Module (frm_Id, mod_Id) VALUES (1, 1), (2, 2);
