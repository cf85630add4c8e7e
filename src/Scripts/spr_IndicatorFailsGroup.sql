CREATE PROCEDURE spr_IndicatorFailsGroup AS RETURN;
