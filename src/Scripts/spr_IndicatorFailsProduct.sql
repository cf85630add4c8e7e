CREATE PROCEDURE spr_IndicatorFailsProduct AS RETURN;
