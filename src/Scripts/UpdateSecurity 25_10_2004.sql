INSERT INTO Form_Role (frm_Id, rol_Id) SELECT frm_Id, 1 FROM Forms
    WHERE NOT EXISTS (SELECT 1 FROM Form_Role r WHERE r.rol_Id = 1 AND r.frm_Id = Forms.frm_Id);
