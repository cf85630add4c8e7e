CREATE PROCEDURE spr_IndicatorFailsTotal AS RETURN;
