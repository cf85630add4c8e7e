ALTER TABLE IndicatorType ADD ind_Unit varchar(20) NULL;
