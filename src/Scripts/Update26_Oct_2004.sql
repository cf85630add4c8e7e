ALTER TABLE Source ADD src_Order int NULL;
