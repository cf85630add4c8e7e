ALTER TABLE Forms ADD frm_Order int NULL;
