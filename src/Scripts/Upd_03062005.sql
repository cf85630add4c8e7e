INSERT INTO Forms (frm_Id, frm_Name) SELECT 60, 'frmReports' WHERE NOT EXISTS (SELECT 1 FROM Forms WHERE frm_Id = 60);
