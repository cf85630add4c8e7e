CREATE PROCEDURE spr_ActionsPercentage AS RETURN;
